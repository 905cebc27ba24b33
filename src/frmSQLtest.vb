Imports System.IO
Imports System.Data.SqlClient
Public Class frmSQLtest

#Region "Variables"

    Private clsConn As clsDatos
    Private myReader As SqlDataReader
    Private WithEvents miLector As clsLector

#End Region

#Region "Eventos del formulario"
    Private Sub frmSQLtest_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        With miLector
            ' PortOnOff works as a toggle, so it is called only while scanning to make sure it
            ' closes the port rather than opens it.
            If .State = clsLector.PortState.Scanning Then
                .PortOnOff("COM1:")
            End If
        End With
        miLector = Nothing
        myReader = Nothing
        clsConn.Disconnect()
        clsConn = Nothing
    End Sub
    Private Sub frmSQLtest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        clsConn = New clsDatos
        SetStatusBD(Connect2server("Obdatia", clsConn))
        miLector = New clsLector
        lblCom.Text = "Lector desactivado"
        lblCom.ForeColor = Color.Red
    End Sub
#End Region

#Region "Menu Cambiar Servidor"
    Private Sub mnuServCh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuServCh.Click
        Dim servidor As String
        servidor = InputBox("Ingrese el nombre del servidor SQL", "Especificar servidor SQL", "Obdatia")
        ' Cancel and an empty entry both return "", and both keep the current connection.
        If servidor = "" Then Exit Sub
        ' The old connection is dropped first, so a failed new server leaves no connection and
        ' shows pctNoBD.
        clsConn.Disconnect()
        SetStatusBD(Connect2server(servidor, clsConn))
    End Sub
#End Region


