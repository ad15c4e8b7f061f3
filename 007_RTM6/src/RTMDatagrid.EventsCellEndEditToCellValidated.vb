' Relays the grid's cell events to the parent object held in MyParent. Each handler builds a
' property name from the grid's name and the event name, asks HasProperty whether the parent has
' it, and only then calls SetProperty with an array of sender and event args. Every event gets two
' chances, tried in this order: a grid-wide name such as "DataGridView1_CELLENTER", then a
' column-specific one with the upper-cased name of the column at lastcol in the middle. Here
' lastcol is written only by the CellLeave handler, so the column part names the column most
' recently left, which need not be the column the event is about. CellLeave also does the grid's
' own work unless SuspendCellLeave is set: it records the cell, commits the edit, forces upper or
' lower case for listed columns and calls RefreshGrid.
Imports First.Commons.Property
Imports Ciloci.Flee
Imports Ciloci.Flee.CalcEngine
Imports System
Imports System.ComponentModel
Imports System.Windows

Partial Public Class RTMDatagrid
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Runs MyLeave first, so anything it does happens before the parent hears of the edit ending.
    ''' The column-specific name below uses lastcol, not e.ColumnIndex. When the edit is ended by
    ''' the CellLeave handler's EndEdit, lastcol has just been set to the cell being left.
    ''' </summary>
    Private Sub DataGridView1_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
        MyLeave()
        Dim columni As DataGridViewColumn = DataGridView1.Columns(e.ColumnIndex)

        ' A parent may define both the grid-wide and the column-specific property. Both then
        ' receive the same {sender, e} array, grid-wide first.
        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLENDEDIT") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLENDEDIT", {sender, e})
        End If
        ' Columns(lastcol) throws if lastcol is not a valid column index. Only the mouse-enter,
        ' mouse-leave and mouse-move handlers catch that, so lastcol must be in range before any
        ' other event fires.
        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLENDEDIT") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLENDEDIT", {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Fires when a cell gains focus. The parent is notified before the read-only check, so it sees
    ''' every enter, including ones into read-only cells.
    ''' </summary>
    Private Sub DataGridView1_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellEnter

        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLENTER") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLENTER", {sender, e})
        End If

        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLENTER") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLENTER", {sender, e})
        End If
        ''Hook for stopping pagedown key into readonly cell
        If Not Me.DataGridView1.ReadOnly And Me.DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly And e.ColumnIndex <> 0 Then
            Timer1.Enabled = True
        End If


    End Sub


    ''' <summary>
    ''' Plain relay with the same two-name scheme. Nothing is read back after SetProperty.
    ''' </summary>
    Private Sub DataGridView1_CellErrorTextChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellErrorTextChanged


        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLERRORTEXTCHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLERRORTEXTCHANGED", {sender, e})
        End If

        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLERRORTEXTCHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLERRORTEXTCHANGED", {sender, e})
        End If



    End Sub

    ''' <summary>
    ''' No value is read back after the calls, so a parent that wants to supply error text can only
    ''' do it by setting e.ErrorText on the args it receives.
    ''' </summary>
    Private Sub DataGridView1_CellErrorTextNeeded(sender As Object, e As DataGridViewCellErrorTextNeededEventArgs) Handles DataGridView1.CellErrorTextNeeded


        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLERRORTEXTNEEDED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLERRORTEXTNEEDED", {sender, e})
        End If

        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLERRORTEXTNEEDED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLERRORTEXTNEEDED", {sender, e})
        End If



    End Sub

    ''' <summary>
    ''' The grid raises this for every cell it formats, often many times per repaint, so both
    ''' HasProperty lookups run on each call. A parent changes the shown value only through e.Value
    ''' and e.FormattingApplied.
    ''' </summary>
    Private Sub DataGridView1_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DataGridView1.CellFormatting


        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLFORMATTING") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLFORMATTING", {sender, e})
        End If

        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLFORMATTING") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLFORMATTING", {sender, e})
        End If


    End Sub

    Public Sub MyLeave()

    End Sub
    ''' <summary>
    ''' Central handler for leaving a cell. It records the cell and commits the edit before anything
    ''' else, because the case conversion and the column-specific names below both depend on lastcol
    ''' and the committed value.
    ''' </summary>
    Private Sub DataGridView1_CellLeave(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellLeave
        ' While SuspendCellLeave is True the whole handler is skipped: position tracking, case
        ' conversion, parent notification and RefreshGrid alike.
        If Not SuspendCellLeave Then

            ' lastcol and lastrow keep the coordinates of the cell being left. Every other handler
            ' here uses lastcol to build its column-specific name.
            lastcol = e.ColumnIndex
            lastrow = e.RowIndex
            lastcell = Me.DataGridView1.Columns(lastcol).Name
            ' Commits any pending edit before the value is read, so the case conversion works on
            ' the text just typed rather than the value from before editing.
            Me.DataGridView1.EndEdit()
            ' Keys in Upper and Lower are the grid name, "§" and the column name, all in upper
            ' case, e.g. "DATAGRIDVIEW1§QTY". Contains checks keys, so entries must be added under
            ' such a key. Both collections must be set before the first cell is left, or this line
            ' throws.
            If Upper.Contains(UCase(Me.DataGridView1.Name & "§" & lastcell)) Then
                Me.DataGridView1.Rows(lastrow).Cells(lastcol).Value = UCase(Me.DataGridView1.Rows(lastrow).Cells(lastcol).Value)
                Me.DataGridView1.Refresh()
            End If
            ' The lower-case check runs after the upper-case one. A column listed in both Upper
            ' and Lower therefore ends up lower case: "Abc" becomes "ABC" and then "abc".
            If Lower.Contains(UCase(Me.DataGridView1.Name & "§" & lastcell)) Then
                Me.DataGridView1.Rows(lastrow).Cells(lastcol).Value = LCase(Me.DataGridView1.Rows(lastrow).Cells(lastcol).Value)
                Me.DataGridView1.Refresh()
            End If

            ' Notifications are sent only while the grid is visible. The position bookkeeping and
            ' case conversion above still happen when it is hidden.
            If Me.DataGridView1.Visible Then
                If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLLEAVE") Then
                    ' Unlike the other relays, the array carries a third element, the name of the
                    ' column just left, so the parent gets it without reading the grid.
                    SetProperty(MyParent, Me.DataGridView1.Name & "_CELLLEAVE", {sender, e, lastcell})
                End If

                If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLLEAVE") Then
                    SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLLEAVE", {sender, e, lastcell})
                End If
            End If
            ' Runs on every leave that is not suppressed, whether or not the grid is visible.
            RefreshGrid()
        End If ' don't refresh for suppressed events
    End Sub

    ''' <summary>
    ''' Same two-name relay. For a click the column part still comes from lastcol, not from
    ''' e.ColumnIndex, so clicking in column "PRICE" after leaving "QTY" targets the
    ''' "_QTY_CELLMOUSECLICK" name.
    ''' </summary>
    Private Sub DataGridView1_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseClick

        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLMOUSECLICK") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLMOUSECLICK", {sender, e})
        End If

        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLMOUSECLICK") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLMOUSECLICK", {sender, e})
        End If

    End Sub

    Private Sub DataGridView1_CellMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseDoubleClick

        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLMOUSEDOUBLECLICK") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLMOUSEDOUBLECLICK", {sender, e})
        End If

        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLMOUSEDOUBLECLICK") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLMOUSEDOUBLECLICK", {sender, e})
        End If

    End Sub

    Private Sub DataGridView1_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseDown

        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLMOUSEDOWN") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLMOUSEDOWN", {sender, e})
        End If

        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLMOUSEDOWN") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLMOUSEDOWN", {sender, e})
        End If

    End Sub

    ''' <summary>
    ''' Mouse enter, leave and move fire continually as the pointer moves. These three handlers wrap
    ''' the relay in a Try with an empty Catch, so any exception, from an out-of-range lastcol or
    ''' from the parent, is dropped silently.
    ''' </summary>
    Private Sub DataGridView1_CellMouseEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellMouseEnter

        Try
            If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLMOUSEENTER") Then
                SetProperty(MyParent, Me.DataGridView1.Name & "_CELLMOUSEENTER", {sender, e})
            End If


            If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLMOUSEENTER") Then
                SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLMOUSEENTER", {sender, e})
            End If

        Catch
        End Try
    End Sub

    Private Sub DataGridView1_CellMouseLeave(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellMouseLeave
        Try


            If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLMOUSELEAVE") Then
                SetProperty(MyParent, Me.DataGridView1.Name & "_CELLMOUSELEAVE", {sender, e})
            End If


            If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLMOUSELEAVE") Then
                SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLMOUSELEAVE", {sender, e})
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The relay runs on every pointer move over a cell. If HasProperty or SetProperty throws, the
    ''' Catch drops it and the next move simply tries again.
    ''' </summary>
    Private Sub DataGridView1_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
        Try
            If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLMOUSEMOVE") Then
                SetProperty(MyParent, Me.DataGridView1.Name & "_CELLMOUSEMOVE", {sender, e})
            End If


            If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLMOUSEMOVE") Then
                SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLMOUSEMOVE", {sender, e})
            End If
        Catch
        End Try
    End Sub

    Private Sub DataGridView1_CellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseUp

        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLMOUSEUP") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLMOUSEUP", {sender, e})
        End If


        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLMOUSEUP") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLMOUSEUP", {sender, e})
        End If

    End Sub

    ''' <summary>
    ''' Raised for every cell painted, header cells included. As with formatting, a parent can only
    ''' affect the painting through e, for example by setting e.Handled.
    ''' </summary>
    Private Sub DataGridView1_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DataGridView1.CellPainting

        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLPAINTING") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLPAINTING", {sender, e})
        End If


        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLPAINTING") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLPAINTING", {sender, e})
        End If

    End Sub

    ''' <summary>
    ''' Raised when an edited value is converted back to the cell's type. A parent takes part only
    ''' by changing e.Value and e.ParsingApplied, since nothing is read back here.
    ''' </summary>
    Private Sub DataGridView1_CellParsing(sender As Object, e As DataGridViewCellParsingEventArgs) Handles DataGridView1.CellParsing


        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLPARSING") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLPARSING", {sender, e})
        End If

        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLPARSING") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLPARSING", {sender, e})
        End If

    End Sub

    Private Sub DataGridView1_CellStateChanged(sender As Object, e As DataGridViewCellStateChangedEventArgs) Handles DataGridView1.CellStateChanged


        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLSTATECHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLSTATECHANGED", {sender, e})
        End If
        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLSTATECHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLSTATECHANGED", {sender, e})
        End If


    End Sub

    Private Sub DataGridView1_CellStyleChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellStyleChanged

        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLSTYLECHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLSTYLECHANGED", {sender, e})
        End If

        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLSTYLECHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLSTYLECHANGED", {sender, e})
        End If


    End Sub

    Private Sub DataGridView1_CellStyleContentChanged(sender As Object, e As DataGridViewCellStyleContentChangedEventArgs) Handles DataGridView1.CellStyleContentChanged

        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLSTYLECONTENTCHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLSTYLECONTENTCHANGED", {sender, e})
        End If
        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLSTYLECONTENTCHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLSTYLECONTENTCHANGED", {sender, e})
        End If


    End Sub

    Private Sub DataGridView1_CellToolTipTextChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellToolTipTextChanged

        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLTOOLTIPTEXTCHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLTOOLTIPTEXTCHANGED", {sender, e})
        End If

        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLTOOLTIPTEXTCHANGED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLTOOLTIPTEXTCHANGED", {sender, e})
        End If


    End Sub

    ''' <summary>
    ''' Nothing is read back after SetProperty, so a tooltip can only come from the parent setting
    ''' e.ToolTipText.
    ''' </summary>
    Private Sub DataGridView1_CellToolTipTextNeeded(sender As Object, e As DataGridViewCellToolTipTextNeededEventArgs) Handles DataGridView1.CellToolTipTextNeeded
        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLTOOLTIPTEXTNEEDED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLTOOLTIPTEXTNEEDED", {sender, e})
        End If

        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLTOOLTIPTEXTNEEDED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLTOOLTIPTEXTNEEDED", {sender, e})
        End If


    End Sub

    ''' <summary>
    ''' Fires after a cell has been validated on leaving. Like every handler here except CellLeave,
    ''' it passes only sender and e.
    ''' </summary>
    Private Sub DataGridView1_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellValidated


        If HasProperty(MyParent, Me.DataGridView1.Name & "_CELLVALIDATED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_CELLVALIDATED", {sender, e})
        End If

        If HasProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLVALIDATED") Then
            SetProperty(MyParent, Me.DataGridView1.Name & "_" & UCase(Me.DataGridView1.Columns(lastcol).Name) & "_CELLVALIDATED", {sender, e})
        End If


    End Sub

End Class
