''' <summary>
''' Wraps Timer1 in a control that the host sizes, times, starts and stops. Timer1's Tick and
''' Disposed events go to ExecuteEvent with MyParent and a name built from MyName. Load copies
''' MyParent from the parent form.
''' </summary>
Public Class RTMTimer
    Public IdObject As Integer = 0
    Public MyParent As Object
    Public Comment As String = ""
    Public ImageFile As String = ""
    Public MyName As String = ""
    Public Sub Initialize(ByVal myWidth As Integer, myHeight As Integer)
        Me.Width = myWidth
        Me.Height = myHeight
    End Sub
    Public Sub SetTimer(ByVal intervallo As Integer)
        Timer1.Interval = intervallo
    End Sub
    Public Sub SetTimerOn()
        Timer1.Start()
    End Sub
    Public Sub SetTimerOff()
        Timer1.Stop()
    End Sub
    ''' <summary>
    ''' Disabling the control stops Timer1, and enabling it restarts ticking even after SetTimerOff.
    ''' </summary>
    Private Sub RTMTimer_EnabledChanged(sender As Object, e As System.EventArgs) Handles MyBase.EnabledChanged
        Timer1.Enabled = Me.Enabled
    End Sub

    Private Sub RTMTimer_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' The call is late bound, so the parent form must expose a MyParent member, and this is
        ' only checked at run time.
        MyParent = CObj(Me.ParentForm).MyParent
    End Sub

    Private Sub Timer1_Disposed(sender As Object, e As System.EventArgs) Handles Timer1.Disposed
        ExecuteEvent(MyParent, MyName & "_DISPOSED", sender, e)
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick
        ' If MyName is "Clock", the event name is "Clock_TICK".
        ExecuteEvent(MyParent, MyName & "_TICK", sender, e)
    End Sub

End Class
