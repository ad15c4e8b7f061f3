Imports First.Commons.Property.DynaAccessUtils
Partial Public Class RTMDatagrid
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Every forwarder follows one rule. The host member name is the grid's Name, an underscore and
    ''' the event name in upper case. For example, a grid named "DataGridView1" raising RowEnter
    ''' looks for "DataGridView1_ROWENTER". Renaming the grid changes every name the host must
    ''' expose.
    ''' </summary>
    Private Sub DataGridView1_QueryAccessibilityHelp(sender As Object, e As System.Windows.Forms.QueryAccessibilityHelpEventArgs) Handles DataGridView1.QueryAccessibilityHelp
        ' The name is rebuilt from DataGridView1.Name each time the event fires, not stored once
        ' at load, so a rename at run time takes effect on the very next event. With the grid
        ' named "DataGridView1", this lookup is for "DataGridView1_QUERYACCESSIBILITYHELP", and
        ' the host answers through e before this returns.
        If HasProperty(MyParent, DataGridView1.Name & "_QUERYACCESSIBILITYHELP") Then
            ' The arguments go over as a two-item array, sender first and e second. A host member
            ' must accept them in that order.
            SetProperty(MyParent, DataGridView1.Name & "_QUERYACCESSIBILITYHELP", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' QueryContinueDrag fires over and over while a drag is in progress, so this lookup runs on
    ''' each of those calls. The host can steer the drag through e.Action, but only before this
    ''' returns.
    ''' </summary>
    Private Sub DataGridView1_QueryContinueDrag(sender As Object, e As System.Windows.Forms.QueryContinueDragEventArgs) Handles DataGridView1.QueryContinueDrag
        ' The HasProperty check comes first, so a host that exposes no matching member is never
        ' called, and the event is dropped with the grid keeping its default behaviour.
        If HasProperty(MyParent, DataGridView1.Name & "_QUERYCONTINUEDRAG") Then
            ' The name is concatenated again here instead of reusing the one from the check. Both
            ' expressions must give the same text, so a change to the suffix has to be made in
            ' both places or the check and the call will disagree.
            SetProperty(MyParent, DataGridView1.Name & "_QUERYCONTINUEDRAG", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e is a plain EventArgs and carries no value, so a host that needs the new ReadOnly setting
    ''' must read it from sender, the element at index 0 of the array.
    ''' </summary>
    Private Sub DataGridView1_ReadOnlyChanged(sender As Object, e As System.EventArgs) Handles DataGridView1.ReadOnlyChanged
        If HasProperty(MyParent, DataGridView1.Name & "_READONLYCHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_READONLYCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' As with other plain EventArgs forwarders, the new Region is not passed along and has to be
    ''' read from sender by the host.
    ''' </summary>
    Private Sub DataGridView1_RegionChanged(sender As Object, e As System.EventArgs) Handles DataGridView1.RegionChanged
        If HasProperty(MyParent, DataGridView1.Name & "_REGIONCHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_REGIONCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' A size change raises both Resize and SizeChanged on a control, so a host that exposes both
    ''' members gets two calls for one change.
    ''' </summary>
    Private Sub DataGridView1_Resize(sender As Object, e As System.EventArgs) Handles DataGridView1.Resize
        If HasProperty(MyParent, DataGridView1.Name & "_RESIZE") Then
            SetProperty(MyParent, DataGridView1.Name & "_RESIZE", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The new RightToLeft value is not in e and has to be read from sender.
    ''' </summary>
    Private Sub DataGridView1_RightToLeftChanged(sender As Object, e As System.EventArgs) Handles DataGridView1.RightToLeftChanged
        If HasProperty(MyParent, DataGridView1.Name & "_RIGHTTOLEFTCHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_RIGHTTOLEFTCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e.Row names the single row whose ContextMenuStrip was replaced. Changes to the grid's own
    ''' menu do not come through here.
    ''' </summary>
    Private Sub DataGridView1_RowContextMenuStripChanged(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.RowContextMenuStripChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ROWCONTEXTMENUSTRIPCHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWCONTEXTMENUSTRIPCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The grid reads e.ContextMenuStrip after this returns, so the host must assign it during the
    ''' call.
    ''' </summary>
    Private Sub DataGridView1_RowContextMenuStripNeeded(sender As Object, e As System.Windows.Forms.DataGridViewRowContextMenuStripNeededEventArgs) Handles DataGridView1.RowContextMenuStripNeeded
        If HasProperty(MyParent, DataGridView1.Name & "_ROWCONTEXTMENUSTRIPNEEDED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWCONTEXTMENUSTRIPNEEDED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' This is the per-row style change. The grid-wide template change arrives through the
    ''' ROWSDEFAULTCELLSTYLECHANGED forwarder further down, so a host that wants both must expose
    ''' both names.
    ''' </summary>
    Private Sub DataGridView1_RowDefaultCellStyleChanged(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.RowDefaultCellStyleChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ROWDEFAULTCELLSTYLECHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWDEFAULTCELLSTYLECHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The grid reads e.Response after this returns. Leaving it unset keeps the grid's default
    ''' answer.
    ''' </summary>
    Private Sub DataGridView1_RowDirtyStateNeeded(sender As Object, e As System.Windows.Forms.QuestionEventArgs) Handles DataGridView1.RowDirtyStateNeeded
        If HasProperty(MyParent, DataGridView1.Name & "_ROWDIRTYSTATENEEDED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWDIRTYSTATENEEDED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' If the host sets e.Handled before this returns, the grid skips its default response to the
    ''' divider double-click, which is resizing the row to fit its content.
    ''' </summary>
    Private Sub DataGridView1_RowDividerDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewRowDividerDoubleClickEventArgs) Handles DataGridView1.RowDividerDoubleClick
        If HasProperty(MyParent, DataGridView1.Name & "_ROWDIVIDERDOUBLECLICK") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWDIVIDERDOUBLECLICK", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e.Row is the row whose DividerHeight changed.
    ''' </summary>
    Private Sub DataGridView1_RowDividerHeightChanged(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.RowDividerHeightChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ROWDIVIDERHEIGHTCHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWDIVIDERHEIGHTCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Gated by SuspendRowEnter, unlike every other forwarder here.
    ''' </summary>
    Private Sub DataGridView1_RowEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.RowEnter
        ' While SuspendRowEnter is True the event is dropped, not queued, so rows entered during
        ' that time are never reported to the host, even after the flag is cleared.
        If Not SuspendRowEnter Then
            ' The lookup sits inside the gate, so no name is built and no host check is made while
            ' entry is suspended.
            If HasProperty(MyParent, DataGridView1.Name & "_ROWENTER") Then
                SetProperty(MyParent, DataGridView1.Name & "_ROWENTER", New Object() {sender, e})
            End If
        End If
    End Sub

    ''' <summary>
    ''' e.Row is the row whose ErrorText changed. The value itself has to be read from that row.
    ''' </summary>
    Private Sub DataGridView1_RowErrorTextChanged(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.RowErrorTextChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ROWERRORTEXTCHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWERRORTEXTCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The grid reads e.ErrorText after this returns, so the host must set it during the call.
    ''' </summary>
    Private Sub DataGridView1_RowErrorTextNeeded(sender As Object, e As System.Windows.Forms.DataGridViewRowErrorTextNeededEventArgs) Handles DataGridView1.RowErrorTextNeeded
        If HasProperty(MyParent, DataGridView1.Name & "_ROWERRORTEXTNEEDED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWERRORTEXTNEEDED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e.Row is the row whose HeaderCell object was replaced. Edits to the existing header cell's
    ''' value do not raise this event.
    ''' </summary>
    Private Sub DataGridView1_RowHeaderCellChanged(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.RowHeaderCellChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ROWHEADERCELLCHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWHEADERCELLCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e.RowIndex tells which row header was clicked, and e.Button and e.Clicks describe the click.
    ''' </summary>
    Private Sub DataGridView1_RowHeaderMouseClick(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.RowHeaderMouseClick
        If HasProperty(MyParent, DataGridView1.Name & "_ROWHEADERMOUSECLICK") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWHEADERMOUSECLICK", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' A double click on a row header first raises RowHeaderMouseClick, so the host gets the click
    ''' forwarder before this one.
    ''' </summary>
    Private Sub DataGridView1_RowHeaderMouseDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.RowHeaderMouseDoubleClick
        If HasProperty(MyParent, DataGridView1.Name & "_ROWHEADERMOUSEDOUBLECLICK") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWHEADERMOUSEDOUBLECLICK", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The new border style has to be read from sender, because e is a plain EventArgs.
    ''' </summary>
    Private Sub DataGridView1_RowHeadersBorderStyleChanged(sender As Object, e As System.EventArgs) Handles DataGridView1.RowHeadersBorderStyleChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ROWHEADERSBORDERSTYLECHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWHEADERSBORDERSTYLECHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' This is the shared header style for all rows, not the style of one row's header cell.
    ''' </summary>
    Private Sub DataGridView1_RowHeadersDefaultCellStyleChanged(sender As Object, e As System.EventArgs) Handles DataGridView1.RowHeadersDefaultCellStyleChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ROWHEADERSDEFAULTCELLSTYLECHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWHEADERSDEFAULTCELLSTYLECHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The new width has to be read from sender. When the width is sized automatically, this can
    ''' fire without any user action.
    ''' </summary>
    Private Sub DataGridView1_RowHeadersWidthChanged(sender As Object, e As System.EventArgs) Handles DataGridView1.RowHeadersWidthChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ROWHEADERSWIDTHCHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWHEADERSWIDTHCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e carries the old mode via e.PreviousModeAutoSized. The new mode is read from sender.
    ''' </summary>
    Private Sub DataGridView1_RowHeadersWidthSizeModeChanged(sender As Object, e As System.Windows.Forms.DataGridViewAutoSizeModeEventArgs) Handles DataGridView1.RowHeadersWidthSizeModeChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ROWHEADERSWIDTHSIZEMODECHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWHEADERSWIDTHSIZEMODECHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e.Row is the row whose Height changed, whether the user dragged it or code set it.
    ''' </summary>
    Private Sub DataGridView1_RowHeightChanged(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.RowHeightChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ROWHEIGHTCHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWHEIGHTCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The grid uses e.Height and e.MinimumHeight after this returns. The host must fill them
    ''' during the call.
    ''' </summary>
    Private Sub DataGridView1_RowHeightInfoNeeded(sender As Object, e As System.Windows.Forms.DataGridViewRowHeightInfoNeededEventArgs) Handles DataGridView1.RowHeightInfoNeeded
        ' Without a host member, e keeps the values the grid filled in, so the rows keep their
        ' current heights.
        If HasProperty(MyParent, DataGridView1.Name & "_ROWHEIGHTINFONEEDED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWHEIGHTINFONEEDED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e.Height and e.MinimumHeight carry the values the user or code just set. This pairs with
    ''' RowHeightInfoNeeded, where the host gives them back later.
    ''' </summary>
    Private Sub DataGridView1_RowHeightInfoPushed(sender As Object, e As System.Windows.Forms.DataGridViewRowHeightInfoPushedEventArgs) Handles DataGridView1.RowHeightInfoPushed
        If HasProperty(MyParent, DataGridView1.Name & "_ROWHEIGHTINFOPUSHED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWHEIGHTINFOPUSHED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' RowLeave is not gated by SuspendRowEnter. While that flag is set, the host can receive
    ''' RowLeave calls with no matching RowEnter calls, so host code must not assume the two
    ''' alternate.
    ''' </summary>
    Private Sub DataGridView1_RowLeave(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.RowLeave
        If HasProperty(MyParent, DataGridView1.Name & "_ROWLEAVE") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWLEAVE", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e.Row is the row whose MinimumHeight changed. Its Height may also change if it was below the
    ''' new minimum.
    ''' </summary>
    Private Sub DataGridView1_RowMinimumHeightChanged(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.RowMinimumHeightChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ROWMINIMUMHEIGHTCHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWMINIMUMHEIGHTCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Row paint events fire for each visible row on every repaint, so this name lookup runs that
    ''' often.
    ''' </summary>
    Private Sub DataGridView1_RowPostPaint(sender As Object, e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles DataGridView1.RowPostPaint
        ' e.Graphics and e.RowBounds are only good during this call, so the host must draw before
        ' returning and must not keep e for later.
        If HasProperty(MyParent, DataGridView1.Name & "_ROWPOSTPAINT") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWPOSTPAINT", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Setting e.PaintParts or e.Handled in the host changes what the grid draws only if done
    ''' before this returns.
    ''' </summary>
    Private Sub DataGridView1_RowPrePaint(sender As Object, e As System.Windows.Forms.DataGridViewRowPrePaintEventArgs) Handles DataGridView1.RowPrePaint
        If HasProperty(MyParent, DataGridView1.Name & "_ROWPREPAINT") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWPREPAINT", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e.RowIndex is the first added row and e.RowCount is how many were added. For example, three
    ''' rows inserted at index 5 give 5 and 3, which covers rows 5, 6 and 7.
    ''' </summary>
    Private Sub DataGridView1_RowsAdded(sender As Object, e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles DataGridView1.RowsAdded
        If HasProperty(MyParent, DataGridView1.Name & "_ROWSADDED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWSADDED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' This is the grid-wide RowsDefaultCellStyle. Per-row changes come through the
    ''' ROWDEFAULTCELLSTYLECHANGED forwarder instead.
    ''' </summary>
    Private Sub DataGridView1_RowsDefaultCellStyleChanged(sender As Object, e As System.EventArgs) Handles DataGridView1.RowsDefaultCellStyleChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ROWSDEFAULTCELLSTYLECHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWSDEFAULTCELLSTYLECHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e.RowIndex and e.RowCount follow the same rule as RowsAdded. The rows are already gone when
    ''' the host is called, so they cannot be read back from the grid.
    ''' </summary>
    Private Sub DataGridView1_RowsRemoved(sender As Object, e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles DataGridView1.RowsRemoved
        If HasProperty(MyParent, DataGridView1.Name & "_ROWSREMOVED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWSREMOVED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e.StateChanged tells which single flag changed. Selecting a row can raise this as well as
    ''' SelectionChanged, so a host exposing both names gets both calls.
    ''' </summary>
    Private Sub DataGridView1_RowStateChanged(sender As Object, e As System.Windows.Forms.DataGridViewRowStateChangedEventArgs) Handles DataGridView1.RowStateChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ROWSTATECHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWSTATECHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e.Row is the row that has just been unshared.
    ''' </summary>
    Private Sub DataGridView1_RowUnshared(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.RowUnshared
        If HasProperty(MyParent, DataGridView1.Name & "_ROWUNSHARED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWUNSHARED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' RowValidated follows RowValidating only when that step was not cancelled, so the host sees
    ''' this only for rows the grid accepted.
    ''' </summary>
    Private Sub DataGridView1_RowValidated(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.RowValidated
        If HasProperty(MyParent, DataGridView1.Name & "_ROWVALIDATED") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWVALIDATED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Setting e.Cancel in the host keeps the current row from being left.
    ''' </summary>
    Private Sub DataGridView1_RowValidating(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles DataGridView1.RowValidating
        If HasProperty(MyParent, DataGridView1.Name & "_ROWVALIDATING") Then
            SetProperty(MyParent, DataGridView1.Name & "_ROWVALIDATING", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Scroll fires for both scroll bars. e.ScrollOrientation tells which one, and e.NewValue gives
    ''' the new position.
    ''' </summary>
    Private Sub DataGridView1_Scroll(sender As Object, e As System.Windows.Forms.ScrollEventArgs) Handles DataGridView1.Scroll
        If HasProperty(MyParent, DataGridView1.Name & "_SCROLL") Then
            SetProperty(MyParent, DataGridView1.Name & "_SCROLL", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e carries no data, so the host has to read the selection from sender. One user action can
    ''' raise this more than once.
    ''' </summary>
    Private Sub DataGridView1_SelectionChanged(sender As Object, e As System.EventArgs) Handles DataGridView1.SelectionChanged
        If HasProperty(MyParent, DataGridView1.Name & "_SELECTIONCHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_SELECTIONCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' This is the SizeChanged half of the Resize and SizeChanged pair noted above.
    ''' </summary>
    Private Sub DataGridView1_SizeChanged(sender As Object, e As System.EventArgs) Handles DataGridView1.SizeChanged
        If HasProperty(MyParent, DataGridView1.Name & "_SIZECHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_SIZECHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Fires once per comparison while the grid sorts its own rows. The host must set e.SortResult
    ''' and e.Handled = True, or the grid falls back to its default comparison.
    ''' </summary>
    Private Sub DataGridView1_SortCompare(sender As Object, e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles DataGridView1.SortCompare
        ' Each comparison builds the name twice and checks the host once. A sort that makes 10,000
        ' comparisons therefore builds 20,000 strings, whether or not the host exposes the member.
        If HasProperty(MyParent, DataGridView1.Name & "_SORTCOMPARE") Then
            SetProperty(MyParent, DataGridView1.Name & "_SORTCOMPARE", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Sorted is raised after all the SortCompare calls for a sort are done, so the host can rely
    ''' on the final row order here.
    ''' </summary>
    Private Sub DataGridView1_Sorted(sender As Object, e As System.EventArgs) Handles DataGridView1.Sorted
        If HasProperty(MyParent, DataGridView1.Name & "_SORTED") Then
            SetProperty(MyParent, DataGridView1.Name & "_SORTED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e is empty. The grid's colours may already reflect the new system palette when this runs.
    ''' </summary>
    Private Sub DataGridView1_SystemColorsChanged(sender As Object, e As System.EventArgs) Handles DataGridView1.SystemColorsChanged
        If HasProperty(MyParent, DataGridView1.Name & "_SYSTEMCOLORSCHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_SYSTEMCOLORSCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The new TabIndex has to be read from sender.
    ''' </summary>
    Private Sub DataGridView1_TabIndexChanged(sender As Object, e As System.EventArgs) Handles DataGridView1.TabIndexChanged
        If HasProperty(MyParent, DataGridView1.Name & "_TABINDEXCHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_TABINDEXCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The new TabStop value has to be read from sender.
    ''' </summary>
    Private Sub DataGridView1_TabStopChanged(sender As Object, e As System.EventArgs) Handles DataGridView1.TabStopChanged
        If HasProperty(MyParent, DataGridView1.Name & "_TABSTOPCHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_TABSTOPCHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' e.Row is the row passed by the grid for the user's new row. This fires only for rows the
    ''' user adds, not for rows added by code.
    ''' </summary>
    Private Sub DataGridView1_UserAddedRow(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.UserAddedRow
        If HasProperty(MyParent, DataGridView1.Name & "_USERADDEDROW") Then
            SetProperty(MyParent, DataGridView1.Name & "_USERADDEDROW", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The row in e.Row has already been removed from the grid. Like UserDeletingRow, this fires
    ''' only for deletes made by the user.
    ''' </summary>
    Private Sub DataGridView1_UserDeletedRow(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.UserDeletedRow
        If HasProperty(MyParent, DataGridView1.Name & "_USERDELETEDROW") Then
            SetProperty(MyParent, DataGridView1.Name & "_USERDELETEDROW", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Setting e.Cancel in the host stops the user's delete of this row.
    ''' </summary>
    Private Sub DataGridView1_UserDeletingRow(sender As Object, e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DataGridView1.UserDeletingRow
        If HasProperty(MyParent, DataGridView1.Name & "_USERDELETINGROW") Then
            SetProperty(MyParent, DataGridView1.Name & "_USERDELETINGROW", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Validated runs only if Validating was not cancelled, so this is where the host can act on
    ''' data the grid accepted.
    ''' </summary>
    Private Sub DataGridView1_Validated(sender As Object, e As System.EventArgs) Handles DataGridView1.Validated
        If HasProperty(MyParent, DataGridView1.Name & "_VALIDATED") Then
            SetProperty(MyParent, DataGridView1.Name & "_VALIDATED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Setting e.Cancel in the host keeps focus in the grid.
    ''' </summary>
    Private Sub DataGridView1_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles DataGridView1.Validating
        If HasProperty(MyParent, DataGridView1.Name & "_VALIDATING") Then
            SetProperty(MyParent, DataGridView1.Name & "_VALIDATING", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' The new Visible value has to be read from sender. Hiding a parent container can also raise
    ''' this.
    ''' </summary>
    Private Sub DataGridView1_VisibleChanged(sender As Object, e As System.EventArgs) Handles DataGridView1.VisibleChanged
        If HasProperty(MyParent, DataGridView1.Name & "_VISIBLECHANGED") Then
            SetProperty(MyParent, DataGridView1.Name & "_VISIBLECHANGED", New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' One-shot use: each start of the timer yields at most one focus attempt.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick
        ' Disabled before the call so that a throwing or slow call does not lead to repeated
        ' ticks.
        Timer1.Enabled = False
        ' AutoFocus is read when the tick fires, not when the timer was started, so turning it off
        ' before the tick cancels the pending attempt.
        If AutoFocus = True AndAlso Not IsNothing(DataGridView1.CurrentCell) Then
            ' Starts from the current cell's row and column. A grid with no current cell, such as
            ' an empty one, is skipped.
            cercaprimalibera(DataGridView1.CurrentCell.RowIndex, DataGridView1.CurrentCell.ColumnIndex)
        End If
    End Sub
End Class
