Imports System.windows.Forms
Imports CLOCI_STD2012

Imports First.Commons.Property
Imports First.Commons.Property.DynaAccessUtils
Imports SharedInterface
Partial Public Class RTMDatagrid
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Relays events raised by the hosted DataGridView1 to the object held in MyParent. Each
    ''' handler builds a name from the grid's runtime Name plus an upper-case event suffix and asks
    ''' HasProperty whether MyParent exposes that name. Only then does it pack {sender, e} into an
    ''' array and hand it to SetProperty, so a parent opts in to an event just by exposing the
    ''' matching name. The cell-editor path is the one with its own logic: EditingControlShowing
    ''' stores the editor in TextGridEditController, whose KeyDown runs Cell_KeyDown. Cell_KeyDown
    ''' fetches the column's attributes through GetCellAttributes, suppresses keys that are not in
    ''' Allowed, and forwards the rest under a per-column name. Because every name is derived from
    ''' DataGridView1.Name, changing that Name changes every name the parent must provide.
    ''' </summary>
    Private Sub DataGridView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.DoubleClick
        ' With the grid named "DataGridView1" the lookup is "DataGridView1_DOUBLECLICK". The
        ' argument array is built only after the name is found, so a parent without the name costs
        ' one lookup per event.
        If HasProperty(MyParent, Me.DataGridView1.Name & "_DOUBLECLICK") Then
            SetProperty(MyParent, DataGridView1.Name & "_DOUBLECLICK", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' This control never sets e.Effect itself, so whether a drop is allowed and what happens on it
    ''' rest entirely with the parent's _DRAGENTER, _DRAGOVER and _DRAGDROP handlers.
    ''' </summary>
    Private Sub DataGridView1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DataGridView1.DragDrop
        If HasProperty(MyParent, Me.DataGridView1.Name & "_DRAGDROP") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_DRAGDROP", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Fires once when a drag first enters the grid. It is the first point where the parent can
    ''' choose an effect for the drag.
    ''' </summary>
    Private Sub DataGridView1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DataGridView1.DragEnter
        If HasProperty(MyParent, Me.DataGridView1.Name & "_DRAGENTER") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_DRAGENTER", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' DragLeave carries plain EventArgs, so the parent gets no position or data here, only notice
    ''' that the drag left the grid.
    ''' </summary>
    Private Sub DataGridView1_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.DragLeave
        If HasProperty(MyParent, Me.DataGridView1.Name & "_DRAGLEAVE") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_DRAGLEAVE", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Raised repeatedly while the pointer moves over the grid during a drag, so the parent's
    ''' handler runs on each of those events.
    ''' </summary>
    Private Sub DataGridView1_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DataGridView1.DragOver
        If HasProperty(MyParent, Me.DataGridView1.Name & "_DRAGOVER") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_DRAGOVER", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Runs each time a cell editor is shown. Assigning the WithEvents field TextGridEditController
    ''' detaches Cell_KeyDown from the previous editor and attaches it to this one, which is how
    ''' Allowed filtering reaches the typed keys.
    ''' </summary>
    Private Sub DataGridView1_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridView1.EditingControlShowing
        ' The editor is converted to a text box editing control here. Every editable column is
        ' expected to use a text box editor.
        TextGridEditController = e.Control
        ' The editor is stored before this forward, so the key filter is wired up whether or not
        ' the parent exposes the _EDITINGCONTROLSHOWING name.
        If HasProperty(MyParent, Me.DataGridView1.Name & "_EDITINGCONTROLSHOWING") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_EDITINGCONTROLSHOWING", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Finds the attributes for a column of this grid by a case-insensitive match on "&lt;grid
    ''' name&gt;§&lt;column&gt;". It returns Nothing when collCells is empty or nothing matches, and
    ''' the caller then neither filters nor forwards the keystroke.
    ''' </summary>
    Public Function GetCellAttributes(colonna As String) As ClsFormProcessor.FieldAttributes
        ' For Each reuses this variable, so after a loop without a match it holds the last item.
        ' The explicit Return Nothing below keeps that stale value from being returned.
        Dim icell As ClsFormProcessor.FieldAttributes = Nothing
        ' With an empty collCells the loop is skipped and the function falls through to Return
        ' Nothing.
        If collCells.Count > 0 Then
            ' Items are checked in collection order and the first match returns, so if two
            ' attribute entries share a name, only the earlier one is ever used.
            For Each icell In collCells
                For i = 0 To Me.DataGridView1.Columns.Count - 1
                    ' For example, grid "DataGridView1" and column "qta" give "DATAGRIDVIEW1§QTA",
                    ' which matches an entry named "DataGridView1§Qta".
                    If UCase(Me.DataGridView1.Name & "§" & colonna) = UCase(icell.Name) Then
                        Return icell
                    End If

                Next
            Next
        End If
        ' Reached when no entry name equals the built grid-and-column name.
        Return Nothing
    End Function
    ''' <summary>
    ''' Runs for every key pressed inside the current cell editor. It works in a fixed order: look
    ''' up the column's attributes, map the key to a character and test it against Allowed, let F1
    ''' to F12 override a rejection, then either suppress the key or forward it to the parent under
    ''' the column-level name.
    ''' </summary>
    Private Sub Cell_KeyDown(sender As Object, e As KeyEventArgs) Handles TextGridEditController.KeyDown
        ' During an edit the current cell is the one being edited, so CurrentCell is set here.
        Dim icell As ClsFormProcessor.FieldAttributes = GetCellAttributes(Me.DataGridView1.Columns(Me.DataGridView1.CurrentCell.ColumnIndex).Name)
        ' Everything below, filtering and the column-level forward alike, is driven by this one
        ' column's attributes.
        If Not IsNothing(icell) Then


            ' An empty Allowed leaves every key accepted. Otherwise a key stays rejected until it
            ' is found in Allowed.
            Dim bErr As Boolean = False
            ' Codes 31 and below, such as Backspace (8) and Escape (27), always pass. So do Tab,
            ' the arrows, Delete, Insert, and a key held with exactly Alt or exactly Control.
            ' Space is code 32, so it has to appear in Allowed to be typed.
            If icell.Allowed <> "" And e.KeyCode > 31 And e.Modifiers <> Keys.Alt And e.Modifiers <> Keys.Control And
                e.KeyCode <> Keys.Tab And e.KeyCode <> Keys.Left And e.KeyCode <> Keys.Right And
                e.KeyCode <> Keys.Up And e.KeyCode <> Keys.Down And e.KeyCode <> Keys.Delete And
                e.KeyCode <> Keys.Insert Then

                bErr = True
                ' For letter and top-row digit keys the key code is the character code, e.g.
                ' Keys.A = 65 gives "A". The cases below cover keys whose code is not their
                ' printed character.
                Dim kReal As String = UCase(Chr(e.KeyCode))
                ' Exactly one case applies per key, and keys that match no case keep the Chr
                ' result. The Shift block that follows can still overwrite kReal.
                Select Case e.KeyCode
                    ' OEM keys have codes above 127 (OemMinus 189, OemPeriod 190, Oemcomma 188),
                    ' so Chr would not give their printed character.
                    Case Keys.OemMinus : kReal = "-"
                    Case Keys.OemPeriod : kReal = "."
                    Case Keys.Oemcomma : kReal = ","
                    ' Numpad key codes start at 96, e.g. NumPad5 = 101, so Chr would give a letter
                    ' instead of "5".
                    Case Keys.NumPad0 : kReal = "0"
                    Case Keys.NumPad1 : kReal = "1"
                    Case Keys.NumPad2 : kReal = "2"
                    Case Keys.NumPad3 : kReal = "3"
                    Case Keys.NumPad4 : kReal = "4"
                    Case Keys.NumPad5 : kReal = "5"
                    Case Keys.NumPad6 : kReal = "6"
                    Case Keys.NumPad7 : kReal = "7"
                    Case Keys.NumPad8 : kReal = "8"
                    Case Keys.NumPad9 : kReal = "9"
                    Case Keys.Return : kReal = CStr(13)
                    ' Divide is key code 111, which Chr and UCase would turn into "O". The same
                    ' kind of clash applies to the other numpad operators below.
                    Case Keys.Divide : kReal = "/"
                    ' Multiply is 106, which would otherwise become "J".
                    Case Keys.Multiply : kReal = "*"
                    ' Subtract and OemMinus both map to "-", so a single "-" in Allowed admits
                    ' both keys.
                    Case Keys.Subtract : kReal = "-"
                    ' Add is 107, which would otherwise become "K".
                    Case Keys.Add : kReal = "+"
                    Case Keys.Separator
                    ' Follows the current culture, so the same key gives "," under it-IT and "."
                    ' under en-US. Allowed must contain the matching separator.
                    Case Keys.Decimal : kReal = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
                End Select
                ' Only Shift alone triggers this remapping. It tests the raw key code, so only the
                ' top-row digits (codes 48 to 57) are remapped, and numpad digits are left as they
                ' are.
                If e.Modifiers = Keys.Shift Then
                    ' Chr of the raw code gives the top-row digit, for example D1 = 49 gives "1".
                    ' The pairs are fixed in code and do not read the active keyboard layout.
                    ' Shift with a letter matches no case and keeps its upper-case letter.
                    Select Case Chr(e.KeyCode)
                        Case "1" : kReal = "!"
                        ' Chr(34) is the double-quote character.
                        Case "2" : kReal = Chr(34)
                        Case "3" : kReal = "£"
                        Case "4" : kReal = "$"
                        Case "5" : kReal = "%"
                        Case "6" : kReal = "&"
                        ' Shift+7 maps to "/", the same as numpad Divide, so a "/" in Allowed
                        ' admits both.
                        Case "7" : kReal = "/"
                        Case "8" : kReal = "("
                        Case "9" : kReal = ")"
                        ' A shifted digit is tested only as its symbol, so Shift+0 needs "=" in
                        ' Allowed, not "0".
                        Case "0" : kReal = "="
                    End Select
                End If


                ' The match ignores case. For example, with Allowed "0123456789," the key NumPad7
                ' becomes "7" and is accepted, while "A" is rejected.
                For i = 1 To Len(icell.Allowed)
                    ' Mid uses 1-based positions, which is why the loop runs from 1 to Len. kReal
                    ' is compared whole against one Allowed character at a time.
                    If UCase(kReal) = UCase(Mid(icell.Allowed, i, 1)) Then
                        bErr = False
                        ' The first matching character is enough, so repeated characters in
                        ' Allowed change nothing.
                        Exit For
                    End If
                Next
            End If
            ' This check must stay after the Allowed test. F1 to F12 have codes 112 to 123, so
            ' they pass the "> 31" test and are rejected unless listed in Allowed. Clearing bErr
            ' here lets them through anyway.
            If e.KeyCode = Keys.F1 Or e.KeyCode = Keys.F2 Or e.KeyCode = Keys.F3 Or e.KeyCode = Keys.F4 Or
                e.KeyCode = Keys.F5 Or e.KeyCode = Keys.F6 Or e.KeyCode = Keys.F7 Or e.KeyCode = Keys.F8 Or
                e.KeyCode = Keys.F9 Or e.KeyCode = Keys.F10 Or e.KeyCode = Keys.F11 Or e.KeyCode = Keys.F12 Then
                ' Commits the value being edited before the function key reaches the parent
                ' handler.
                Me.DataGridView1.EndEdit()
                ' This clears bErr even after a rejection by the Allowed test, so a function key
                ' always continues to the column-level forward below.
                bErr = False
            End If
            ' A key reaching this point with bErr set was subject to the Allowed test, was not a
            ' function key, and matched no Allowed character.
            If bErr = True Then
                ' Suppressing the key press also marks the key handled, so the character is never
                ' inserted. The parent's column KEYDOWN handler is skipped for rejected keys.
                e.SuppressKeyPress = True
                Exit Sub
            End If
            ' The column-level name swaps "§" for "_". For example, "DataGridView1§QTA" is looked
            ' up as "DataGridView1_QTA_KEYDOWN", which is separate from the grid-level
            ' "DataGridView1_KEYDOWN".
            If HasProperty(MyParent, Replace(icell.Name, "§", "_") & "_KEYDOWN") Then
                ' Here sender is the editing control that raised KeyDown, not the grid, which is
                ' unlike the grid-level forwards in this class.
                SetProperty(MyParent, Replace(icell.Name, "§", "_") & "_KEYDOWN", New Object() {sender, e})
            End If
        End If
    End Sub

    ''' <summary>
    ''' EditModeChanged follows changes to the grid's EditMode property. It is not raised each time
    ''' a cell enters or leaves editing.
    ''' </summary>
    Private Sub DataGridView1_EditModeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.EditModeChanged
        If HasProperty(MyParent, Me.DataGridView1.Name & "_EDITMODECHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_EDITMODECHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Forwarded like the other grid events. Enabling or disabling the grid itself is left to the
    ''' parent.
    ''' </summary>
    Private Sub DataGridView1_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.EnabledChanged
        If HasProperty(MyParent, Me.DataGridView1.Name & "_ENABLEDCHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_ENABLEDCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Enter and Leave describe focus moving into and out of the grid as a control, so moving
    ''' between cells inside the grid raises neither.
    ''' </summary>
    Private Sub DataGridView1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.Enter
        If HasProperty(MyParent, Me.DataGridView1.Name & "_ENTER") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_ENTER", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' FontChanged, ForeColorChanged and GridColorChanged forward appearance changes only. This
    ''' control does not restyle anything in response.
    ''' </summary>
    Private Sub DataGridView1_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.FontChanged
        If HasProperty(MyParent, Me.DataGridView1.Name & "_FONTCHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_FONTCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub DataGridView1_ForeColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.ForeColorChanged
        If HasProperty(MyParent, Me.DataGridView1.Name & "_FORECOLORCHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_FORECOLORCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' GiveFeedback is raised on the drag source, so it reaches the parent only when a drag starts
    ''' from this grid.
    ''' </summary>
    Private Sub DataGridView1_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) Handles DataGridView1.GiveFeedback
        If HasProperty(MyParent, Me.DataGridView1.Name & "_GIVEFEEDBACK") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_GIVEFEEDBACK", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' GotFocus and LostFocus are forwarded separately from Enter and Leave, so a parent that
    ''' exposes both pairs is called for each of them.
    ''' </summary>
    Private Sub DataGridView1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.GotFocus
        If HasProperty(MyParent, Me.DataGridView1.Name & "_GOTFOCUS") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_GOTFOCUS", New Object() {sender, e})
        End If
    End Sub

    Private Sub DataGridView1_GridColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.GridColorChanged
        If HasProperty(MyParent, Me.DataGridView1.Name & "_GRIDCOLORCHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_GRIDCOLORCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The handle may be created again after HandleDestroyed, so the parent can receive this name
    ''' more than once for the same grid.
    ''' </summary>
    Private Sub DataGridView1_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.HandleCreated
        If HasProperty(MyParent, Me.DataGridView1.Name & "_HANDLECREATED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_HANDLECREATED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Paired with _HANDLECREATED, which lets the parent release anything tied to the grid's window
    ''' handle.
    ''' </summary>
    Private Sub DataGridView1_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.HandleDestroyed
        If HasProperty(MyParent, Me.DataGridView1.Name & "_HANDLEDESTROYED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_HANDLEDESTROYED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The argument is named hlpevent, but it is packed into the same {sender, args} array as every
    ''' other forward.
    ''' </summary>
    Private Sub DataGridView1_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles DataGridView1.HelpRequested
        If HasProperty(MyParent, Me.DataGridView1.Name & "_HELPREQUESTED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_HELPREQUESTED", New Object() {sender, hlpevent})
        End If
    End Sub

    Private Sub DataGridView1_ImeModeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.ImeModeChanged
        If HasProperty(MyParent, Me.DataGridView1.Name & "_IMEMODECHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_IMEMODECHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Raised for every invalidation of the grid, including partial ones, so this runs often during
    ''' scrolling and editing.
    ''' </summary>
    Private Sub DataGridView1_Invalidated(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs) Handles DataGridView1.Invalidated
        If HasProperty(MyParent, Me.DataGridView1.Name & "_INVALIDATED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_INVALIDATED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' This is the grid's own KeyDown. Keystrokes typed into an open cell editor go to Cell_KeyDown
    ''' instead.
    ''' </summary>
    Private Sub DataGridView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridView1.KeyDown
        ' No Allowed filtering happens at grid level: keys pressed while no cell is being edited
        ' reach the parent unchanged under _KEYDOWN.
        If HasProperty(MyParent, Me.DataGridView1.Name & "_KEYDOWN") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_KEYDOWN", New Object() {sender, e})
        End If

    End Sub

    ''' <summary>
    ''' KeyPress is forwarded without filtering. Characters typed into an editor are filtered only
    ''' in Cell_KeyDown.
    ''' </summary>
    Private Sub DataGridView1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DataGridView1.KeyPress
        If HasProperty(MyParent, Me.DataGridView1.Name & "_KEYPRESS") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_KEYPRESS", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' KeyUp is forwarded unfiltered, even for a key whose KeyDown was suppressed in the cell
    ''' editor.
    ''' </summary>
    Private Sub DataGridView1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridView1.KeyUp
        If HasProperty(MyParent, Me.DataGridView1.Name & "_KEYUP") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_KEYUP", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Layout fires on resizes and column changes, so any work the parent does in _LAYOUT repeats
    ''' often.
    ''' </summary>
    Private Sub DataGridView1_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles DataGridView1.Layout
        If HasProperty(MyParent, Me.DataGridView1.Name & "_LAYOUT") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_LAYOUT", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Raised when focus leaves the grid. A cell edit may still be open at that moment.
    ''' </summary>
    Private Sub DataGridView1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.Leave
        If HasProperty(MyParent, Me.DataGridView1.Name & "_LEAVE") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_LEAVE", New Object() {sender, e})
        End If
    End Sub

    Private Sub DataGridView1_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.LocationChanged
        If HasProperty(MyParent, Me.DataGridView1.Name & "_LOCATIONCHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_LOCATIONCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Forwarded independently of _LEAVE, so the parent sees both names on the same focus change.
    ''' </summary>
    Private Sub DataGridView1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.LostFocus
        If HasProperty(MyParent, Me.DataGridView1.Name & "_LOSTFOCUS") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_LOSTFOCUS", New Object() {sender, e})
        End If
    End Sub

    Private Sub DataGridView1_MarginChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.MarginChanged
        If HasProperty(MyParent, Me.DataGridView1.Name & "_MARGINCHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_MARGINCHANGED", New Object() {sender, e})
        End If
    End Sub

    Private Sub DataGridView1_MouseCaptureChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.MouseCaptureChanged
        If HasProperty(MyParent, Me.DataGridView1.Name & "_MOUSECAPTURECHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_MOUSECAPTURECHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' A double click also raises MouseClick for its first click, so the parent's _MOUSECLICK sees
    ''' it as well.
    ''' </summary>
    Private Sub DataGridView1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseClick
        If HasProperty(MyParent, Me.DataGridView1.Name & "_MOUSECLICK") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_MOUSECLICK", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' DoubleClick (forwarded above) and MouseDoubleClick fire for the same gesture, so a parent
    ''' exposing both names is called twice.
    ''' </summary>
    Private Sub DataGridView1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseDoubleClick
        If HasProperty(MyParent, Me.DataGridView1.Name & "_MOUSEDOUBLECLICK") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_MOUSEDOUBLECLICK", New Object() {sender, e})
        End If
    End Sub

    Private Sub DataGridView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseDown
        If HasProperty(MyParent, Me.DataGridView1.Name & "_MOUSEDOWN") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_MOUSEDOWN", New Object() {sender, e})
        End If
    End Sub

    Private Sub DataGridView1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.MouseEnter
        If HasProperty(MyParent, Me.DataGridView1.Name & "_MOUSEENTER") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_MOUSEENTER", New Object() {sender, e})
        End If
    End Sub

    Private Sub DataGridView1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.MouseHover
        If HasProperty(MyParent, Me.DataGridView1.Name & "_MOUSEHOVER") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_MOUSEHOVER", New Object() {sender, e})
        End If
    End Sub

    Private Sub DataGridView1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.MouseLeave
        If HasProperty(MyParent, Me.DataGridView1.Name & "_MOUSELEAVE") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_MOUSELEAVE", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Raised on every pointer movement over the grid, so each movement costs a name concatenation
    ''' and a HasProperty lookup.
    ''' </summary>
    Private Sub DataGridView1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseMove
        If HasProperty(MyParent, Me.DataGridView1.Name & "_MOUSEMOVE") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_MOUSEMOVE", New Object() {sender, e})
        End If
    End Sub

    Private Sub DataGridView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseUp
        If HasProperty(MyParent, Me.DataGridView1.Name & "_MOUSEUP") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_MOUSEUP", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' MouseWheel is forwarded alongside the grid's own scrolling; this control does not cancel it.
    ''' </summary>
    Private Sub DataGridView1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseWheel
        If HasProperty(MyParent, Me.DataGridView1.Name & "_MOUSEWHEEL") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_MOUSEWHEEL", New Object() {sender, e})
        End If
    End Sub

    Private Sub DataGridView1_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.Move
        If HasProperty(MyParent, Me.DataGridView1.Name & "_MOVE") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_MOVE", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Reports changes to the MultiSelect property, not changes of selection.
    ''' </summary>
    Private Sub DataGridView1_MultiSelectChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.MultiSelectChanged
        If HasProperty(MyParent, Me.DataGridView1.Name & "_MULTISELECTCHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_MULTISELECTCHANGED", New Object() {sender, e})
        End If
    End Sub


    ''' <summary>
    ''' The grid raises NewRowNeeded only when VirtualMode is on, so this forward stays silent
    ''' otherwise.
    ''' </summary>
    Private Sub DataGridView1_NewRowNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.NewRowNeeded
        If HasProperty(MyParent, Me.DataGridView1.Name & "_NEWROWNEEDED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_NEWROWNEEDED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e.Graphics is valid only while this handler runs, so the parent's _PAINT handler has to draw
    ''' during the call.
    ''' </summary>
    Private Sub DataGridView1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles DataGridView1.Paint
        If HasProperty(MyParent, Me.DataGridView1.Name & "_PAINT") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_PAINT", New Object() {sender, e})
        End If
    End Sub


    ''' <summary>
    ''' This reports a change of the grid's own container. It is unrelated to MyParent, the object
    ''' receiving the forwards.
    ''' </summary>
    Private Sub DataGridView1_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.ParentChanged
        If HasProperty(MyParent, Me.DataGridView1.Name & "_PARENTCHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_PARENTCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' PreviewKeyDown runs before KeyDown. Its args carry IsInputKey, which decides whether a key
    ''' such as an arrow is treated as input by the grid.
    ''' </summary>
    Private Sub DataGridView1_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles DataGridView1.PreviewKeyDown
        If HasProperty(MyParent, Me.DataGridView1.Name & "_PREVIEWKEYDOWN") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_PREVIEWKEYDOWN", New Object() {sender, e})
        End If
    End Sub

End Class