#Region "Rutinas de conexion"
    Private Function Connect2server(ByVal strServer As String, ByRef oConn As clsDatos) As Boolean

        ' Description: Attempt to connect to the server
        Dim ConnString As String

        ' Modificado Abr. 2005. Error al quitar espacio entre la IP y el puerto
        ' Modificado Sep. 2006 hace una llamada a clsDatos.connect para establecer conexión
        ConnString = "Data Source=" & strServer & ",1433;Initial Catalog=bdSelravio;User Id=sa;Password=YOUR_PASSWORD;"

        ' The port is appended after a comma, so strServer must be a host or IP with no port of
        ' its own.
        Return clsConn.connect(ConnString)

    End Function
    ''' <summary>
    ''' pctBd and pctNoBD share one location, so exactly one is visible.
    ''' </summary>
    Private Sub SetStatusBD(ByVal ok As Boolean)
        ' Description: Establece el estado del icono de conexion con la base de datos
        If ok = True Then
            pctBd.Visible = True
            pctNoBD.Visible = False
        Else
            pctBd.Visible = False
            pctNoBD.Visible = True
        End If
    End Sub

#End Region


#Region "Rutinas para Presentar Imagenes"
    'delegado
    Public Delegate Sub SetImgCallback(ByVal img As Image)

    'rutina usada para convertir el arreglo de bytes en imagen
    Function ByteArrayToImage(ByVal bytImgData() As Byte, ByVal length As Integer) As Image
        Dim bytImgStream As New MemoryStream(bytImgData)
        Using bmp As New Bitmap(bytImgStream)
            ' A copy gives an image that no longer depends on bytImgStream, which GDI+ needs open
            ' for the whole life of a stream-based Bitmap.
            Return New Bitmap(bmp)
        End Using
    End Function

    ''' <summary>
    ''' dbGetItem writes controls only through SetImg, SetLbl and SetTxt, which marshal to the UI
    ''' thread if this event arrives on another thread.
    ''' </summary>
    Private Sub miLector_NewReading() Handles miLector.NewReading
        dbGetItem(miLector.LastReading)
    End Sub

    Private Sub mnuActLec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuActLec.Click
        Dim LocResult As Integer
        With Me.mnuActLec
            ' Any result other than Scanning or NotScanning leaves the menu and label unchanged.
            LocResult = miLector.PortOnOff("COM1:")
            If LocResult = clsLector.PortState.Scanning Then
                .Text = "Desactivar Lector"
                Me.lblCom.ForeColor = Color.Green
                Me.lblCom.Text = "Lector Activado"
            ElseIf LocResult = clsLector.PortState.NotScanning Then
                .Text = "Activar Lector"
                Me.lblCom.ForeColor = Color.Red
                Me.lblCom.Text = "Lector desactivado"
            End If
        End With
    End Sub

    ''' <summary>
    ''' Quotes in item are doubled so a code containing ' stays inside the literal. When nothing
    ''' matches, the previous item stays on screen and only lblBD changes.
    ''' </summary>
    Private Sub dbGetItem(ByVal item As String)
        ' Description     : Esta rutina esta diseñada para buscar un solo item

        '
        ' History
        ' -----------------------------------------------
        ' 20081001 - Inicial
        ' 2013.10-Portada sustituye imagen, 
        '            Cod. ISBN sustituye Código BAR (60 caracteres)
        ' -----------------------------------------------

        Try
            ' La siguiente linea es la manera correcta de construir el SQL
            myReader = clsConn.Run("SELECT * FROM tablaprueba WHERE codigo='" & Replace(item, "'", "''") & "'")
            ' Only the first matching row is shown.
            If myReader.Read = True Then

                Dim tmpBinaryValue() As Byte
                ' Columns are read by ordinal under SELECT *: 1 description, 2 cover bytes, 3
                ' internal code, 4 ISBN, 5 author, 6 title, 7 price. Reordering the table's
                ' columns shifts every field, and GetString throws on a NULL or non-string column.
                tmpBinaryValue = CType(myReader.GetSqlBinary(2), Byte())
                SetImg(ByteArrayToImage(tmpBinaryValue, tmpBinaryValue.Length))

                SetLbl(myReader.GetString(3), Me.lblCodigo, Color.Black)
                SetTxt(myReader.GetString(1), Me.txtDesc)
                SetLbl(myReader.GetString(5), Me.lblAutor, Color.Black)
                SetLbl(myReader.GetString(4), Me.lblISBN, Color.Black)
                SetLbl(myReader.GetString(6), Me.lblTitulo, Color.Black)
                SetLbl(myReader.GetString(7), Me.lblPrecio, Color.Black)

                SetLbl("Item encontrado", Me.lblBD, Color.Green)

            Else
                SetLbl("Item no encontrado", Me.lblBD, Color.Red)
            End If

            '' Limpiar y cerrar el control
            myReader.Close()

        Catch
            ' Fields written before the failure keep their new values.
            MsgBox(Err.Description)
            If myReader IsNot Nothing Then myReader.Close()
        End Try
    End Sub

    'funcion para setearle el control de la imagen con miento
    'asincrono al subproceso que usamos para generarla
    Private Sub SetImg(ByVal img As Image)
        If (Me.imagen1.InvokeRequired) Then
            Dim d As New SetImgCallback(AddressOf SetImg)
            Me.Invoke(d, New Object() {img})
        Else
            Me.imagen1.Image = img
        End If

    End Sub
#End Region


#Region "Rutinas para modificar textos"

    '     Description: Write to a textbox control w/event threading
    Delegate Sub SetTxtCallback(ByVal text As String, ByRef otxt As TextBox)
    Private Sub SetTxt(ByVal text As String, ByRef otxt As TextBox)
        ' InvokeRequired compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.
        If (otxt.InvokeRequired) Then
            Dim d As New SetTxtCallback(AddressOf SetTxt)
            Me.Invoke(d, New Object() {text, otxt})
        Else
            otxt.Text = text
        End If
    End Sub

    ' Description : Write to a label control w/event threading
    Delegate Sub SetLblCallback(ByVal text As String, ByRef olbl As Label, ByVal color As Color)
    Private Sub SetLbl(ByVal text As String, ByRef olbl As Label, ByVal color As Color)
        ' InvokeRequired compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.
        If (olbl.InvokeRequired) Then
            Dim d As New SetLblCallback(AddressOf SetLbl)
            Me.Invoke(d, New Object() {text, olbl, color})
        Else
            With olbl
                .Text = text
                .ForeColor = color
            End With
        End If
    End Sub

#End Region

End Class
