Imports System.Reflection

''' <summary>
''' Runs a test's steps from a timer on the UI thread, one step a tick, so that a step may open a
''' modal window (posted, not run inside the tick) and the following steps still run inside it.
''' </summary>
Public Class UiScript
    Implements IDisposable

    Private ReadOnly _steps As New Queue(Of Func(Of Boolean))()
    Private ReadOnly _timer As New System.Windows.Forms.Timer() With {.Interval = 60}
    Private _busy As Boolean
    ''' <summary>The text of each message box answered, in order.</summary>
    Public ReadOnly Messages As New List(Of String)()
    ''' <summary>Past this time the script gives up and closes any modal window, so no test hangs.</summary>
    Private ReadOnly _deadline As DateTime = DateTime.Now.AddSeconds(90)
    Public Property TimedOut As Boolean

    Public Sub New()
        AddHandler _timer.Tick, AddressOf OnTick
        _timer.Start()
    End Sub

    ''' <summary>A step that is retried each tick until it returns True.</summary>
    Public Function Until(stepDone As Func(Of Boolean)) As UiScript
        _steps.Enqueue(stepDone)
        Return Me
    End Function

    ''' <summary>Waits for an open window of the type, then runs the action on it.</summary>
    Public Function OnForm(Of T As Form)(action As Action(Of T)) As UiScript
        Return Until(Function()
                         Dim found = TryCast(OpenForm(Function(f) TypeOf f Is T), T)
                         If found Is Nothing Then Return False
                         action(found)
                         Return True
                     End Function)
    End Function

    ''' <summary>Posts the action to the UI thread's queue, where it may open a modal window.</summary>
    Public Function Post(target As Control, action As Action) As UiScript
        Return Until(Function()
                         target.BeginInvoke(action)
                         Return True
                     End Function)
    End Function

    ''' <summary>Waits for a message box, records its text and closes it with the answer.</summary>
    Public Function Answer(result As DialogResult) As UiScript
        Return Until(Function()
                         Dim box = OpenForm(Function(f) f.GetType().Name = "MessageBoxForm")
                         If box Is Nothing Then Return False
                         Dim textField = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                         Messages.Add(box.Text & ": " & CStr(textField?.GetValue(box)))
                         box.DialogResult = result
                         Return True
                     End Function)
    End Function

    Public ReadOnly Property Done As Boolean
        Get
            Return _steps.Count = 0
        End Get
    End Property

    Public Shared Function OpenForm(match As Func(Of Form, Boolean)) As Form
        Return Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso match(f))
    End Function

    Private Sub OnTick(sender As Object, e As EventArgs)
        If _steps.Count > 0 AndAlso DateTime.Now > _deadline Then
            TimedOut = True
            _steps.Clear()
            For Each modal In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                modal.DialogResult = DialogResult.Cancel
            Next
        End If
        If _busy OrElse _steps.Count = 0 Then Return
        _busy = True
        Try
            If _steps.Peek()() Then _steps.Dequeue()
        Finally
            _busy = False
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class
