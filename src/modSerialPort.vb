' Wraps the Windows CE coredll serial-port functions around a single shared port handle. OpenPort
' must run first: it opens the named port exclusively, reads the current device settings, sets
' 9600 baud, 8 data bits, no parity and one stop bit, then sets every timeout to zero. WritePort
' and ReadPort use that handle, and ClosePort releases it. Each routine catches its own exceptions
' and writes the message to the console, so callers learn about failures only through return
' values: 1 or 0 from OpenPort, and a byte count or -1 from ReadPort.
Option Strict Off
Option Explicit On
Module modSerialPort
	'*'* vbADOdemo
	'*'*
	'*'* Archivo: modSerialPort.bas
	'*'* Descripción: para comunicación en serie
    Structure DCB
        ''' <summary>
        ''' Field order and sizes follow the native DCB layout, because the structure is passed by
        ''' reference to GetCommState and SetCommState; reordering or resizing any field would shift
        ''' every field after it.
        ''' </summary>
        Dim DCBlength As Integer 'sizeof(DCB)
        Dim BaudRate As Integer 'Current baud rate
        ''' <summary>
        ''' Packs the native flag bits into one Integer; OpenPort keeps whatever value GetCommState
        ''' returned.
        ''' </summary>
        Dim fBitFields As Integer ' Flags (fBinary, fParity, ...)
        Dim wReserved As Short  'Not currently used
        Dim XonLim As Short 'Transmit XON threshold
        Dim XoffLim As Short  'Transmit XOFF threshold
        Dim ByteSize As Byte  'Number of bits/byte, 4-8
        Dim Parity As Byte  'Parity setting. (MS_PARITY)
        Dim StopBits As Byte  'Stop bit setting. (MS_STOPBITS)
        Dim XonChar As Byte  'Tx and Rx XON character
        Dim XoffChar As Byte  'Tx and Rx XOFF character
        Dim ErrorChar As Byte  'Parity error replacement char
        Dim EofChar As Byte  'End of Input character
        Dim EvtChar As Byte  'Received Event character
        Dim wReserved1 As Short    'Reserved; do not use
    End Structure

    ''' <summary>
    ''' The five Integer fields are in native order and are passed by reference to GetCommTimeouts
    ''' and SetCommTimeouts.
    ''' </summary>
    Structure COMMTIMEOUTS
        Dim ReadIntervalTimeout As Integer
        Dim ReadTotalTimeoutMultiplier As Integer
        Dim ReadTotalTimeoutConstant As Integer
        Dim WriteTotalTimeoutMultiplier As Integer
        Dim WriteTotalTimeoutConstant As Integer
    End Structure

    'External Functions (Marshal parameters)

    Declare Function CreateFile Lib "coredll.dll" Alias "CreateFile" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As IntPtr) As IntPtr

    Declare Function GetCommState Lib "coredll.dll" Alias "GetCommState" (ByVal nCid As IntPtr, ByRef lpDCB As DCB) As Boolean

    Declare Function SetCommState Lib "coredll.dll" Alias "SetCommState" (ByVal nCid As IntPtr, ByRef lpDCB As DCB) As Boolean

    Declare Function GetCommTimeouts Lib "coredll.dll" Alias "GetCommTimeouts" (ByVal hFile As IntPtr, ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean

    Declare Function SetCommTimeouts Lib "coredll.dll" Alias "SetCommTimeouts" (ByVal hFile As IntPtr, ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean

    Declare Function WriteFile Lib "coredll.dll" Alias "WriteFile" (ByVal hFile As IntPtr, ByVal lpBuffer() As Byte, ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As IntPtr) As Boolean

    Declare Function ReadFile Lib "coredll.dll" Alias "ReadFile" (ByVal hFile As IntPtr, ByVal lpBuffer() As Byte, ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByVal lpOverlapped As IntPtr) As Boolean

    Declare Function CloseHandle Lib "coredll.dll" Alias "CloseHandle" (ByVal hObject As IntPtr) As Boolean

    'Constants
    Public Const GENERIC_READ As Integer = &H80000000

    Public Const GENERIC_WRITE As Integer = &H40000000

    Public Const OPEN_EXISTING As Integer = 3

    Public Const FILE_ATTRIBUTE_NORMAL As Integer = &H80

    Public Const NOPARITY As Integer = 0

    Public Const ONESTOPBIT As Integer = 0

    ''' <summary>
    ''' Holds the handle from the most recent OpenPort call and is read by every other routine, so
    ''' those routines depend on OpenPort having run first.
    ''' </summary>
    Private hSerialPort As IntPtr

    Public oEncoder As New System.Text.ASCIIEncoding
    ''' <summary>
    ''' Code page 1252 maps bytes 128 to 255 to characters, while ASCIIEncoding does not; neither
    ''' encoder is used inside this module.
    ''' </summary>
    Public oEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

    Public Sub WritePort(ByRef Buffer() As Byte, ByVal BytesToWrite As Integer)

        Dim BytesWritten As Integer

        Try

            ' With a zero overlapped pointer the write is synchronous, and BytesWritten is filled
            ' in but not returned to the caller.
            If Not WriteFile(hSerialPort, Buffer, BytesToWrite, BytesWritten, IntPtr.Zero) Then
                ' The Catch below handles this exception, so WritePort returns normally whether or
                ' not the write succeeded.
                Throw New CommException("No se puede escribir en COM1")
            End If

        Catch ex As Exception

            Console.WriteLine(ex.Message)

        End Try


    End Sub

    Public Sub ClosePort()

        Try

            ' A failed close is reported on the console and does not raise an exception.
            If Not CloseHandle(hSerialPort) Then
                Console.WriteLine("No se puede liberar identificador para COM1")
            End If

        Catch ex As Exception

            Console.WriteLine(ex.Message)

        End Try

    End Sub

    Public Function OpenPort(ByVal strCOM As String) As Integer

        Dim cto As COMMTIMEOUTS
        Dim dcb As DCB

        Try

            ' A share mode of 0 requests exclusive access, and OPEN_EXISTING requires that the
            ' port device already exists.
            hSerialPort = CreateFile(strCOM, (GENERIC_READ Or GENERIC_WRITE), 0, IntPtr.Zero, OPEN_EXISTING, FILE_ATTRIBUTE_NORMAL, IntPtr.Zero)
            ' -1 is the invalid-handle value that CreateFile returns on failure.
            If hSerialPort.ToInt32() = -1 Then
                Throw New CommException("No se puede obtener un identificador para el puerto " & strCOM)
            End If

            Dim f As Boolean

            ' The current settings are read first so that any fields not changed below keep the
            ' driver's values when SetCommState writes them back.
            f = GetCommState(hSerialPort, dcb)

            If Not f Then
                Throw New CommException("No se puede recuperar la configuración actual del control")
            End If

            dcb.BaudRate = 9600
            dcb.ByteSize = 8
            dcb.Parity = NOPARITY
            dcb.StopBits = ONESTOPBIT

            f = SetCommState(hSerialPort, dcb)

            If Not f Then
                Throw New CommException("No se puede reconfigurar COM1")
            End If

            f = GetCommTimeouts(hSerialPort, cto)

            If Not f Then
                Throw New CommException("No se puede recuperar la configuración actual de tiempo de espera")
            End If

            ' When all timeouts are zero, ReadFile waits until the requested number of bytes
            ' arrives, and writes are not timed out.
            cto.ReadIntervalTimeout = 0
            cto.ReadTotalTimeoutConstant = 0
            cto.ReadTotalTimeoutMultiplier = 0
            cto.WriteTotalTimeoutConstant = 0
            cto.WriteTotalTimeoutMultiplier = 0

            f = SetCommTimeouts(hSerialPort, cto)

            If Not f Then
                Throw New CommException("No se puede reconfigurar el tiempo de espera")
            End If

            ' The handle stays open in hSerialPort until ClosePort is called.
            Return 1

        Catch ex As Exception

            Console.WriteLine(ex.Message)

            Return 0

        End Try

    End Function

    Public Function ReadPort(ByVal BytesToRead As Integer, ByRef Buffer() As Byte) As Integer

        Dim BytesRead As Integer

        Try

            ' Buffer must hold at least BytesToRead bytes, and under the zero timeouts set by
            ' OpenPort this call blocks until that many bytes arrive.
            If Not ReadFile(hSerialPort, Buffer, BytesToRead, BytesRead, IntPtr.Zero) Then
                Throw New CommException("No se puede leer de COM1")
            End If

            Return BytesRead

        Catch ex As Exception

            Console.WriteLine(ex.Message)

            ' -1 marks a failure, which keeps it distinct from a successful read that returns 0
            ' bytes.
            Return -1

        End Try

    End Function

End Module
