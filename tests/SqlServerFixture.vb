Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' Runs the SQL Server stand-in from stubs/ on a data folder of the tests' own, whose table
''' tablaprueba starts empty.
''' </summary>
Public Class SqlServerFixture
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Table As String = Path.Combine(Folder, "bdSelravio", "tablaprueba.tsv")
    Private ReadOnly server As Process

    Public Sub New()
        Directory.CreateDirectory(Path.GetDirectoryName(Table))
        File.WriteAllText(Table, String.Join(vbTab, "codigo", "descripcion", "portada:varbinary", "codinterno", "isbn",
                                             "autor", "titulo", "precio") & vbLf)
        server = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServer.exe") &
                                                    """ """ & Folder & """") With {.UseShellExecute = False})
        ' Polls port 1433 every 100 ms; once the 30 seconds pass, the filter no longer catches, so
        ' a server that never starts fails the fixture.
        Dim limit = Date.Now.AddSeconds(30)
        Do
            Try
                Using probe As New TcpClient("127.0.0.1", 1433)
                End Using
                Exit Do
            Catch ex As SocketException When Date.Now < limit
                Threading.Thread.Sleep(100)
            End Try
        Loop
    End Sub

    ''' <summary>Adds a row to tablaprueba, with a blank cover of the given width beside it.</summary>
    Public Sub AddItem(codigo As String, description As String, coverWidth As Integer, ParamArray rest() As String)
        ' The cover is saved as <width>.png beside the table, so two items with the same width
        ' share one file.
        Using cover As New Bitmap(coverWidth, 1)
            cover.Save(Path.Combine(Path.GetDirectoryName(Table), coverWidth & ".png"), Imaging.ImageFormat.Png)
        End Using
        ' The remaining values follow the header order: codinterno, isbn, autor, titulo, precio. A
        ' tab or newline inside a value would break the row.
        File.AppendAllText(Table, String.Join(vbTab, {codigo, description, coverWidth & ".png"}.Concat(rest)) & vbLf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
        server.WaitForExit()
        ' Pooled connections to the killed server are dropped so that no later connection reuses
        ' them.
        SqlClient.SqlConnection.ClearAllPools()
        Directory.Delete(Folder, True)
    End Sub
End Class

<CollectionDefinition("SQL Server")>
Public Class SqlServerCollection
    Implements ICollectionFixture(Of SqlServerFixture)
End Class
