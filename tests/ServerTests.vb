''' <summary>The start and Cambiar Servidor with the SQL Server stand-in answering.</summary>
<Collection("SQL Server")>
Public Class ServerTests
    <Fact>
    Public Sub StartConnectsToObdatia()
        Using d As New FormDriver
            Assert.Empty(d.Boxes)
            Assert.True(d.Frm.pctBd.Visible)
            Assert.False(d.Frm.pctNoBD.Visible)
            Assert.Equal("Lector desactivado", d.Frm.lblCom.Text)
            Assert.Equal(Color.Red, d.Frm.lblCom.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub CambiarServidorShowsErrorForUnreachableNameThenConnectsToLocalhost()
        Using d As New FormDriver
            d.Answer = "nohost.invalid"
            d.Frm.mnuServCh.PerformClick()
            ' The error box quotes the connection string, with the entered name and port 1433.
            Assert.Contains(d.Boxes, Function(b) b.Contains("Data Source=nohost.invalid,1433"))
            Assert.True(d.Frm.pctNoBD.Visible)
            Assert.False(d.Frm.pctBd.Visible)

            d.Answer = "localhost"
            d.Frm.mnuServCh.PerformClick()
            Assert.True(d.Frm.pctBd.Visible)
            Assert.False(d.Frm.pctNoBD.Visible)
            Assert.Equal(ConnectionState.Open, d.Connection.State)
        End Using
    End Sub

    <Fact>
    Public Sub CambiarServidorWithEmptyEntryKeepsConnection()
        Using d As New FormDriver
            ' An empty string, unlike Nothing, presses OK with an empty entry; the only box
            ' expected is that InputBox, so no error box appears and the open connection is kept.
            d.Answer = ""
            d.Frm.mnuServCh.PerformClick()
            Assert.Single(d.Boxes)
            Assert.True(d.Frm.pctBd.Visible)
            Assert.Equal(ConnectionState.Open, d.Connection.State)
        End Using
    End Sub
End Class
