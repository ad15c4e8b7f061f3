' A user control that wraps one button, Button1, from the imported button library and forwards
' almost every event that button raises to the object held in MyParent. Forwarding works by name.
' Each handler builds a key from Button1.Name plus an upper-case event suffix and asks
' DynaAccessUtils whether MyParent has a property with that name. If it does, the handler sets
' that property to a two-element array of sender and event args. MyParent is filled only in the
' Load handler, copied from the hosting form's own MyParent, so nothing is forwarded through it
' before Load runs. Host code sizes the control with Initialize, styles it with SetCorners,
' SetColors and SetText, and can set Comment, which appears in the form's status bar while the
' mouse rests on the button.
Imports CButtonLib
Imports First.Commons
Public Class RTMButton
    Public IdObject As Integer = 0
    ''' <summary>
    ''' Declared without a type, so it is Object and every access through it is late-bound. It stays
    ''' Nothing until RTMButton_Load copies the parent form's MyParent into it, and every forwarding
    ''' handler below looks up its properties by name.
    ''' </summary>
    Public MyParent
    ''' <summary>
    ''' Status bar text for this button. The MouseHover handler writes it into the second item of
    ''' the form's "StatusBar" strip, and MouseLeave blanks that item again.
    ''' </summary>
    Public Comment As String = ""
    ''' <summary>
    ''' Path of an optional picture for the button, resolved with GetRelativePath and loaded in
    ''' RTMButton_Load. An empty string means no image is loaded and no image size is set.
    ''' </summary>
    Public ImageFile As String = ""
    ''' <summary>
    ''' Guard for Button1_Click. It is True only while a click is being forwarded, so a Click raised
    ''' again during that forwarding falls through without calling the parent a second time.
    ''' </summary>
    Dim BttClick As Boolean = False

    ''' <summary>
    ''' Pins the inner button to the top-left corner and gives the button and this control the same
    ''' width and height, so the button covers the whole control. RTMButton_Load derives the image
    ''' size from Button1.Height and Button1.Width, so the size set here feeds that calculation when
    ''' Load runs afterwards.
    ''' </summary>
    Public Sub Initialize(myWidth As Integer, myHeight As Integer)
        Button1.Top = 0
        Button1.Left = 0
        Button1.Width = myWidth
        Button1.Height = myHeight
        Me.Width = myWidth
        Me.Height = myHeight
    End Sub

    ''' <summary>
    ''' Focus is given to, and read from, the inner button rather than this container, because
    ''' Button1 is the control that takes keyboard input and raises the GotFocus, Enter and key
    ''' events forwarded below.
    ''' </summary>
    Public Sub FocusButton()
        Button1.Focus()
    End Sub

    Public Function HasFocus() As Boolean
        Return Button1.Focused
    End Function

    ''' <summary>
    ''' Pattern shared by every forwarding handler. The key is the inner button's Name plus a fixed
    ''' suffix, for example "Button1_BACKCOLORCHANGED" when Button1.Name is "Button1". The parent
    ''' opts in to an event simply by exposing a property with that exact name. Without a matching
    ''' property the event is dropped silently. The key uses the inner button's Name, not this
    ''' control's name.
    ''' </summary>
    Private Sub Button1_BackColorChanged(sender As Object, e As EventArgs) Handles Button1.BackColorChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_BACKCOLORCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_BACKCOLORCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_BackgroundImageChanged(sender As Object, e As EventArgs) Handles Button1.BackgroundImageChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_BACKGROUNDIMAGECHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_BACKGROUNDIMAGECHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_BackgroundImageLayoutChanged(sender As Object, e As EventArgs) Handles Button1.BackgroundImageLayoutChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_BACKGROUNDIMAGELAYOUTCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_BACKGROUNDIMAGELAYOUTCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_BindingContextChanged(sender As Object, e As EventArgs) Handles Button1.BindingContextChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_BINDINGCONTEXTCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_BINDINGCONTEXTCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_CausesValidationChanged(sender As Object, e As EventArgs) Handles Button1.CausesValidationChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_CAUSESVALIDATIONCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_CAUSESVALIDATIONCHANGED", {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Same forwarding pattern. The array carries the UICuesEventArgs instance exactly as the
    ''' button raised it.
    ''' </summary>
    Private Sub Button1_ChangeUICues(sender As Object, e As UICuesEventArgs) Handles Button1.ChangeUICues
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_CHANGEUICUES") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_CHANGEUICUES", {sender, e})
        End If
    End Sub
    ''' <summary>
    ''' The flag is raised before forwarding and lowered afterwards. If the parent's property code
    ''' causes this button's Click to fire again before it returns, the nested call sees BttClick =
    ''' True and does nothing, so one user click reaches the parent once.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If BttClick = False Then
            BttClick = True
            If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_CLICK") Then
                [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_CLICK", {sender, e})
            End If
            BttClick = False
        End If
    End Sub

    Private Sub RTMButton_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' ParentForm is held as Object so MyParent can be read late-bound. This requires that the
        ' control sits on a form and that the form exposes a MyParent member; otherwise this line
        ' throws, and it runs outside the Try below.
        Dim formP As Object = Me.ParentForm
        MyParent = formP.MyParent

        Try
            ' An empty ImageFile skips both the sizing and the loading, leaving Button1's image
            ' settings as they were.
            If ImageFile <> "" Then
                ' The image size is derived from the button's size. mySizeY starts at Height - 18
                ' and is capped at Width - 2. For a 100 x 60 button, mySizeY = 42, which is not
                ' above 98, giving ImageSize 42 x 42. For a 30 x 60 button, 42 exceeds 28, so
                ' mySizeY = 28, giving ImageSize 42 x 28.
                Dim mySizeY As Integer = Button1.Height - 18
                If mySizeY > Button1.Width - 2 Then
                    mySizeY = Button1.Width - 2
                End If

                ' The first dimension always stays Height - 18. Only the second is limited by the
                ' width.
                Button1.ImageSize = New Size(Button1.Height - 18, mySizeY)
                ' Any failure in sizing or loading the file, such as a missing file or an
                ' unreadable image format, is caught below. In that case a message box shows the
                ' file path and the error text, and the control keeps loading without the picture.
                Button1.Image = Image.FromFile(GetRelativePath(ImageFile))
            End If
        Catch ex As Exception
            MsgBox(ImageFile & vbCrLf & ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Same forwarding pattern, here for changes to the inner button's client area, for example
    ''' after Initialize resizes it.
    ''' </summary>
    Private Sub Button1_ClientSizeChanged(sender As Object, e As EventArgs) Handles Button1.ClientSizeChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_CLIENTSIZECHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_CLIENTSIZECHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_ContextMenuChanged(sender As Object, e As EventArgs) Handles Button1.ContextMenuChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_CONTEXTMENUCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_CONTEXTMENUCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_ContextMenuStripChanged(sender As Object, e As EventArgs) Handles Button1.ContextMenuStripChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_CONTEXTMENUSTRIPCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_CONTEXTMENUSTRIPCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_ControlAdded(sender As Object, e As ControlEventArgs) Handles Button1.ControlAdded
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_CONTROLADDED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_CONTROLADDED", {sender, e})
        End If
    End Sub

    Private Sub Button1_ControlRemoved(sender As Object, e As ControlEventArgs) Handles Button1.ControlRemoved
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_CONTROLREMOVED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_CONTROLREMOVED", {sender, e})
        End If
    End Sub

    Private Sub Button1_CursorChanged(sender As Object, e As EventArgs) Handles Button1.CursorChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_CURSORCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_CURSORCHANGED", {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Forwarded when the inner button is disposed. MyParent is still set at that point, so the
    ''' parent can react while the control is being torn down.
    ''' </summary>
    Private Sub Button1_Disposed(sender As Object, e As EventArgs) Handles Button1.Disposed
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_DISPOSED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_DISPOSED", {sender, e})
        End If
    End Sub

    Private Sub Button1_DockChanged(sender As Object, e As EventArgs) Handles Button1.DockChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_DOCKCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_DOCKCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_DoubleClick(sender As Object, e As EventArgs) Handles Button1.DoubleClick
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_DOUBLECLICK") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_DOUBLECLICK", {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Drag events pass their DragEventArgs instance in the array, the same object the button
    ''' raised, so the parent works on the very args this event carries.
    ''' </summary>
    Private Sub Button1_DragDrop(sender As Object, e As DragEventArgs) Handles Button1.DragDrop
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_DRAGDROP") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_DRAGDROP", {sender, e})
        End If
    End Sub

    Private Sub Button1_DragEnter(sender As Object, e As DragEventArgs) Handles Button1.DragEnter
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_DRAGENTER") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_DRAGENTER", {sender, e})
        End If
    End Sub

    Private Sub Button1_DragLeave(sender As Object, e As EventArgs) Handles Button1.DragLeave
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_DRAGLEAVE") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_DRAGLEAVE", {sender, e})
        End If
    End Sub

    Private Sub Button1_DragOver(sender As Object, e As DragEventArgs) Handles Button1.DragOver
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_DRAGOVER") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_DRAGOVER", {sender, e})
        End If
    End Sub

    Private Sub Button1_EnabledChanged(sender As Object, e As EventArgs) Handles Button1.EnabledChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_ENABLEDCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_ENABLEDCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_Enter(sender As Object, e As EventArgs) Handles Button1.Enter
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_ENTER") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_ENTER", {sender, e})
        End If
    End Sub

    Private Sub Button1_FontChanged(sender As Object, e As EventArgs) Handles Button1.FontChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_FONTCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_FONTCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_ForeColorChanged(sender As Object, e As EventArgs) Handles Button1.ForeColorChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_FORECOLORCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_FORECOLORCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_GiveFeedback(sender As Object, e As GiveFeedbackEventArgs) Handles Button1.GiveFeedback
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_GIVEFEEDBACK") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_GIVEFEEDBACK", {sender, e})
        End If
    End Sub

    Private Sub Button1_GotFocus(sender As Object, e As EventArgs) Handles Button1.GotFocus
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_GOTFOCUS") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_GOTFOCUS", {sender, e})
        End If
    End Sub

    Private Sub Button1_HandleCreated(sender As Object, e As EventArgs) Handles Button1.HandleCreated
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_HANDLECREATED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_HANDLECREATED", {sender, e})
        End If
    End Sub

    Private Sub Button1_HandleDestroyed(sender As Object, e As EventArgs) Handles Button1.HandleDestroyed
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_HANDLEDESTROYED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_HANDLEDESTROYED", {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The args parameter is named differently here, but it is forwarded the same way, as the
    ''' second array element.
    ''' </summary>
    Private Sub Button1_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Button1.HelpRequested
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_HELPREQUESTED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_HELPREQUESTED", {sender, hlpevent})
        End If
    End Sub

    Private Sub Button1_Invalidated(sender As Object, e As InvalidateEventArgs) Handles Button1.Invalidated
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_INVALIDATED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_INVALIDATED", {sender, e})
        End If
    End Sub

    Private Sub Button1_KeyDown(sender As Object, e As KeyEventArgs) Handles Button1.KeyDown
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_KEYDOWN") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_KEYDOWN", {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' KeyPress forwards its KeyPressEventArgs instance unchanged as the second array element.
    ''' </summary>
    Private Sub Button1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Button1.KeyPress
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_KEYPRESS") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_KEYPRESS", {sender, e})
        End If
    End Sub

    Private Sub Button1_KeyUp(sender As Object, e As KeyEventArgs) Handles Button1.KeyUp
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_KEYUP") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_KEYUP", {sender, e})
        End If
    End Sub

    Private Sub Button1_Layout(sender As Object, e As LayoutEventArgs) Handles Button1.Layout
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_LAYOUT") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_LAYOUT", {sender, e})
        End If
    End Sub

    Private Sub Button1_Leave(sender As Object, e As EventArgs) Handles Button1.Leave
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_LEAVE") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_LEAVE", {sender, e})
        End If
    End Sub

    Private Sub Button1_LocationChanged(sender As Object, e As EventArgs) Handles Button1.LocationChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_LOCATIONCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_LOCATIONCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_LostFocus(sender As Object, e As EventArgs) Handles Button1.LostFocus
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_LOSTFOCUS") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_LOSTFOCUS", {sender, e})
        End If
    End Sub

    Private Sub Button1_MarginChanged(sender As Object, e As EventArgs) Handles Button1.MarginChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_MARGINCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_MARGINCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_MouseCaptureChanged(sender As Object, e As EventArgs) Handles Button1.MouseCaptureChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_MOUSECAPTURECHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_MOUSECAPTURECHANGED", {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Mouse handlers forward MouseEventArgs as raised, so the parent receives the button-relative
    ''' position and button state of the event.
    ''' </summary>
    Private Sub Button1_MouseClick(sender As Object, e As MouseEventArgs) Handles Button1.MouseClick
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_MOUSECLICK") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_MOUSECLICK", {sender, e})
        End If
    End Sub

    Private Sub Button1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles Button1.MouseDoubleClick
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_MOUSEDOUBLECLICK") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_MOUSEDOUBLECLICK", {sender, e})
        End If
    End Sub

    Private Sub Button1_MouseDown(sender As Object, e As MouseEventArgs) Handles Button1.MouseDown
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_MOUSEDOWN") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_MOUSEDOWN", {sender, e})
        End If
    End Sub

    Private Sub Button1_MouseEnter(sender As Object, e As EventArgs) Handles Button1.MouseEnter
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_MOUSEENTER") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_MOUSEENTER", {sender, e})
        End If
    End Sub

    Private Sub Button1_MouseHover(sender As Object, e As EventArgs) Handles Button1.MouseHover
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_MOUSEHOVER") Then
            ' Forwarding happens first, then the status bar update.
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_MOUSEHOVER", {sender, e})
        End If
        ' Finds the control named "StatusBar" on the parent form, treats it as a StatusStrip, and
        ' writes Comment into its item at index 1, the second item. This relies on the form having
        ' such a strip with at least two items, the second being a ToolStripStatusLabel; otherwise
        ' the cast, the index or a Nothing result throws here.
        CType(CType(FindControl(Me.ParentForm, "StatusBar"), StatusStrip).Items.Item(1), ToolStripStatusLabel).Text = Comment
    End Sub

    Private Sub Button1_MouseLeave(sender As Object, e As EventArgs) Handles Button1.MouseLeave
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_MOUSELEAVE") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_MOUSELEAVE", {sender, e})
        End If
        ' Clears the same status label that MouseHover filled, so Comment is visible only between
        ' a hover and the following leave. It has the same requirements on the form's "StatusBar"
        ' strip.
        CType(CType(FindControl(Me.ParentForm, "StatusBar"), StatusStrip).Items.Item(1), ToolStripStatusLabel).Text = ""
    End Sub

    Private Sub Button1_MouseMove(sender As Object, e As MouseEventArgs) Handles Button1.MouseMove
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_MOUSEMOVE") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_MOUSEMOVE", {sender, e})
        End If
    End Sub

    Private Sub Button1_MouseUp(sender As Object, e As MouseEventArgs) Handles Button1.MouseUp
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_MOUSEUP") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_MOUSEUP", {sender, e})
        End If
    End Sub

    Private Sub Button1_MouseWheel(sender As Object, e As MouseEventArgs) Handles Button1.MouseWheel
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_MOUSEWHEEL") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_MOUSEWHEEL", {sender, e})
        End If
    End Sub

    Private Sub Button1_Move(sender As Object, e As EventArgs) Handles Button1.Move
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_MOVE") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_MOVE", {sender, e})
        End If
    End Sub

    Private Sub Button1_PaddingChanged(sender As Object, e As EventArgs) Handles Button1.PaddingChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_PADDINGCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_PADDINGCHANGED", {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Paint is forwarded on every repaint of the button, so the parent's matching property runs
    ''' each time the button is drawn.
    ''' </summary>
    Private Sub Button1_Paint(sender As Object, e As PaintEventArgs) Handles Button1.Paint
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_PAINT") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_PAINT", {sender, e})
        End If
    End Sub

    Private Sub Button1_ParentChanged(sender As Object, e As EventArgs) Handles Button1.ParentChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_PARENTCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_PARENTCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles Button1.PreviewKeyDown
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_PREVIEWKEYDOWN") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_PREVIEWKEYDOWN", {sender, e})
        End If
    End Sub

    Private Sub Button1_QueryAccessibilityHelp(sender As Object, e As QueryAccessibilityHelpEventArgs) Handles Button1.QueryAccessibilityHelp
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_QUERYACCESSIBILITYHELP") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_QUERYACCESSIBILITYHELP", {sender, e})
        End If
    End Sub

    Private Sub Button1_QueryContinueDrag(sender As Object, e As QueryContinueDragEventArgs) Handles Button1.QueryContinueDrag
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_QUERYCONTINUEDRAG") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_QUERYCONTINUEDRAG", {sender, e})
        End If
    End Sub

    Private Sub Button1_RegionChanged(sender As Object, e As EventArgs) Handles Button1.RegionChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_REGIONCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_REGIONCHANGED", {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Resize and SizeChanged are forwarded under separate keys, so a parent can subscribe to
    ''' either one or both.
    ''' </summary>
    Private Sub Button1_Resize(sender As Object, e As EventArgs) Handles Button1.Resize
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_RESIZE") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_RESIZE", {sender, e})
        End If
    End Sub

    Private Sub Button1_RightToLeftChanged(sender As Object, e As EventArgs) Handles Button1.RightToLeftChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_RIGHTTOLEFTCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_RIGHTTOLEFTCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_SizeChanged(sender As Object, e As EventArgs) Handles Button1.SizeChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_SIZECHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_SIZECHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_StyleChanged(sender As Object, e As EventArgs) Handles Button1.StyleChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_STYLECHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_STYLECHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_SystemColorsChanged(sender As Object, e As EventArgs) Handles Button1.SystemColorsChanged
        ' The suffix is "_SYSTEMCOLORCHANGED", singular, unlike the event name. A parent must use
        ' this exact spelling for the property to be found.
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_SYSTEMCOLORCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_SYSTEMCOLORCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_TabIndexChanged(sender As Object, e As EventArgs) Handles Button1.TabIndexChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_TABINDEXCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_TABINDEXCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_TabStopChanged(sender As Object, e As EventArgs) Handles Button1.TabStopChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_TABSTOPCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_TABSTOPCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_TextChanged(sender As Object, e As EventArgs) Handles Button1.TextChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_TEXTCHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_TEXTCHANGED", {sender, e})
        End If
    End Sub

    Private Sub Button1_Validated(sender As Object, e As EventArgs) Handles Button1.Validated
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_VALIDATED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_VALIDATED", {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The CancelEventArgs instance itself is placed in the array, the same object the button's
    ''' Validating event carries.
    ''' </summary>
    Private Sub Button1_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Button1.Validating
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_VALIDATING") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_VALIDATING", {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Forwarded whenever Button1's Visible state changes.
    ''' </summary>
    Private Sub Button1_VisibleChanged(sender As Object, e As EventArgs) Handles Button1.VisibleChanged
        If [Property].DynaAccessUtils.HasProperty(MyParent, Button1.Name & "_VISIBLECHANGED") Then
            [Property].DynaAccessUtils.SetProperty(MyParent, Button1.Name & "_VISIBLECHANGED", {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Each argument sets one corner of the button's Corners settings. Any value of -1 or below
    ''' leaves that corner as it was. For example, SetCorners(10, -1, -1, 10) sets the upper-left
    ''' and lower-right corners to 10 and keeps the other two.
    ''' </summary>
    Public Sub SetCorners(UL As Integer, UR As Integer, LL As Integer, LR As Integer)
        If UL > -1 Then
            Button1.Corners.UpperLeft = UL
        End If
        If UR > -1 Then
            Button1.Corners.UpperRight = UR
        End If
        If LL > -1 Then
            Button1.Corners.LowerLeft = LL
        End If
        If LR > -1 Then
            Button1.Corners.LowerRight = LR
        End If
    End Sub

    ''' <summary>
    ''' Writes straight to the inner button. A changed value raises TextChanged, which is then
    ''' forwarded as the _TEXTCHANGED key.
    ''' </summary>
    Public Sub SetText(testo As String)
        Button1.Text = testo
    End Sub

    ''' <summary>
    ''' Reads the inner button's current text, including any change the parent made through
    ''' forwarded events.
    ''' </summary>
    Public Function GetText() As String
        Return Button1.Text
    End Function

    ''' <summary>
    ''' Maps a colour name to a dark, medium and light shade for the button fill. Matching ignores
    ''' case through UCase and accepts a bare name or a "Color." prefix. For example, "color.blue"
    ''' becomes "COLOR.BLUE" and selects DarkBlue, Blue and LightBlue.
    ''' </summary>
    Public Sub SetColors(colore As String)
        ' 3 point colors for a color blend:
        Dim cs(2) As Color
        Select Case UCase(colore)
            Case "RED", "COLOR.RED"
                cs(0) = Color.DarkRed
                cs(1) = Color.Red
                cs(2) = Color.OrangeRed
            Case "BLUE", "COLOR.BLUE"
                cs(0) = Color.DarkBlue
                cs(1) = Color.Blue
                cs(2) = Color.LightBlue
            Case "YELLOW", "COLOR.YELLOW"
                cs(0) = Color.YellowGreen
                cs(1) = Color.Yellow
                cs(2) = Color.LightYellow
            Case "WHITE", "COLOR.WHITE"
                cs(0) = Color.WhiteSmoke
                cs(1) = Color.White
                cs(2) = Color.Wheat
            Case "GREEN", "COLOR.GREEN"
                cs(0) = Color.DarkGreen
                cs(1) = Color.Green
                cs(2) = Color.LightGreen
            Case "BLACK", "COLOR.BLACK"
                cs(0) = Color.Black
                cs(1) = Color.LightGray
                cs(2) = Color.White
            ' Any other name, including an empty string, falls back to a gray blend.
            Case Else
                cs(0) = Color.DarkSlateGray
                cs(1) = Color.Gray
                cs(2) = Color.LightGray
        End Select

        ' Corresponding positions for colors:
        Dim ps() As Single = {0.0, 0.5, 1.0}

        ' These three settings are fixed whatever colour was chosen, so they overwrite earlier
        ' ForeColor, TextShadow and BorderColor values. A changed ForeColor is also forwarded
        ' through the _FORECOLORCHANGED key. The blend pairs cs and ps by index, so both arrays
        ' must keep three entries: dark at position 0, medium at 0.5 and light at 1.
        Button1.ForeColor = Color.Black
        Button1.TextShadow = Color.WhiteSmoke
        Button1.BorderColor = Color.DimGray
        ' Set color blend:
        Button1.ColorFillBlend = New cBlendItems(cs, ps)

    End Sub
End Class
