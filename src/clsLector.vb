Option Explicit On

''' <summary>
''' StatePort holds 0 until the port first opens, Scanning while the port is open and read, and
''' NotScanning while it is closed but the thread is alive.
''' </summary>
Public Class clsLector
    'Estados del puerto	
    Dim StatePort As Integer = 0
    'Valores de StatePort que ve el formulario
    Public Enum PortState
        Scanning = 1
        NotScanning = 2
    End Enum
    'Thread en el que estará el puerto constantemente leyendo
    Dim thrReading As New Threading.Thread(AddressOf thrTask)
    'Variables globales
    Dim strLastReading As String 'Para guardar la última lectura
    'Evento
    Public Event NewReading() 'Evento que se dispara cada vez que se lee una nueva cadena
    '===================================================================================
    '                              PROPIEDADES DE LA CLASE                              
    '--------------------------------                          -------------------------
    'Devuelve el estado del puerto
    Public ReadOnly Property State() As Integer
        Get
            State = StatePort
        End Get
    End Property
    'Devuelve la última lectura (Tiene que coincidir con el evento NewReading)
    Public ReadOnly Property LastReading() As String
        Get
            ' Reading clears the buffer, so a second read returns "" until more text arrives.
            Dim strLast As String 'Uso la variable local para borrar la lectura y
            strLast = strLastReading 'poder retonar la última lectura sin usar 2 instrucciones
            strLastReading = ""
            LastReading = strLast
        End Get
    End Property
    '===================================================================================
    '                                 METODOS DE LA CLASE
    '--------------------------------                          -------------------------
    Public Sub New()
        ' A background thread lets the process exit even though the read loop never ends.
        thrReading.IsBackground = True
    End Sub

    Public Function PortOnOff(ByVal strCOM As String) As Integer
        Try
            'Si el puerto estaba apagado enciende el puerto y el thread de
            'lectura. Si estaba encendido entonces lo apaga y si estaba pausado
            'vuelve a encenderlo sin necesidad de lanzar nuevamente el thread
            If StatePort = 0 Then
                ' A thread can only be started once: it starts with the first port that opens, and
                ' from NotScanning the port is reopened without starting it again.
                If (OpenPort(strCOM)) = 1 Then
                    StatePort = PortState.Scanning
                    thrReading.Start()
                End If
            ElseIf StatePort = PortState.Scanning Then
                ClosePort()
                StatePort = PortState.NotScanning
            ElseIf StatePort = PortState.NotScanning Then
                If (OpenPort(strCOM)) = 1 Then StatePort = PortState.Scanning
            End If
            PortOnOff = StatePort
        Catch
            Console.WriteLine(Err.Description)
            PortOnOff = -1
        End Try
    End Function
    '===================================================================================
    '                                    THREADS DE LA CLASE
    '--------------------------------                          -------------------------
    Private Sub thrTask()
        Dim byteData(4) As Byte
        While 1
            ' One byte is read per pass, and only while scanning.
            If StatePort = PortState.Scanning Then
                ReadPort(1, byteData)
                SetText(oEnc.GetString(byteData, 0, 1))
            End If
        End While
    End Sub

    Private Sub SetText(ByVal text As String)
        ' A carriage return ends a line and is not stored. The event fires on the reading thread,
        ' so form handlers must marshal to the UI thread. Text keeps piling up until LastReading
        ' is read.
        If Not Asc(text) = 13 Then
            strLastReading &= text
        Else
            RaiseEvent NewReading()
        End If
    End Sub
End Class
