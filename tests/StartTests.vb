''' <summary>The start with no SQL server: shows the error box, then the no-database icon.</summary>
Public Class StartTests
    <Fact>
    Public Sub StartWithoutServerShowsErrorThenNoDatabaseIcon()
        Using d As New FormDriver
            Assert.Contains(d.Boxes, Function(b) b.Contains("Data Source=Obdatia,1433;Initial Catalog=bdSelravio"))
            Assert.True(d.Frm.pctNoBD.Visible)
            Assert.False(d.Frm.pctBd.Visible)
            Assert.Equal("Lector desactivado", d.Frm.lblCom.Text)
        End Using
    End Sub
End Class
