' Rebinds the inner DataGridView to a data source, counts its items and reapplies column settings
' from collCells; it also forwards the grid's events to the owning object by property name. Each
' forwarder builds a name from the grid name (case kept) plus an upper-case event suffix, checks
' it with HasProperty on MyParent, and only then calls SetProperty with a two-element array of
' sender and event args. Handlers for events whose names begin with Cell also raise a
' column-specific name built from the column at index lastcol. MyParent is assigned in the Load
' handler, so forwarding and ReColumns depend on Load having run first.
Imports System.ComponentModel
Imports RTM6.ClsFormProcessor
Imports First.Commons.Property.DynaAccessUtils

Partial Public Class RTMDatagrid
    Inherits System.Windows.Forms.UserControl

    'Collection holding all the attributes of the grid cells
    'Used as a Field Value or Property.

    Public Function ReColumns(ByVal ds As Object) As Integer
        ' Stays 0 when no branch below can find a count, so a caller cannot tell an empty source
        ' from an uncountable one.
        Dim itemCount = 0
        ' A Nothing argument means rebind whatever the grid already shows.
        If IsNothing(ds) Then ds = DataGridView1.DataSource
        ' And does not short-circuit, so MyParent.MyParent and its fill-name collection are read
        ' even when ds is set. The -1 return comes before the grid is hidden, so its visibility is
        ' untouched on that path.
        If (IsNothing(ds) And Not MyParent.MyParent.MyFillNameCollection.Contains(UCase(DataGridView1.Name))) Then Return -1
        ' Kept hidden while the source and columns change; shown again just before the normal
        ' return.
        DataGridView1.Visible = False
        If ds Is Nothing Then
            ' A DataSet stored in the fill collection is reduced to its first table, which then
            ' goes through the non-DataSet branch below.
            If TypeOf (MyParent.MyParent.myFillCollection(UCase(DataGridView1.Name))) Is DataSet Then
                ds = MyParent.MyParent.myFillCollection(UCase(DataGridView1.Name)).tables(0)
                itemCount = ds.rows.count
            End If
            ' An array entry is bound as it is. An entry of any other type leaves ds as Nothing,
            ' so the grid's DataSource is cleared below.
            If TypeOf (MyParent.MyParent.myFillCollection(UCase(DataGridView1.Name))) Is Array Then
                ds = MyParent.MyParent.myFillCollection(UCase(DataGridView1.Name))
                itemCount = ds.length
            End If
        End If

        ' Only a DataSet passed in by the caller reaches this branch, since the fill-collection
        ' DataSet was already reduced to a table.
        If TypeOf (ds) Is DataSet Then
            DataGridView1.DataSource = ds.tables(0)
            itemCount = ds.tables(0).rows.count
        Else
            DataGridView1.DataSource = ds
            Try
                ' This needs Length for arrays or Count for lists. A DataTable has neither, so its
                ' row count is read instead.
                itemCount = ds.length
            Catch ex As Exception
                ' Falls back to Count for lists. If that also fails and ds is not a DataTable,
                ' itemCount keeps the value set at 20 or 24, or 0.
                Try
                    itemCount = ds.count
                Catch exx As Exception
                    If TypeOf (ds) Is DataTable Then itemCount = ds.rows.count
                End Try
            End Try
        End If
        ' Each FieldAttributes entry is matched to a column by the key grid name, "§", column
        ' name, compared in upper case. Example: grid dgvOrders with column Qty matches a field
        ' named DGVORDERS§QTY.
        If collCells.Count > 0 Then
            For Each fld As FieldAttributes In collCells
                'Set appearance stuff
                For nn = 0 To (DataGridView1.Columns.Count - 1)
                    If UCase(DataGridView1.Name & "§" & DataGridView1.Columns(nn).Name) = UCase(fld.Name) Then
                        Dim column As Object = DataGridView1.Columns(nn)
                        DataGridView1.Columns(nn).HeaderText = fld.Text
                        ' Read-only is only ever switched on here, never back off.
                        If fld.IsReadOnly Or fld.IsDisabled Then
                            DataGridView1.Columns(nn).ReadOnly = True
                        End If
                        ' column is late-bound, so MaxInputLength is set only where the column type
                        ' has it.
                        If TypeOf (column) Is DataGridViewTextBoxColumn Then column.MaxInputLength = fld.MaxLength
                        ' A width of 0 or less leaves the column's current width.
                        If fld.Width > 0 Then column.Width = fld.Width
                        ' Columns are only ever hidden here; a visible field does not re-show a
                        ' hidden column.
                        If fld.IsVisible = False Then column.Visible = False
                        ' An empty Format skips SetColumnFormat, so the column keeps its existing
                        ' format.
                        If (fld.Format <> "") Then SetColumnFormat(nn, fld.Format)
                        If TypeOf (column) Is DataGridViewTextBoxColumn Then
                            ' Contains values 1 and 3 right-align; every other value, 2 included,
                            ' left-aligns.
                            If fld.Contains = 1 Or fld.Contains = 3 Then
                                column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            Else
                                column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                            End If
                            ' With DataSourceNullValue set, a cell the user clears writes
                            ' DEFAULT_DATE back to the source instead of a null.
                            If fld.Contains = 2 Then CType(column, DataGridViewTextBoxColumn).DefaultCellStyle.DataSourceNullValue = DEFAULT_DATE
                        End If
                        ' Only the first matching column is configured; the loop then moves on to
                        ' the next field.
                        Exit For
                    End If
                Next nn
            Next
        End If
        DataGridView1.Visible = True
        ' Returns the item count, or 0 when no count could be read. -1 comes only from the early
        ' return.
        Return itemCount
    End Function

    Public Function CancelEdit()
        ' No return type is declared, so the grid's Boolean result is returned as Object.
        Return DataGridView1.CancelEdit
    End Function

    Public Sub Ref_Edit()
        DataGridView1.RefreshEdit()
    End Sub

    Public Sub ForceFirstSelected()
        ' Rows.Count includes the new-row placeholder when adding rows is allowed, so this can
        ' also run on a grid with no data rows.
        If DataGridView1.Rows.Count > 0 Then Set_Selected_Index("TO", {0})
    End Sub

    Public Sub Clear_Selection()
        DataGridView1.ClearSelection()

    End Sub

    Private Sub RTMDatagrid_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' ParentForm is late-bound, so the host form must expose MyParent. A control with no
        ' parent form fails here.
        Dim o As Object = Me.ParentForm
        MyParent = o.MyParent

        ' A source bound before load is kept; only an unbound grid is refreshed, after MyParent is
        ' set.
        If IsNothing(DataGridView1.DataSource) Then RefreshDataSource(Nothing)
    End Sub

    Private Sub DataGridView1_AllowUserToAddRowsChanged(sender As Object, e As EventArgs) Handles DataGridView1.AllowUserToAddRowsChanged
        ' The owner subscribes by exposing a property named like
        ' dgvOrders_ALLOWUSERTOADDROWSCHANGED; without it the event is simply dropped.
        If HasProperty(MyParent, DataGridView1.Name & "_ALLOWUSERTOADDROWSCHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_ALLOWUSERTOADDROWSCHANGED", {sender, e})
    End Sub

    Private Sub DataGridView1_AllowUserToDeleteRowsChanged(sender As Object, e As EventArgs) Handles DataGridView1.AllowUserToDeleteRowsChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ALLOWUSERTODELETEROWSCHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_ALLOWUSERTODELETEROWSCHANGED", {sender, e})
    End Sub

    Private Sub DataGridView1_AllowUserToOrderColumnsChanged(sender As Object, e As EventArgs) Handles DataGridView1.AllowUserToOrderColumnsChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ALLOWUSERTOORDERCOLUMNSCHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_ALLOWUSERTOORDERCOLUMNSCHANGED", {sender, e})
    End Sub

    Private Sub DataGridView1_AllowUserToResizeColumnsChanged(sender As Object, e As EventArgs) Handles DataGridView1.AllowUserToResizeColumnsChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ALLOWUSERTORESIZECOLUMNSCHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_ALLOWUSERTORESIZECOLUMNSCHANGED", {sender, e})
    End Sub

    Private Sub DataGridView1_AllowUserToResizeRowsChanged(sender As Object, e As EventArgs) Handles DataGridView1.AllowUserToResizeRowsChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ALLOWUSERTORESIZEROWSCHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_ALLOWUSERTORESIZEROWSCHANGED", {sender, e})
    End Sub

    Private Sub DataGridView1_AlternatingRowsDefaultCellStyleChanged(sender As Object, e As EventArgs) Handles DataGridView1.AlternatingRowsDefaultCellStyleChanged
        If HasProperty(MyParent, DataGridView1.Name & "_ALTERNATINGROWSDEFAULTCELLSTYLECHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_ALTERNATINGROWSDEFAULTCELLSTYLECHANGED", {sender, e})
    End Sub

    Private Sub DataGridView1_AutoGenerateColumnsChanged(sender As Object, e As EventArgs) Handles DataGridView1.AutoGenerateColumnsChanged
        If HasProperty(MyParent, DataGridView1.Name & "_AUTOGENERATECOLUMNSCHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_AUTOGENERATECOLUMNSCHANGED", {sender, e})
    End Sub

    Private Sub DataGridView1_AutoSizeColumnModeChanged(sender As Object, e As DataGridViewAutoSizeColumnModeEventArgs) Handles DataGridView1.AutoSizeColumnModeChanged
        ' The suffix here is AUTOSIZECOLUMNMODESCHANGED, with an S the event name lacks, so the
        ' owner's property must use this exact spelling.
        If HasProperty(MyParent, DataGridView1.Name & "_AUTOSIZECOLUMNMODESCHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_AUTOSIZECOLUMNMODESCHANGED", {sender, e})
    End Sub

    Private Sub DataGridView1_AutoSizeColumnsModeChanged(sender As Object, e As DataGridViewAutoSizeColumnsModeEventArgs) Handles DataGridView1.AutoSizeColumnsModeChanged
        ' Me.MyParent is the same field that the check reads.
        If HasProperty(MyParent, DataGridView1.Name & "_AUTOSIZECOLUMNSMODESCHANGED") _
        Then SetProperty(Me.MyParent, DataGridView1.Name & "_AUTOSIZECOLUMNSMODESCHANGED", {sender, e})
    End Sub

    Private Sub DataGridView1_AutoSizeRowsModeChanged(sender As Object, e As DataGridViewAutoSizeModeEventArgs) Handles DataGridView1.AutoSizeRowsModeChanged
        If HasProperty(MyParent, DataGridView1.Name & "_AUTOSIZEROWSMODECHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_AUTOSIZEROWSMODECHANGED", {sender, e})
    End Sub

    Private Sub DataGridView1_BackgroundColorChanged(sender As Object, e As EventArgs) Handles DataGridView1.BackgroundColorChanged
        If HasProperty(MyParent, DataGridView1.Name & "_BACKGROUNDCOLORCHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_BACKGROUNDCOLORCHANGED", {sender, e})
    End Sub

    Private Sub DataGridView1_BindingContextChanged(sender As Object, e As EventArgs) Handles DataGridView1.BindingContextChanged
        If HasProperty(MyParent, DataGridView1.Name & "_BINDINGCONTEXTCHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_BINDINGCONTEXTCHANGED", {sender, e})
    End Sub

    Private Sub DataGridView1_BorderStyleChanged(sender As Object, e As EventArgs) Handles DataGridView1.BorderStyleChanged
        If HasProperty(MyParent, DataGridView1.Name & "_BORDERSTYLECHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_BORDERSTYLECHANGED", {sender, e})
    End Sub

    ''' <summary>
    ''' The owner receives the QuestionEventArgs itself, so any Response it sets reaches the grid.
    ''' </summary>
    Private Sub DataGridView1_CancelRowEdit(sender As Object, e As QuestionEventArgs) Handles DataGridView1.CancelRowEdit
        If HasProperty(MyParent, DataGridView1.Name & "_CANCELROWEDIT") _
        Then SetProperty(MyParent, DataGridView1.Name & "_CANCELROWEDIT", {sender, e})
    End Sub

    Private Sub DataGridView1_CausesValidationChanged(sender As Object, e As EventArgs) Handles DataGridView1.CausesValidationChanged
        If HasProperty(MyParent, DataGridView1.Name & "_CAUSESVALIDATIONCHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_CAUSESVALIDATIONCHANGED", {sender, e})
    End Sub

    Private Sub DataGridView1_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles DataGridView1.CellBeginEdit
        If HasProperty(MyParent, DataGridView1.Name & "_CELLBEGINEDIT") _
        Then SetProperty(MyParent, DataGridView1.Name & "_CELLBEGINEDIT", {sender, e})
        ' The column part comes from lastcol, not from e.ColumnIndex. Example: grid dgvOrders with
        ' lastcol on column qty raises dgvOrders_QTY_CELLBEGINEDIT.
        If HasProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLBEGINEDIT") _
        Then SetProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLBEGINEDIT", {sender, e})
    End Sub

    Private Sub DataGridView1_CellBorderStyleChanged(sender As Object, e As EventArgs) Handles DataGridView1.CellBorderStyleChanged
        If HasProperty(MyParent, DataGridView1.Name & "_CELLBORDERSTYLECHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_CELLBORDERSTYLECHANGED", {sender, e})
        ' This event is not tied to one cell, yet the column-specific name still uses whichever
        ' column lastcol holds.
        If HasProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLBORDERSTYLECHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLBORDERSTYLECHANGED", {sender, e})
    End Sub

    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        If HasProperty(MyParent, DataGridView1.Name & "_CELLCLICK") _
        Then SetProperty(MyParent, DataGridView1.Name & "_CELLCLICK", {sender, e})
        If HasProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLCLICK") _
        Then SetProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLCLICK", {sender, e})
    End Sub

    Private Sub DataGridView1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick


        'TO WORK WITH CHECKBOXCOLUMNS
        If TypeOf (DataGridView1.Columns(e.ColumnIndex)) Is DataGridViewCheckBoxColumn Then
            ' Commits the checkbox change at once, so the cell value is already updated when the
            ' owner is notified; otherwise it would change only when the cell loses focus.
            DataGridView1.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
        If HasProperty(MyParent, DataGridView1.Name & "_CELLCONTENTCLICK") _
        Then SetProperty(MyParent, DataGridView1.Name & "_CELLCONTENTCLICK", {sender, e})
        If HasProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLCONTENTCLICK") _
        Then SetProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLCONTENTCLICK", {sender, e})
    End Sub

    Private Sub DataGridView1_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentDoubleClick
        If HasProperty(MyParent, DataGridView1.Name & "_CELLCONTENTDOUBLECLICK") _
        Then SetProperty(MyParent, DataGridView1.Name & "_CELLCONTENTDOUBLECLICK", {sender, e})
        If HasProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLCONTENTDOUBLECLICK") _
         Then SetProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLCONTENTDOUBLECLICK", {sender, e})
    End Sub

    Private Sub DataGridView1_CellContextMenuStripChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContextMenuStripChanged
        If HasProperty(MyParent, DataGridView1.Name & "_CELLCONTEXTMENUSTRIPCHANGED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_CELLCONTEXTMENUSTRIPCHANGED", {sender, e})
        If HasProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLCONTEXTMENUSTRIPCHANGED") _
          Then SetProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLCONTEXTMENUSTRIPCHANGED", {sender, e})
    End Sub

    ''' <summary>
    ''' The owner can assign e.ContextMenuStrip through the forwarded args to choose the menu shown
    ''' for the cell.
    ''' </summary>
    Private Sub DataGridView1_CellContextMenuStripNeeded(sender As Object, e As DataGridViewCellContextMenuStripNeededEventArgs) Handles DataGridView1.CellContextMenuStripNeeded
        If HasProperty(MyParent, DataGridView1.Name & "_CELLCONTEXTMENUSTRIPNEEDED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_CELLCONTEXTMENUSTRIPNEEDED", {sender, e})
        If HasProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLCONTEXTMENUSTRIPNEEDED") _
        Then SetProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLCONTEXTMENUSTRIPNEEDED", {sender, e})
    End Sub

    Private Sub DataGridView1_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        ' Neither the general nor the column-specific handler runs on an empty grid.
        If DataGridView1.RowCount = 0 Then Exit Sub
        If HasProperty(MyParent, DataGridView1.Name & "_CELLDOUBLECLICK") _
        Then SetProperty(MyParent, DataGridView1.Name & "_CELLDOUBLECLICK", {sender, e})
        If HasProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLDOUBLECLICK") _
         Then SetProperty(MyParent, DataGridView1.Name & "_" & UCase(DataGridView1.Columns(lastcol).Name) & "_CELLDOUBLECLICK", {sender, e})
    End Sub

End Class
