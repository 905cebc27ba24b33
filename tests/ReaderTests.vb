Imports System.IO

''' <summary>
''' Activar/Desactivar Lector, scans and closing the window: the reader on COM1, here a FIFO in a
''' working directory of the test's own that the serial-port stand-in reads, with the SQL Server
''' stand-in answering.
''' </summary>
<Collection("SQL Server")>
Public Class ReaderTests
    Implements IDisposable

    ''' <summary>
    ''' libc readlink writes a link's target into the buffer without a terminating zero and returns
    ''' its length, or -1 when the descriptor does not exist, which PortOpen clamps to 0 so an
    ''' unused descriptor yields an empty string.
    ''' </summary>
    Private Declare Function readlink Lib "libc" (path As String, buffer() As Byte, size As Integer) As Integer
    Private ReadOnly db As SqlServerFixture
    Private ReadOnly home As String = Environment.CurrentDirectory
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own random temp directory
    ''' holding a FIFO named COM1.
    ''' </summary>
    Private ReadOnly port As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "COM1")

    Public Sub New(db As SqlServerFixture)
        Me.db = db
        Directory.CreateDirectory(Path.GetDirectoryName(port))
        MakePort()
        Environment.CurrentDirectory = Path.GetDirectoryName(port)
    End Sub

    Private Sub MakePort()
        ' mkfifo creates the named pipe, with the path quoted for spaces; WaitForExit makes sure
        ' it exists before the form tries to open it.
        Process.Start("mkfifo", """" & port & """").WaitForExit()
    End Sub

    ''' <summary>Whether this process holds COM1 open.</summary>
    Private Function PortOpen() As Boolean
        ' Scans descriptors 0 to 1023 and counts the port as open when any of them links to
        ' exactly this FIFO's path.
        Dim target(4095) As Byte
        Return Enumerable.Range(0, 1024).Any(Function(fd) Text.Encoding.UTF8.GetString(target, 0,
                                             Math.Max(0, readlink("/proc/self/fd/" & fd, target, target.Length))) = port)
    End Function

    ''' <summary>Sends a code as the reader does, ended by a carriage return.</summary>
    Private Sub Scan(code As String)
        ' Opening a FIFO for writing blocks until a reader holds it open, so a scan only completes
        ' once the reader is activated.
        File.WriteAllText(port, code & vbCr)
    End Sub

    <Fact>
    Public Sub ActivarLectorOpensPortAndDesactivarClosesIt()
        Using d As New FormDriver
            ' Each click toggles the reader; the third pass checks that the port opens again after
            ' being closed.
            For Each state In {True, False, True}
                d.Frm.mnuActLec.PerformClick()
                Assert.Equal(state, PortOpen())
                Assert.Equal(If(state, "Lector Activado", "Lector desactivado"), d.Frm.lblCom.Text)
                Assert.Equal(If(state, Color.Green, Color.Red), d.Frm.lblCom.ForeColor)
                Assert.Equal(If(state, "Desactivar Lector", "Activar Lector"), d.Frm.mnuActLec.Text)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ActivarLectorKeepsLabelAndMenuWhenPortCannotOpenAndOpensItOnceItCan()
        ' With the FIFO gone, opening COM1 fails, so the first click must leave label and menu
        ' unchanged until MakePort recreates it.
        File.Delete(port)
        Using d As New FormDriver
            d.Frm.mnuActLec.PerformClick()
            Assert.Equal("Lector desactivado", d.Frm.lblCom.Text)
            Assert.Equal(Color.Red, d.Frm.lblCom.ForeColor)
            Assert.Equal("Activar Lector", d.Frm.mnuActLec.Text)

            MakePort()
            d.Frm.mnuActLec.PerformClick()
            Assert.True(PortOpen())
            Assert.Equal("Lector Activado", d.Frm.lblCom.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ScanShowsTheItem()
        db.AddItem("O'Neil-1", "Una novela", 7, "L-0001", "978-0-00-000000-2", "Un autor", "Un título", "12,50")
        Using d As New FormDriver
            d.Frm.mnuActLec.PerformClick()
            Scan("O'Neil-1")
            ' The result arrives asynchronously from the port, so WaitFor pumps messages until the
            ' label changes or 30 seconds pass.
            Assert.True(d.WaitFor(Function() d.Frm.lblBD.Text = "Item encontrado"))
            Assert.Equal(Color.Green, d.Frm.lblBD.ForeColor)
            Assert.Equal(7, d.Frm.imagen1.Image.Width)
            Assert.Equal("L-0001", d.Frm.lblCodigo.Text)
            Assert.Equal("Una novela", d.Frm.txtDesc.Text)
            Assert.Equal("Un autor", d.Frm.lblAutor.Text)
            Assert.Equal("978-0-00-000000-2", d.Frm.lblISBN.Text)
            Assert.Equal("Un título", d.Frm.lblTitulo.Text)
            Assert.Equal("12,50", d.Frm.lblPrecio.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ScanOfUnknownCodeShowsNotFoundAndLeavesTheFields()
        Using d As New FormDriver
            d.Frm.mnuActLec.PerformClick()
            Scan("no existe")
            Assert.True(d.WaitFor(Function() d.Frm.lblBD.Text = "Item no encontrado"))
            Assert.Equal(Color.Red, d.Frm.lblBD.ForeColor)
            Assert.Equal("-", d.Frm.lblTitulo.Text)
            Assert.Null(d.Frm.imagen1.Image)
            Assert.Empty(d.Boxes)
        End Using
    End Sub

    <Fact>
    Public Sub CoverConversionLeavesNoNativeCopyBehind()
        ' A 1000 by 1000 bitmap at 32 bits per pixel decodes to about 4 MB, so 50 conversions
        ' leaving copies behind would add about 200 MB, past the 100 MB bound.
        Dim png As New MemoryStream
        Using cover As New Bitmap(1000, 1000)
            cover.Save(png, Imaging.ImageFormat.Png)
        End Using
        ' The form is never shown, so its Load does not run; only the conversion is exercised.
        Using frm As New vbADOdemo.frmSQLtest
            Dim before = Process.GetCurrentProcess().WorkingSet64
            For i = 1 To 50
                frm.ByteArrayToImage(png.ToArray(), CInt(png.Length)).Dispose()
            Next
            ' Collecting and running finalizers first means any remaining growth is memory that
            ' Dispose did not free.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            Assert.True(Process.GetCurrentProcess().WorkingSet64 - before < 100000000)
        End Using
    End Sub

    <Fact>
    Public Sub ScanWithoutConnectionShowsTheErrorAndReadsTheNextCode()
        Using d As New FormDriver
            d.Frm.mnuActLec.PerformClick()
            ' The reserved .invalid domain never resolves, so the server change fails and leaves
            ' no connection.
            d.Answer = "nohost.invalid"
            d.Frm.mnuServCh.PerformClick()
            ' Changing the server already shows an error box, so the scan's error is detected as a
            ' box beyond this count.
            Dim shown = d.Boxes.Count
            Scan("no existe")
            Assert.True(d.WaitFor(Function() d.Boxes.Count > shown))
            d.Answer = "localhost"
            d.Frm.mnuServCh.PerformClick()
            Scan("no existe")
            Assert.True(d.WaitFor(Function() d.Frm.lblBD.Text = "Item no encontrado"))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingSwitchesReaderOffOnlyWhenOnAndClosesConnection()
        ' No Using block, because Dispose is what closes the form and the assertions must run
        ' after it.
        For Each scanning In {False, True}
            Dim d As New FormDriver
            ' Taken before closing, so its state can still be read afterwards.
            Dim connection = d.Connection()
            If scanning Then d.Frm.mnuActLec.PerformClick()
            d.Dispose()
            Assert.False(PortOpen())
            Assert.Equal(ConnectionState.Closed, connection.State)
        Next
    End Sub

    ''' <summary>
    ''' The test directory is left before it is deleted, since it is the current directory.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = home
        Directory.Delete(Path.GetDirectoryName(port), True)
    End Sub
End Class
