' Wraps one label, Label1, which supports glow and pulse settings, in a control that sizes it,
' copies the container's colours into it and turns its glow and pulse on or off. On Load the
' control reads MyParent, late-bound, from its hosting form. From then on every Label1 event
' handler relays its event the same way: it checks MyParent for a property named after the label
' and the event, and when one exists it passes SetProperty a two-element array of sender and event
' args. Initialize sizes the label and the control together, while SetText and SetBlink change
' what Label1 shows. The two Force flags decide whether the control's own colour changes reach the
' label.
Imports First.Commons.Property.DynaAccessUtils

''' <summary>
''' HasProperty and SetProperty are used unqualified in every handler and come from the
''' DynaAccessUtils import. MyParent is typed Object, so every member access on it is resolved at
''' run time, not checked when compiled.
''' </summary>
Public Class RTMLabel

    Public IdObject As Integer = 0
    ''' <summary>
    ''' Declared without a type, so it is Object. It stays Nothing until RTMLabel_Load copies the
    ''' hosting form's MyParent into it, and every Label1 event handler below looks up and sets its
    ''' forwarding properties on whatever it holds.
    ''' </summary>
    Public MyParent
    Public Comment As String = ""
    Public ImageFile As String = ""
    ''' <summary>
    ''' When True, RTMLabel_ForeColorChanged stops copying this control's ForeColor into Label1, so
    ''' Label1 keeps a foreground colour set on it directly. Setting the flag does not itself change
    ''' any colour.
    ''' </summary>
    Public ForceForeColor As Boolean = False
    ''' <summary>
    ''' When True, RTMLabel_BackColorChanged stops copying this control's BackColor into Label1.
    ''' Label1 then keeps its own background even when the container's background changes.
    ''' </summary>
    Public ForceBackColor As Boolean = False

    ''' <summary>
    ''' Pins Label1 to the top-left corner and gives it the requested size, then gives the control
    ''' the same size so the label fills it exactly. For example, Initialize(120, 24) leaves Label1
    ''' at (0,0) sized 120x24 inside a 120x24 control. Changing Label1's position and size raises
    ''' its LocationChanged, Move, Resize and SizeChanged events, which the handlers below forward
    ''' to MyParent if it holds the matching properties.
    ''' </summary>
    Public Sub Initialize(ByVal myWidth As Integer, ByVal myHeight As Integer)

        With Me.Label1

            .Top = 0
            .Left = 0
            .Width = myWidth
            .Height = myHeight
            ' Text is drawn vertically centred and flush to the left edge, whatever size was
            ' passed in.
            .TextAlign = ContentAlignment.MiddleLeft

        End With

        ' The control is resized after the label. Both use the same numbers, so neither one clips
        ' the other.
        Me.Width = myWidth
        Me.Height = myHeight

    End Sub

    ''' <summary>
    ''' Keeps Label1's background in step with the control's whenever the control's BackColor
    ''' changes, for example when it inherits a new colour from its container.
    ''' </summary>
    Private Sub RTMLabel_BackColorChanged(sender As Object, e As System.EventArgs) Handles Me.BackColorChanged
        If Not ForceBackColor Then
            ' Assigning Label1.BackColor raises Label1.BackColorChanged, so this copy also reaches
            ' Label1_BackColorChanged and may be forwarded to MyParent.
            Me.Label1.BackColor = Me.BackColor
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the control's ForeColor onto Label1 unless ForceForeColor is set. The assignment in
    ''' turn raises Label1.ForeColorChanged, which Label1_ForeColorChanged forwards.
    ''' </summary>
    Private Sub RTMLabel_ForeColorChanged(sender As Object, e As System.EventArgs) Handles Me.ForeColorChanged
        If Not ForceForeColor Then
            Me.Label1.ForeColor = Me.ForeColor
        End If
    End Sub

    ''' <summary>
    ''' Requires a hosting form that exposes a member named MyParent, because the lookup is
    ''' late-bound through an Object variable. It also requires ParentForm to be non-Nothing when
    ''' Load fires, otherwise the member access has no object to act on.
    ''' </summary>
    Private Sub RTMLabel_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim o As Object = Me.ParentForm
        ' Events Label1 raises before this line runs, such as those caused by an Initialize call
        ' made earlier, reach HasProperty while MyParent is still Nothing.
        MyParent = o.MyParent
    End Sub

    ''' <summary>
    ''' Replaces the label's text outright. Label1.TextChanged then fires and is forwarded by
    ''' Label1_TextChanged when MyParent has the matching property.
    ''' </summary>
    Public Sub SetText(ByVal testo As String)
        Me.Label1.Text = testo
    End Sub

    ''' <summary>
    ''' The same flag drives GlowState and Pulse, so the glow and the pulse always start and stop
    ''' together.
    ''' </summary>
    Public Sub SetBlink(ByVal IsActive As Boolean)
        If IsActive Then
            ' When blinking starts, the glow takes the label's current foreground colour, so it
            ' matches the text. Colours are read only at call time, so a later ForeColor change
            ' does not reach the glow until SetBlink is called again.
            Me.Label1.GlowColor = Me.Label1.ForeColor
        Else
            ' When blinking stops, the glow colour is set to the label's background, so any
            ' leftover glow matches the background behind it.
            Me.Label1.GlowColor = Me.Label1.BackColor
        End If

        Me.Label1.GlowState = IsActive
        Me.Label1.Pulse = IsActive
        ' PulseSpeed is set to 10 on every call, including when blinking is turned off, so there
        ' is no way to pick a different speed through this method.
        Me.Label1.PulseSpeed = 10
    End Sub

    ''' <summary>
    ''' Each Label1 event from here to the end of the class is relayed with the same pattern. The
    ''' property name is Label1.Name, an underscore and the event name in capitals, so with a Name
    ''' of "Label1" a click looks for "Label1_CLICK". Renaming Label1 changes every key MyParent
    ''' must expose. When the property is absent, the event is silently ignored.
    ''' </summary>
    Private Sub Label1_AutoSizeChanged(sender As Object, e As System.EventArgs) Handles Label1.AutoSizeChanged
        If HasProperty(MyParent, Me.Label1.Name & "_AUTOSIZECHANGED") Then
            ' The value passed is a new two-element Object array: index 0 is the sender (Label1)
            ' and index 1 is the event args. Any receiver must unpack it in that order.
            SetProperty(MyParent, Me.Label1.Name & "_AUTOSIZECHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' This handler also runs when RTMLabel_BackColorChanged copies the control's colour into
    ''' Label1, not only when Label1's colour is set directly.
    ''' </summary>
    Private Sub Label1_BackColorChanged(sender As Object, e As System.EventArgs) Handles Label1.BackColorChanged
        If HasProperty(MyParent, Me.Label1.Name & "_BACKCOLORCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_BACKCOLORCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_BindingContextChanged(sender As Object, e As System.EventArgs) Handles Label1.BindingContextChanged
        If HasProperty(MyParent, Me.Label1.Name & "_BINDINGCONTEXTCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_BINDINGCONTEXTCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_CausesValidationChanged(sender As Object, e As System.EventArgs) Handles Label1.CausesValidationChanged
        If HasProperty(MyParent, Me.Label1.Name & "_CAUSESVALIDATIONCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_CAUSESVALIDATIONCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_ChangeUICues(sender As Object, e As System.Windows.Forms.UICuesEventArgs) Handles Label1.ChangeUICues
        If HasProperty(MyParent, Me.Label1.Name & "_CHANGEUICUES") Then
            SetProperty(MyParent, Me.Label1.Name & "_CHANGEUICUES", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Click and MouseClick are separate events, so a single click can be forwarded twice, under
    ''' "_CLICK" and "_MOUSECLICK", if MyParent exposes both.
    ''' </summary>
    Private Sub Label1_Click(sender As Object, e As System.EventArgs) Handles Label1.Click
        If HasProperty(MyParent, Me.Label1.Name & "_CLICK") Then
            SetProperty(MyParent, Me.Label1.Name & "_CLICK", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_ClientSizeChanged(sender As Object, e As System.EventArgs) Handles Label1.ClientSizeChanged
        If HasProperty(MyParent, Me.Label1.Name & "_CLIENTSIZECHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_CLIENTSIZECHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_ContextMenuChanged(sender As Object, e As System.EventArgs) Handles Label1.ContextMenuChanged
        If HasProperty(MyParent, Me.Label1.Name & "_CONTEXTMENUCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_CONTEXTMENUCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_ContextMenuStripChanged(sender As Object, e As System.EventArgs) Handles Label1.ContextMenuStripChanged
        If HasProperty(MyParent, Me.Label1.Name & "_CONTEXTMENUSTRIPCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_CONTEXTMENUSTRIPCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_ControlAdded(sender As Object, e As System.Windows.Forms.ControlEventArgs) Handles Label1.ControlAdded
        If HasProperty(MyParent, Me.Label1.Name & "_CONTROLADDED") Then
            SetProperty(MyParent, Me.Label1.Name & "_CONTROLADDED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_ControlRemoved(sender As Object, e As System.Windows.Forms.ControlEventArgs) Handles Label1.ControlRemoved
        If HasProperty(MyParent, Me.Label1.Name & "_CONTROLREMOVED") Then
            SetProperty(MyParent, Me.Label1.Name & "_CONTROLREMOVED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_CursorChanged(sender As Object, e As System.EventArgs) Handles Label1.CursorChanged
        If HasProperty(MyParent, Me.Label1.Name & "_CURSORCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_CURSORCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_Disposed(sender As Object, e As System.EventArgs) Handles Label1.Disposed
        If HasProperty(MyParent, Me.Label1.Name & "_DISPOSED") Then
            SetProperty(MyParent, Me.Label1.Name & "_DISPOSED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_DockChanged(sender As Object, e As System.EventArgs) Handles Label1.DockChanged
        If HasProperty(MyParent, Me.Label1.Name & "_DOCKCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_DOCKCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_DoubleClick(sender As Object, e As System.EventArgs) Handles Label1.DoubleClick
        If HasProperty(MyParent, Me.Label1.Name & "_DOUBLECLICK") Then
            SetProperty(MyParent, Me.Label1.Name & "_DOUBLECLICK", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The array holds the framework's own DragEventArgs object, so an Effect set on that object is
    ''' the one the drop operation reads.
    ''' </summary>
    Private Sub Label1_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Label1.DragDrop
        If HasProperty(MyParent, Me.Label1.Name & "_DRAGDROP") Then
            SetProperty(MyParent, Me.Label1.Name & "_DRAGDROP", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Label1.DragEnter
        If HasProperty(MyParent, Me.Label1.Name & "_DRAGENTER") Then
            SetProperty(MyParent, Me.Label1.Name & "_DRAGENTER", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_DragLeave(sender As Object, e As System.EventArgs) Handles Label1.DragLeave
        If HasProperty(MyParent, Me.Label1.Name & "_DRAGLEAVE") Then
            SetProperty(MyParent, Me.Label1.Name & "_DRAGLEAVE", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' DragOver fires repeatedly while a drag moves across the label. The property lookup on
    ''' MyParent is repeated for every one of those events.
    ''' </summary>
    Private Sub Label1_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Label1.DragOver
        If HasProperty(MyParent, Me.Label1.Name & "_DRAGOVER") Then
            SetProperty(MyParent, Me.Label1.Name & "_DRAGOVER", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_EnabledChanged(sender As Object, e As System.EventArgs) Handles Label1.EnabledChanged
        If HasProperty(MyParent, Me.Label1.Name & "_ENABLEDCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_ENABLEDCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_Enter(sender As Object, e As System.EventArgs) Handles Label1.Enter
        If HasProperty(MyParent, Me.Label1.Name & "_ENTER") Then
            SetProperty(MyParent, Me.Label1.Name & "_ENTER", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_FontChanged(sender As Object, e As System.EventArgs) Handles Label1.FontChanged
        If HasProperty(MyParent, Me.Label1.Name & "_FONTCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_FONTCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Also reached when RTMLabel_ForeColorChanged copies the control's ForeColor into Label1.
    ''' </summary>
    Private Sub Label1_ForeColorChanged(sender As Object, e As System.EventArgs) Handles Label1.ForeColorChanged
        If HasProperty(MyParent, Me.Label1.Name & "_FORECOLORCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_FORECOLORCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' GiveFeedbackEventArgs is passed as the framework's own object, so UseDefaultCursors set on
    ''' it affects the cursor shown during the drag.
    ''' </summary>
    Private Sub Label1_GiveFeedback(sender As Object, e As System.Windows.Forms.GiveFeedbackEventArgs) Handles Label1.GiveFeedback
        If HasProperty(MyParent, Me.Label1.Name & "_GIVEFEEDBACK") Then
            SetProperty(MyParent, Me.Label1.Name & "_GIVEFEEDBACK", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_GotFocus(sender As Object, e As System.EventArgs) Handles Label1.GotFocus
        If HasProperty(MyParent, Me.Label1.Name & "_GOTFOCUS") Then
            SetProperty(MyParent, Me.Label1.Name & "_GOTFOCUS", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_HandleCreated(sender As Object, e As System.EventArgs) Handles Label1.HandleCreated
        If HasProperty(MyParent, Me.Label1.Name & "_HANDLECREATED") Then
            SetProperty(MyParent, Me.Label1.Name & "_HANDLECREATED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_HandleDestroyed(sender As Object, e As System.EventArgs) Handles Label1.HandleDestroyed
        If HasProperty(MyParent, Me.Label1.Name & "_HANDLEDESTROYED") Then
            SetProperty(MyParent, Me.Label1.Name & "_HANDLEDESTROYED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The args parameter is named hlpevent here, but it goes into the same second slot of the
    ''' array. Handled set on that HelpEventArgs object is visible to the framework's help
    ''' processing.
    ''' </summary>
    Private Sub Label1_HelpRequested(sender As Object, hlpevent As System.Windows.Forms.HelpEventArgs) Handles Label1.HelpRequested
        If HasProperty(MyParent, Me.Label1.Name & "_HELPREQUESTED") Then
            SetProperty(MyParent, Me.Label1.Name & "_HELPREQUESTED", New Object() {sender, hlpevent})
        End If
    End Sub

    ''' <summary>
    ''' Invalidated fires on every redraw request, including ones caused by text or colour changes
    ''' made through SetText, SetBlink or colour mirroring.
    ''' </summary>
    Private Sub Label1_Invalidated(sender As Object, e As System.Windows.Forms.InvalidateEventArgs) Handles Label1.Invalidated
        If HasProperty(MyParent, Me.Label1.Name & "_INVALIDATED") Then
            SetProperty(MyParent, Me.Label1.Name & "_INVALIDATED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_Layout(sender As Object, e As System.Windows.Forms.LayoutEventArgs) Handles Label1.Layout
        If HasProperty(MyParent, Me.Label1.Name & "_LAYOUT") Then
            SetProperty(MyParent, Me.Label1.Name & "_LAYOUT", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_Leave(sender As Object, e As System.EventArgs) Handles Label1.Leave
        If HasProperty(MyParent, Me.Label1.Name & "_LEAVE") Then
            SetProperty(MyParent, Me.Label1.Name & "_LEAVE", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_LocationChanged(sender As Object, e As System.EventArgs) Handles Label1.LocationChanged
        If HasProperty(MyParent, Me.Label1.Name & "_LOCATIONCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_LOCATIONCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_LostFocus(sender As Object, e As System.EventArgs) Handles Label1.LostFocus
        If HasProperty(MyParent, Me.Label1.Name & "_LOSTFOCUS") Then
            SetProperty(MyParent, Me.Label1.Name & "_LOSTFOCUS", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_MarginChanged(sender As Object, e As System.EventArgs) Handles Label1.MarginChanged
        If HasProperty(MyParent, Me.Label1.Name & "_MARGINCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_MARGINCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_MouseCaptureChanged(sender As Object, e As System.EventArgs) Handles Label1.MouseCaptureChanged
        If HasProperty(MyParent, Me.Label1.Name & "_MOUSECAPTURECHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_MOUSECAPTURECHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' MouseEventArgs carries the button and the click position in Label1's own coordinates, not
    ''' the hosting form's coordinates.
    ''' </summary>
    Private Sub Label1_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Label1.MouseClick
        If HasProperty(MyParent, Me.Label1.Name & "_MOUSECLICK") Then
            SetProperty(MyParent, Me.Label1.Name & "_MOUSECLICK", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Label1.MouseDoubleClick
        If HasProperty(MyParent, Me.Label1.Name & "_MOUSEDOUBLECLICK") Then
            SetProperty(MyParent, Me.Label1.Name & "_MOUSEDOUBLECLICK", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Label1.MouseDown
        If HasProperty(MyParent, Me.Label1.Name & "_MOUSEDOWN") Then
            SetProperty(MyParent, Me.Label1.Name & "_MOUSEDOWN", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_MouseEnter(sender As Object, e As System.EventArgs) Handles Label1.MouseEnter
        If HasProperty(MyParent, Me.Label1.Name & "_MOUSEENTER") Then
            SetProperty(MyParent, Me.Label1.Name & "_MOUSEENTER", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_MouseHover(sender As Object, e As System.EventArgs) Handles Label1.MouseHover
        If HasProperty(MyParent, Me.Label1.Name & "_MOUSEHOVER") Then
            SetProperty(MyParent, Me.Label1.Name & "_MOUSEHOVER", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_MouseLeave(sender As Object, e As System.EventArgs) Handles Label1.MouseLeave
        If HasProperty(MyParent, Me.Label1.Name & "_MOUSELEAVE") Then
            SetProperty(MyParent, Me.Label1.Name & "_MOUSELEAVE", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Fires for each mouse movement over the label, so this lookup and forwarding run very often
    ''' while the pointer is moving.
    ''' </summary>
    Private Sub Label1_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Label1.MouseMove
        If HasProperty(MyParent, Me.Label1.Name & "_MOUSEMOVE") Then
            SetProperty(MyParent, Me.Label1.Name & "_MOUSEMOVE", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Label1.MouseUp
        If HasProperty(MyParent, Me.Label1.Name & "_MOUSEUP") Then
            SetProperty(MyParent, Me.Label1.Name & "_MOUSEUP", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Label1.MouseWheel
        If HasProperty(MyParent, Me.Label1.Name & "_MOUSEWHEEL") Then
            SetProperty(MyParent, Me.Label1.Name & "_MOUSEWHEEL", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_Move(sender As Object, e As System.EventArgs) Handles Label1.Move
        If HasProperty(MyParent, Me.Label1.Name & "_MOVE") Then
            SetProperty(MyParent, Me.Label1.Name & "_MOVE", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_PaddingChanged(sender As Object, e As System.EventArgs) Handles Label1.PaddingChanged
        If HasProperty(MyParent, Me.Label1.Name & "_PADDINGCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_PADDINGCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The Graphics object in PaintEventArgs is valid only while the paint event is being raised.
    ''' Anything the receiver draws with it must happen inside the SetProperty call.
    ''' </summary>
    Private Sub Label1_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Label1.Paint
        If HasProperty(MyParent, Me.Label1.Name & "_PAINT") Then
            SetProperty(MyParent, Me.Label1.Name & "_PAINT", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_ParentChanged(sender As Object, e As System.EventArgs) Handles Label1.ParentChanged
        If HasProperty(MyParent, Me.Label1.Name & "_PARENTCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_PARENTCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' PreviewKeyDownEventArgs is forwarded as the framework's own object, so IsInputKey set on it
    ''' during the call still affects how that key is processed.
    ''' </summary>
    Private Sub Label1_PreviewKeyDown(sender As Object, e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Label1.PreviewKeyDown
        If HasProperty(MyParent, Me.Label1.Name & "_PREVIEWKEYDOWN") Then
            SetProperty(MyParent, Me.Label1.Name & "_PREVIEWKEYDOWN", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' QueryAccessibilityHelpEventArgs is passed as the framework's own object, so help values
    ''' written onto it reach the accessibility request.
    ''' </summary>
    Private Sub Label1_QueryAccessibilityHelp(sender As Object, e As System.Windows.Forms.QueryAccessibilityHelpEventArgs) Handles Label1.QueryAccessibilityHelp
        If HasProperty(MyParent, Me.Label1.Name & "_QUERYACCESSIBILITYHELP") Then
            SetProperty(MyParent, Me.Label1.Name & "_QUERYACCESSIBILITYHELP", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Action set on the framework's QueryContinueDragEventArgs object decides whether the drag
    ''' continues, drops or is cancelled.
    ''' </summary>
    Private Sub Label1_QueryContinueDrag(sender As Object, e As System.Windows.Forms.QueryContinueDragEventArgs) Handles Label1.QueryContinueDrag
        If HasProperty(MyParent, Me.Label1.Name & "_QUERYCONTINUEDRAG") Then
            SetProperty(MyParent, Me.Label1.Name & "_QUERYCONTINUEDRAG", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_RegionChanged(sender As Object, e As System.EventArgs) Handles Label1.RegionChanged
        If HasProperty(MyParent, Me.Label1.Name & "_REGIONCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_REGIONCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Resize, SizeChanged and ClientSizeChanged are forwarded separately, so one Initialize call
    ''' can produce several forwarded notifications under different keys.
    ''' </summary>
    Private Sub Label1_Resize(sender As Object, e As System.EventArgs) Handles Label1.Resize
        If HasProperty(MyParent, Me.Label1.Name & "_RESIZE") Then
            SetProperty(MyParent, Me.Label1.Name & "_RESIZE", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_RightToLeftChanged(sender As Object, e As System.EventArgs) Handles Label1.RightToLeftChanged
        If HasProperty(MyParent, Me.Label1.Name & "_RIGHTTOLEFTCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_RIGHTTOLEFTCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_SizeChanged(sender As Object, e As System.EventArgs) Handles Label1.SizeChanged
        If HasProperty(MyParent, Me.Label1.Name & "_SIZECHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_SIZECHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_StyleChanged(sender As Object, e As System.EventArgs) Handles Label1.StyleChanged
        If HasProperty(MyParent, Me.Label1.Name & "_STYLECHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_STYLECHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_SystemColorsChanged(sender As Object, e As System.EventArgs) Handles Label1.SystemColorsChanged
        If HasProperty(MyParent, Me.Label1.Name & "_SYSTEMCOLORSCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_SYSTEMCOLORSCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_TabIndexChanged(sender As Object, e As System.EventArgs) Handles Label1.TabIndexChanged
        If HasProperty(MyParent, Me.Label1.Name & "_TABINDEXCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_TABINDEXCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_TextAlignChanged(sender As Object, e As System.EventArgs) Handles Label1.TextAlignChanged
        If HasProperty(MyParent, Me.Label1.Name & "_TEXTALIGNCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_TEXTALIGNCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Raised by SetText as well as by any other change to Label1.Text.
    ''' </summary>
    Private Sub Label1_TextChanged(sender As Object, e As System.EventArgs) Handles Label1.TextChanged
        If HasProperty(MyParent, Me.Label1.Name & "_TEXTCHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_TEXTCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub Label1_Validated(sender As Object, e As System.EventArgs) Handles Label1.Validated
        If HasProperty(MyParent, Me.Label1.Name & "_VALIDATED") Then
            SetProperty(MyParent, Me.Label1.Name & "_VALIDATED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The array carries the framework's own CancelEventArgs object, so setting Cancel on that
    ''' object blocks the validation that is in progress.
    ''' </summary>
    Private Sub Label1_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Label1.Validating
        If HasProperty(MyParent, Me.Label1.Name & "_VALIDATING") Then
            SetProperty(MyParent, Me.Label1.Name & "_VALIDATING", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' VisibleChanged on Label1 also fires when the label's visibility changes because this control
    ''' or its form is shown or hidden.
    ''' </summary>
    Private Sub Label1_VisibleChanged(sender As Object, e As System.EventArgs) Handles Label1.VisibleChanged
        If HasProperty(MyParent, Me.Label1.Name & "_VISIBLECHANGED") Then
            SetProperty(MyParent, Me.Label1.Name & "_VISIBLECHANGED", New Object() {sender, e})
        End If
    End Sub

End Class
