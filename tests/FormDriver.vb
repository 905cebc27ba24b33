Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Shows frmSQLtest as the program does, so that its Load runs, and answers the modal boxes it
''' opens (MsgBox, InputBox) from a timer on the same thread, so that no test hangs.
''' </summary>
Public Class FormDriver
    Implements IDisposable

    Public ReadOnly Frm As New vbADOdemo.frmSQLtest
    ''' <summary>The texts held by each box answered so far.</summary>
    Public ReadOnly Boxes As New List(Of String)
    ''' <summary>What an InputBox is answered with; Nothing presses Cancel.</summary>
    Public Answer As String
    Private ReadOnly tmrBoxes As New Timer With {.Interval = 100}

    Public Sub New()
        AddHandler tmrBoxes.Tick, AddressOf AnswerBoxes
        tmrBoxes.Start()
        Frm.Show()
    End Sub

    Private Sub AnswerBoxes(sender As Object, e As EventArgs)
        For Each box In Application.OpenForms.OfType(Of Form)().Where(Function(f) f IsNot Frm AndAlso f.Visible).ToList()
            Boxes.Add(String.Join(vbLf, From f In box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
                                        Where f.FieldType Is GetType(String) Select CStr(f.GetValue(box))))
            Dim input = box.Controls.OfType(Of TextBox)().FirstOrDefault()
            If input IsNot Nothing AndAlso Answer Is Nothing Then
                box.CancelButton.PerformClick()
            Else
                If input IsNot Nothing Then input.Text = Answer
                box.AcceptButton.PerformClick()
            End If
        Next
    End Sub

    ''' <summary>Pumps the form's messages until done is true or the seconds have passed.</summary>
    Public Function WaitFor(done As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        Dim limit = Date.Now.AddSeconds(seconds)
        Do Until done() OrElse Date.Now > limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return done()
    End Function

    ''' <summary>The form's database connection (clsDatos.sqlConn).</summary>
    Public Function Connection() As SqlClient.SqlConnection
        Dim datos = Frm.GetType().GetField("clsConn", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Frm)
        Return datos.GetType().GetField("sqlConn", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(datos)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Frm.Close()
        tmrBoxes.Dispose()
    End Sub
End Class
