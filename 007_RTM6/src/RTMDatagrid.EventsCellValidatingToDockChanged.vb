' Relays events of the inner DataGridView1 to the object held in MyParent through a naming
' convention, so that object can react without subscribing to the grid itself. Each handler builds
' a key from the grid's Name, an underscore and an upper-case event name, then asks
' DynaAccessUtils.HasProperty whether MyParent exposes a property with that key. Only when it
' does, the handler calls SetProperty with a two-item array holding sender and e. Four cell events
' also try a second, per-column key that inserts the upper-cased column name. DataSourceChanged
' first applies row and column freezing from FreezeRowFunct, CollFreeze and the shared FreezeRow
' field, and only then relays.
Imports System.Windows.Forms
Imports First.Commons.[Property]
Partial Public Class RTMDatagrid
    Inherits System.Windows.Forms.UserControl

#Region "EVENTI AGGIUNTI AL DATAGRID"
    ''' <summary>
    ''' e is put into the array as the same object the grid raised, so a change made to it through
    ''' SetProperty, such as e.Cancel, is seen by the grid once this handler returns.
    ''' </summary>
    Private Sub DataGridView1_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles DataGridView1.CellValidating

        ' A parent without the property gets no call and no error. With a grid named dgvOrders the
        ' key is dgvOrders_CELLVALIDATING: the grid Name keeps its own case and only the suffix is
        ' upper-case.
        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_CELLVALIDATING") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_CELLVALIDATING", New Object() {sender, e})
        End If

        ' The column comes from lastcol, not from e.ColumnIndex, so this key follows whatever
        ' column lastcol holds right now. For a column Price on grid dgvOrders the key is
        ' dgvOrders_PRICE_CELLVALIDATING. The general key is relayed first, so a parent with both
        ' properties gets two calls in that order. lastcol must be a valid index into Columns, or
        ' the indexer throws before the column relay.
        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLVALIDATING") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLVALIDATING", New Object() {sender, e})
        End If

    End Sub
    ''' <summary>
    ''' Same two-step relay as CellValidating: the general key first, then the per-column key.
    ''' </summary>
    Private Sub DataGridView1_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellValueChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_CELLVALUECHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_CELLVALUECHANGED", New Object() {sender, e})
        End If

        ' The column name again comes from lastcol, so this key depends on that field and not on
        ' the cell that raised the event.
        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLVALUECHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLVALUECHANGED", New Object() {sender, e})
        End If

    End Sub
    ''' <summary>
    ''' The grid raises this when VirtualMode is true and it needs a cell's value. A parent that
    ''' sets e.Value on the passed object changes what the grid shows for that cell.
    ''' </summary>
    Private Sub DataGridView1_CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs) Handles DataGridView1.CellValueNeeded

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_CELLVALUENEEDED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_CELLVALUENEEDED", New Object() {sender, e})
        End If

        ' Column chosen by the cell whose value is needed, e.ColumnIndex.
        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(e.ColumnIndex).Name) & "_CELLVALUENEEDED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(e.ColumnIndex).Name) & "_CELLVALUENEEDED", New Object() {sender, e})
        End If

    End Sub
    ''' <summary>
    ''' Raised when an edited value is handed back for storage in VirtualMode. e.Value carries the
    ''' value, and e.RowIndex with e.ColumnIndex identify the cell.
    ''' </summary>
    Private Sub DataGridView1_CellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs) Handles DataGridView1.CellValuePushed

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_CELLVALUEPUSHED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_CELLVALUEPUSHED", New Object() {sender, e})
        End If

        ' Column chosen by the cell whose value is pushed, e.ColumnIndex.
        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(e.ColumnIndex).Name) & "_CELLVALUEPUSHED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(e.ColumnIndex).Name) & "_CELLVALUEPUSHED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ChangeUICues(sender As Object, e As UICuesEventArgs) Handles DataGridView1.ChangeUICues

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_CHANGEUICUES") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_CHANGEUICUES", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_Click(sender As Object, e As EventArgs) Handles DataGridView1.Click

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_CLICK") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_CLICK", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ClientSizeChanged(sender As Object, e As EventArgs) Handles DataGridView1.ClientSizeChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_CLIENTSIZECHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_CLIENTSIZECHANGED", New Object() {sender, e})
        End If

    End Sub
    ''' <summary>
    ''' Also raised for columns generated when a data source binds, so the parent may receive
    ''' several calls in a row, one per column.
    ''' </summary>
    Private Sub DataGridView1_ColumnAdded(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnAdded


        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNADDED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNADDED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnContextMenuStripChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnContextMenuStripChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNCONTEXTMENUSTRIPCHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNCONTEXTMENUSTRIPCHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnDataPropertyNameChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnDataPropertyNameChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNDATAPROPERTYNAMECHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNDATAPROPERTYNAMECHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnDefaultCellStyleChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnDefaultCellStyleChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNDEFAULTCELLSTYLECHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNDEFAULTCELLSTYLECHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnDisplayIndexChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnDisplayIndexChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNDISPLAYINDEXCHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNDISPLAYINDEXCHANGED", New Object() {sender, e})
        End If

    End Sub
    ''' <summary>
    ''' e goes to the parent unchanged. Setting e.Handled on it stops the grid's own autosizing of
    ''' the column on divider double-click.
    ''' </summary>
    Private Sub DataGridView1_ColumnDividerDoubleClick(sender As Object, e As DataGridViewColumnDividerDoubleClickEventArgs) Handles DataGridView1.ColumnDividerDoubleClick

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNDIVIDERDOUBLECLICK") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNDIVIDERDOUBLECLICK", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnDividerWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnDividerWidthChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNDIVIDERWIDTHCHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNDIVIDERWIDTHCHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnHeaderCellChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnHeaderCellChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNHEADERCELLCHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNHEADERCELLCHANGED", New Object() {sender, e})
        End If

    End Sub
    ''' <summary>
    ''' Only the general key is tried here. A parent that needs the column reads e.ColumnIndex from
    ''' the second array item.
    ''' </summary>
    Private Sub DataGridView1_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.ColumnHeaderMouseClick

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNHEADERMOUSECLICK") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNHEADERMOUSECLICK", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnHeaderMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.ColumnHeaderMouseDoubleClick

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNHEADERMOUSEDOUBLECLICK") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNHEADERMOUSEDOUBLECLICK", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnHeadersBorderStyleChanged(sender As Object, e As EventArgs) Handles DataGridView1.ColumnHeadersBorderStyleChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNHEADERSBORDERSTYLECHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNHEADERSBORDERSTYLECHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnHeadersDefaultCellStyleChanged(sender As Object, e As EventArgs) Handles DataGridView1.ColumnHeadersDefaultCellStyleChanged

        ' The key is spelled _COLUMNHEADERDEFAULTCELLSTYLECHANGED, not after the event name, so a
        ' parent property must match this exact text to be called.
        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNHEADERDEFAULTCELLSTYLECHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNHEADERDEFAULTCELLSTYLECHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnHeadersHeightChanged(sender As Object, e As EventArgs) Handles DataGridView1.ColumnHeadersHeightChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNHEADERSHEIGHTCHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNHEADERSHEIGHTCHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnHeadersHeightSizeModeChanged(sender As Object, e As DataGridViewAutoSizeModeEventArgs) Handles DataGridView1.ColumnHeadersHeightSizeModeChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNHEADERSHEIGHTSIZEMODECHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNHEADERSHEIGHTSIZEMODECHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnMinimumWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnMinimumWidthChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNMINIMUMWIDTHCHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNMINIMUMWIDTHCHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnNameChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnNameChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNNAMECHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNNAMECHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnRemoved(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnRemoved

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNREMOVED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNREMOVED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnSortModeChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnSortModeChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNSORTMODECHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNSORTMODECHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnStateChanged(sender As Object, e As DataGridViewColumnStateChangedEventArgs) Handles DataGridView1.ColumnStateChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNSTATECHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNSTATECHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnToolTipTextChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnToolTipTextChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNTOOLTIPTEXTCHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNTOOLTIPTEXTCHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnWidthChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_COLUMNWIDTHCHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_COLUMNWIDTHCHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ContextMenuChanged(sender As Object, e As EventArgs) Handles DataGridView1.ContextMenuChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_CONTEXTMENUCHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_CONTEXTMENUCHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ContextMenuStripChanged(sender As Object, e As EventArgs) Handles DataGridView1.ContextMenuStripChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_CONTEXTMENUSTRIPCHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_CONTEXTMENUSTRIPCHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ControlAdded(sender As Object, e As ControlEventArgs) Handles DataGridView1.ControlAdded

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_CONTROLADDED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_CONTROLADDED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_ControlRemoved(sender As Object, e As ControlEventArgs) Handles DataGridView1.ControlRemoved

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_CONTROLREMOVED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_CONTROLREMOVED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_CurrentCellChanged(sender As Object, e As EventArgs) Handles DataGridView1.CurrentCellChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_CURRENTCELLCHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_CURRENTCELLCHANGED", New Object() {sender, e})
        End If

    End Sub
    ''' <summary>
    ''' sender is DataGridView1, so the parent can read IsCurrentCellDirty on it to tell an edit
    ''' starting from an edit being committed.
    ''' </summary>
    Private Sub DataGridView1_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles DataGridView1.CurrentCellDirtyStateChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_CURRENTCELLDIRTYSTATECHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_CURRENTCELLDIRTYSTATECHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_CursorChanged(sender As Object, e As EventArgs) Handles DataGridView1.CursorChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_CURSORCHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_CURSORCHANGED", New Object() {sender, e})
        End If

    End Sub
    ''' <summary>
    ''' e.ListChangedType tells which change in the bound list led to the completed binding.
    ''' </summary>
    Private Sub DataGridView1_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles DataGridView1.DataBindingComplete

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_DATABINDINGCOMPLETE") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_DATABINDINGCOMPLETE", New Object() {sender, e})
        End If

    End Sub
    ''' <summary>
    ''' The grid shows its own error dialog only when no DataError handler is attached. Because this
    ''' handler is attached, a parent without the _DATAERROR property gets neither that dialog nor a
    ''' relay.
    ''' </summary>
    Private Sub DataGridView1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_DATAERROR") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_DATAERROR", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_DataMemberChanged(sender As Object, e As EventArgs) Handles DataGridView1.DataMemberChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_DATAMEMBERCHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_DATAMEMBERCHANGED", New Object() {sender, e})
        End If

    End Sub
    ''' <summary>
    ''' Runs after a new data source is bound, so rows and columns exist before freezing is applied.
    ''' Row freezing asks the parent, row by row, whether to lock that row. Column freezing locks
    ''' each column whose name appears in CollFreeze.
    ''' </summary>
    Private Sub DataGridView1_DataSourceChanged(sender As Object, e As EventArgs) Handles DataGridView1.DataSourceChanged
        Dim i As Integer
        ' An empty FreezeRowFunct turns row freezing off. With IsClosed on grid dgvOrders, the
        ' property read is dgvOrders_ISCLOSED.
        If FreezeRowFunct <> "" Then
            ' With no rows the body never runs. With three rows, i takes 0, 1 and 2, and the
            ' property is checked and read three times.
            For i = 0 To DataGridView1.Rows.Count - 1
                ' FreezeRow is set before the property is read, so any code run by that read can
                ' see which row is being asked about. Moving this after GetProperty would expose
                ' the previous row's index instead.
                FreezeRow = i
                If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_" & UCase(Me.FreezeRowFunct)) Then
                    ' CBool converts whatever the property returns. A value it cannot convert
                    ' raises an exception and ends the handler before the relay. Rows giving False
                    ' are left as they are, since nothing here sets read-only back to False.
                    If CBool(DynaAccessUtils.GetProperty(MyParent, DataGridView1.Name & "_" & UCase(Me.FreezeRowFunct))) = True Then
                        Me.SetEveryCellRowReadOnly(i, True)
                    End If
                End If
            Next
        End If

        ' Each CollFreeze entry is compared with all columns, without stopping at the first match.
        ' With an entry price and a column Price, both become PRICE after UCase, so column k is
        ' locked. An entry that matches no column does nothing.
        For Each p As Object In CollFreeze
            For k As Integer = 0 To DataGridView1.Columns.Count - 1
                If UCase(DataGridView1.Columns(k).Name) = UCase(p) Then
                    Me.SetEveryCellReadOnly(k, True)
                End If
            Next
        Next


        ' Relayed only after freezing, so the parent's property sees the read-only state already
        ' applied to rows and columns.
        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_DATASOURCECHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_DATASOURCECHANGED", New Object() {sender, e})
        End If

    End Sub
    Private Sub DataGridView1_DefaultCellStyleChanged(sender As Object, e As EventArgs) Handles DataGridView1.DefaultCellStyleChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_DEFAULTCELLSTYLECHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_DEFAULTCELLSTYLECHANGED", New Object() {sender, e})
        End If

    End Sub
    ''' <summary>
    ''' e.Row is the new row the grid is preparing. Values the parent writes into its cells through
    ''' the passed e become that row's defaults.
    ''' </summary>
    Private Sub DataGridView1_DefaultValuesNeeded(sender As Object, e As DataGridViewRowEventArgs) Handles DataGridView1.DefaultValuesNeeded

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_DEFAULTVALUESNEEDED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_DEFAULTVALUESNEEDED", New Object() {sender, e})
        End If

    End Sub
    ''' <summary>
    ''' DataGridView1.Name is still read here to build the key while the grid is being disposed.
    ''' </summary>
    Private Sub DataGridView1_Disposed(sender As Object, e As EventArgs) Handles DataGridView1.Disposed

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_DISPOSED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_DISPOSED", New Object() {sender, e})
        End If

    End Sub
    ''' <summary>
    ''' As elsewhere, nothing is relayed unless MyParent exposes the matching _DOCKCHANGED property.
    ''' sender is DataGridView1, and e carries no data.
    ''' </summary>
    Private Sub DataGridView1_DockChanged(sender As Object, e As EventArgs) Handles DataGridView1.DockChanged

        If DynaAccessUtils.HasProperty(MyParent, DataGridView1.Name & "_DOCKCHANGED") Then
            DynaAccessUtils.SetProperty(MyParent, DataGridView1.Name & "_DOCKCHANGED", New Object() {sender, e})
        End If

    End Sub


#End Region


End Class
