Imports System.Reflection
Imports System.Threading

' Forms and GDI+ under Mono are not safe to use from two threads at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper. Runs a test body on a thread of its own, so the program's default form instances
''' (My.Forms) are new for each test, and answers the modal boxes that the program opens: a message
''' box is recorded and answered; any other dialog is handed to OnDialog (run from the dialog's own loop), or cancelled.
''' </summary>
Public Class UI
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Dialogs As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK
    Public OnDialog As Action(Of Form)
    Private ReadOnly seen As New HashSet(Of Form)
    Private WithEvents tmr As New Windows.Forms.Timer With {.Interval = 50}

    Public Sub New()
        tmr.Start()
    End Sub

    Private Sub tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmr.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If Not f.Visible OrElse Not f.Modal OrElse seen.Contains(f) Then Continue For
            seen.Add(f)
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.DialogResult = Answer
            Else
                Dialogs.Add(f.Name)
                If OnDialog Is Nothing Then f.DialogResult = DialogResult.Cancel Else f.BeginInvoke(OnDialog, f)
            End If
        Next
    End Sub

    ''' <summary>Pumps messages for a while, so timers and modal boxes run.</summary>
    Public Shared Sub Wait(ByVal ms As Integer)
        Dim sw = Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>Runs body on a new thread and rethrows what it threw.</summary>
    Public Shared Sub Run(ByVal body As Action)
        Dim err As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    body()
                                Catch ex As Exception
                                    err = ex
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
    End Sub

    ''' <summary>Raises an event of a control the way a user's action raises it (OnKeyPress etc.).</summary>
    Public Shared Sub Raise(ByVal ctrl As Object, ByVal onMethod As String, ByVal args As EventArgs)
        ctrl.GetType().GetMethod(onMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctrl, {args})
    End Sub

    ''' <summary>Runs act once, ms from now, from the message loop (as a user's click arrives).</summary>
    Public Shared Sub After(ByVal ms As Integer, ByVal act As Action)
        Dim t As New Windows.Forms.Timer With {.Interval = ms}
        AddHandler t.Tick, Sub()
                               t.Dispose()
                               act()
                           End Sub
        t.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tmr.Stop()
        tmr.Dispose()
    End Sub
End Class
