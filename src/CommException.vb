''' <summary>
''' Application exception whose message is exactly the reason text passed in.
''' </summary>
Friend Class CommException
    Inherits ApplicationException

    Public Sub New(ByVal Reason As String)
        MyBase.New(Reason)
    End Sub
End Class
