' Test helpers: closes the modal message boxes (and, if asked, other modal forms) that code under test
' opens on the test's thread, recording the message texts; pumps the message loop until a condition holds.
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public NotInheritable Class MsgBoxCatcher
    Implements IDisposable

    ''' <summary>Texts of the message boxes closed so far, in order.</summary>
    Public ReadOnly Texts As New List(Of String)
    ''' <summary>Called on each tick for every other open form (e.g. to click a modal dialog's button).</summary>
    Public Property OnForm As Action(Of Form)

    Private WithEvents oTimer As New Timer With {.Interval = 100}

    ''' <summary>Create on the thread that will show the boxes: the timer ticks inside their modal loop.</summary>
    Public Sub New(Optional onForm As Action(Of Form) = Nothing)
        Me.OnForm = onForm
        oTimer.Start()
    End Sub

    Public ReadOnly Property AllText As String
        Get
            Return String.Join(vbLf & "---" & vbLf, Texts)
        End Get
    End Property

    Private Sub oTimer_Tick(sender As Object, e As EventArgs) Handles oTimer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Dim fi = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Texts.Add(f.Text & ": " & If(fi Is Nothing, "", CStr(fi.GetValue(f))))
                f.Close()
            ElseIf OnForm IsNot Nothing Then
                OnForm.Invoke(f)
            End If
        Next
    End Sub

    ''' <summary>Pumps the message loop until cond is true or the time is up; returns cond.</summary>
    Public Shared Function WaitFor(cond As Func(Of Boolean), Optional ms As Integer = 5000) As Boolean
        Dim sw = Diagnostics.Stopwatch.StartNew()
        Do Until cond() OrElse sw.ElapsedMilliseconds > ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return cond()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        oTimer.Dispose()
    End Sub
End Class
