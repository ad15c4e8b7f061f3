' Wraps a WinForms DataGridView in a user control that a parent object drives by row index and
' column name or index. Callers select rows, read cell values, colour rows and lock cells. Freeze
' rules and row-enter notifications call back into MyParent through DynaAccessUtils property
' lookups. The in_refresh, SuspendRowEnter and disableautorowenter flags are shared state that
' other event code can read to tell a programmatic refresh or rebind from user action.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.ComponentModel
Imports First.Commons.Property
Imports SharedInterface.DataGridCollection
Imports SharedInterface.AgeCollection

Partial Public Class RTMDatagrid
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    ''' <summary>
    ''' Kept with WithEvents so editing-control events for text cells can be handled in this class.
    ''' </summary>
    Private WithEvents TextGridEditController As New DataGridViewTextBoxEditingControl
    Public IdObject As Integer = 0
    Public MyParent As Object
    Public Comment As String = ""
    Public ImageFile As String = ""
    ''' <summary>
    ''' Row and column of the last cell visited, kept as shared state for event handlers.
    ''' </summary>
    Public collCells As New Collection
    Public lastrow As Integer = 0
    Public lastcol As Integer = 0
    Public lastcell As String = ""
    ''' <summary>
    ''' True only while RefreshGrid or RefreshAllGrid is running.
    ''' </summary>
    Public in_refresh As Boolean = False
    Public SuspendRowEnter As Boolean = False
    Public SuspendCellLeave As Boolean = False
    ''' <summary>
    ''' Either flag being True stops RefreshDataSource from sending the row-enter notification after
    ''' rebinding.
    ''' </summary>
    Public disableautorowenter As Boolean = False
    ''' <summary>
    ''' Parallel 1-based collections: item n of CollFreeze is a column name, and item n of
    ''' CollFreezeIf is the condition name checked for that column.
    ''' </summary>
    Public CollFreeze As Collection = New Collection
    Public CollFreezeIf As Collection = New Collection
    ''' <summary>
    ''' Row index being examined while SetEveryCellReadOnly queries the parent's freeze condition,
    ''' or -1 before any such pass.
    ''' </summary>
    Public FreezeRow As Integer = -1
    Public FreezeRowFunct As String = ""
    Public Upper As Collection = New Collection
    Public Lower As Collection = New Collection
    Public MinimumHeight As Integer = 0
    Public AutoFocus As Boolean = True

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The grid fills the control at the origin. MinimumHeight is applied to the row template only
    ''' when positive, so it affects rows created afterwards.
    ''' </summary>
    Public Sub Initialize(myWidth As Integer, myHeight As Integer)
        Me.DataGridView1.Top = 0
        Me.DataGridView1.Left = 0
        Me.DataGridView1.Width = myWidth
        Me.DataGridView1.Height = myHeight
        Me.Width = myWidth
        Me.Height = myHeight
        If Me.MinimumHeight > 0 Then Me.DataGridView1.RowTemplate.MinimumHeight = Me.MinimumHeight
    End Sub

    Public Sub FocusField()
        Me.DataGridView1.Focus()
    End Sub

    Public Sub SetSuspendRowEnter(ByVal sino As Boolean)
        Me.SuspendRowEnter = sino
    End Sub
    Public Sub SetSuspendCellLeave(ByVal sino As Boolean)
        Me.SuspendCellLeave = sino
    End Sub

    Public Sub SetBackGroundColor(ByVal Colore As Color)
        Me.DataGridView1.BackgroundColor = Colore
    End Sub

    Public Sub SetEveryCellRowReadOnly(ByVal riga As Object, ByVal SiNo As Boolean)
        For i = 0 To Me.DataGridView1.Columns.Count - 1
            SetCellReadOnly(riga, i, SiNo)
        Next
    End Sub

    ''' <summary>
    ''' Column names are compared without case, and an entry only counts as frozen when its
    ''' condition name is non-empty. For a frozen column, a row is left unchanged when the parent
    ''' has the property named grid name + "_" + condition name in upper case and that property
    ''' reads False.
    ''' </summary>
    Public Sub SetEveryCellReadOnly(ByVal colonna As Object, ByVal SiNo As Boolean)
        Dim j As Integer = 0
        Dim freezeit As Boolean = False
        For Each item In Me.CollFreeze
            ' j is incremented before the compare, so on Exit For it is the matching item's
            ' 1-based index in CollFreezeIf.
            j += 1
            If UCase(Me.DataGridView1.Columns(colonna).Name) = UCase(item) Then
                If Me.CollFreezeIf(j) <> "" Then
                    freezeit = True
                    Exit For
                End If
            End If
        Next
        For i = 0 To Me.DataGridView1.Rows.Count - 1
            Me.FreezeRow = i
            If freezeit AndAlso DynaAccessUtils.HasProperty(Me.MyParent, Me.DataGridView1.Name & "_" & UCase(Me.CollFreezeIf(j))) AndAlso DynaAccessUtils.GetProperty(Me.MyParent, Me.DataGridView1.Name & "_" & UCase(Me.CollFreezeIf(j))) = False Then
            Else
                SetCellReadOnly(i, colonna, SiNo)
            End If
        Next
    End Sub
    Public Sub SetColumnFormat(ByVal colonna As Object, ByVal myFormat As String)
        Me.DataGridView1.Columns(colonna).DefaultCellStyle.Format = myFormat
    End Sub

    Public Sub SetCellReadOnly(ByVal riga As Integer, ByVal colonna As Object, ByVal SiNo As Boolean)
        Me.DataGridView1.Rows(riga).Cells(colonna).ReadOnly = SiNo
    End Sub

    ''' <summary>
    ''' The first selected row wins over the current cell's row.
    ''' </summary>
    Public Function Get_SelectedIndex() As Integer
        ' The result is -1 when there is neither a selected row nor a current cell.
        Dim selectedRow As Integer = -1
        If Me.DataGridView1.SelectedRows.Count > 0 Then
            selectedRow = Me.DataGridView1.SelectedRows(0).Index
        Else
            If selectedRow = -1 And Not IsNothing(Me.DataGridView1.CurrentCell) Then
                selectedRow = Me.DataGridView1.CurrentCell.RowIndex
            End If
        End If
        Return selectedRow
    End Function
    Public Function Get_Item(ByVal qualeidx As Integer, ByVal nomecolonna As String) As Object
        Return Me.DataGridView1.Rows(qualeidx).Cells(nomecolonna).Value
    End Function
    ''' <summary>
    ''' Returns Nothing when there is no selected row and no current cell.
    ''' </summary>
    Public Function Get_SelectedItem(ByVal nomecolonna As String) As Object
        Dim myresult As Object = Nothing
        If Me.DataGridView1.SelectedRows.Count > 0 Then
            myresult = Me.DataGridView1.SelectedRows(0).Cells(nomecolonna).Value
        ElseIf IsNothing(myresult) And Not IsNothing(Me.DataGridView1.CurrentCell) Then
            myresult = Me.DataGridView1.Rows(Me.DataGridView1.CurrentCell.RowIndex).Cells(nomecolonna).Value
        End If
        Return myresult
    End Function
    ''' <summary>
    ''' Returns -1 for an empty grid or an unrecognised option; otherwise it returns
    ''' Get_SelectedIndex after the move. For "TO", args(0) is a row index read through Val: with 5
    ''' rows, "3" moves to row 3, while "7" moves nothing.
    ''' </summary>
    Public Function Set_Selected_Index(ByVal opzione As String, args As Object) As Integer
        Dim selectedRow As Integer = -1
        If Me.DataGridView1.Rows.Count = 0 Then
            selectedRow = -1
            Return selectedRow
        End If

        Select Case UCase(opzione)
            Case "TO"

                ' Ends any open edit first so the pending value is committed before the current
                ' cell changes.
                Me.DataGridView1.EndEdit()
                '++ gestione salto alla 0a riga
                If Val(args(0)) >= 0 AndAlso (Me.DataGridView1.Rows.Count - 1 >= Val(args(0))) Then

                    Me.DataGridView1.Rows(Val(args(0))).Selected = True
                    Me.DataGridView1.FirstDisplayedScrollingRowIndex = Val(args(0))
                    ' The current cell becomes the leftmost visible column of the target row,
                    ' because hidden cells cannot be current.
                    For i As Integer = 0 To Me.DataGridView1.ColumnCount - 1
                        If Me.DataGridView1.Columns(i).Visible Then
                            Me.DataGridView1.CurrentCell = Me.DataGridView1.Rows(Val(args(0))).Cells(i)
                            Exit For
                        End If
                    Next

                End If
                selectedRow = Get_SelectedIndex()
                Exit Select

            ' args(0) names the column and args(1) is the value to match; only the first equal row
            ' is chosen, and no match leaves the position unchanged.
            Case "WHERE"

                Me.DataGridView1.EndEdit()
                For i As Integer = 0 To Me.DataGridView1.Rows.Count - 1
                    If Me.DataGridView1.Rows(i).Cells(args(0)).value = args(1) Then

                        Me.DataGridView1.FirstDisplayedScrollingRowIndex = i

                        Me.DataGridView1.Rows(i).Selected = True

                        For k As Integer = 0 To Me.DataGridView1.ColumnCount - 1
                            If Me.DataGridView1.Columns(k).Visible Then
                                Me.DataGridView1.CurrentCell = Me.DataGridView1.Rows(i).Cells(k)
                                Exit For
                            End If
                        Next
                        Exit For
                    End If

                Next
                selectedRow = Get_SelectedIndex()
        End Select

        Return selectedRow

    End Function

    Public Function GetCurrentCell() As Object
        Return Me.DataGridView1.CurrentCell
    End Function
    Public Function GetCurrentCellName() As Object
        Return Me.DataGridView1.Columns(Me.DataGridView1.CurrentCell.ColumnIndex).Name
    End Function

    Public Sub SetCell(ByVal riga As Integer, ByVal colonna As Integer)
        Me.DataGridView1.CurrentCell = Me.DataGridView1.Rows(riga).Cells(colonna)
    End Sub

    ''' <summary>
    ''' Keeps the row from Get_SelectedIndex, so a selected row or a current cell is required.
    ''' </summary>
    Public Sub SetColumn(ByVal colonna As String)
        Me.SetCell(Me.Get_SelectedIndex(), Me.DataGridView1.Columns(colonna).Index)
    End Sub

    Public Sub SetColumn(ByVal colonna As Integer)
        Me.SetCell(Me.Get_SelectedIndex(), colonna)
    End Sub

    ''' <summary>
    ''' Failures are shown to the user in a message box and are not rethrown to the caller.
    ''' </summary>
    Public Sub RemoveRow(ByVal quale As Integer)
        Try
            Me.DataGridView1.Rows.RemoveAt(quale)
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        End Try
    End Sub

    Public Function RowsCount() As Integer
        Return Me.DataGridView1.Rows.Count
    End Function

    ''' <summary>
    ''' Redraws only the current row, so CurrentRow must be set. In an editable grid it then reopens
    ''' the editor so the editing control shows the cell's new value.
    ''' </summary>
    Public Sub RefreshGrid()
        Me.in_refresh = True
        Me.DataGridView1.InvalidateRow(Me.DataGridView1.CurrentRow.Index)
        Me.DataGridView1.Update()
        If Not Me.DataGridView1.ReadOnly Then
            Me.DataGridView1.BeginEdit(True)
            ' A check-box cell edits with no editing control, which Mono's RefreshEdit requires.
            If Not IsNothing(Me.DataGridView1.EditingControl) Then Me.DataGridView1.RefreshEdit()
        End If
        Me.in_refresh = False
    End Sub
    Public Sub RefreshAllGrid()
        Me.in_refresh = True
        For Each riga As DataGridViewRow In Me.DataGridView1.Rows
            Me.DataGridView1.InvalidateRow(riga.Index)
        Next
        If Not IsNothing(Me.DataGridView1.CurrentRow) Then Me.DataGridView1.InvalidateRow(Me.DataGridView1.CurrentRow.Index)
        Me.DataGridView1.Update()
        Me.in_refresh = False
    End Sub

    ''' <summary>
    ''' CommitEdit pushes the editor's value into the cell before EndEdit closes the editor.
    ''' </summary>
    Public Sub End_Edit()
        Me.DataGridView1.CommitEdit(DataGridViewDataErrorContexts.Commit)
        Me.DataGridView1.EndEdit()
    End Sub

    Public Sub UpdateCell(ByVal riga As Integer, ByVal colonna As Integer)
        Me.DataGridView1.UpdateCellValue(colonna, riga)
    End Sub

    ''' <summary>
    ''' righe is any enumerable of row indices read through Val; indices at or past the row count
    ''' are skipped. With 5 rows, {0, 7} colours only row 0.
    ''' </summary>
    Public Sub RowBackColor(ByVal colore As Color, ByVal righe As Object)
        For Each riga In righe
            If Val(riga) < Me.DataGridView1.Rows.Count Then
                For i As Integer = 0 To Me.DataGridView1.ColumnCount - 1
                    Me.DataGridView1.Rows(Val(riga)).Cells(i).Style.BackColor = colore
                Next
            End If
        Next

    End Sub
    Public Sub RowForeColor(ByVal colore As Color, ByVal righe As Object)
        For Each riga In righe
            If Val(riga) < Me.DataGridView1.Rows.Count Then
                For i As Integer = 0 To Me.DataGridView1.ColumnCount - 1
                    Me.DataGridView1.Rows(Val(riga)).Cells(i).Style.ForeColor = colore
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' With no parent set, the late-bound assignment first points MyParent at this control, then
    ''' sets this control's MyParent to the hosting form. So MyParent ends up as ParentForm.
    ''' </summary>
    Public Sub RefreshDataSource(Optional ByVal ds As Object = Nothing)
        If IsNothing(Me.MyParent) Then
            Me.MyParent = Me
            Me.MyParent.MyParent = Me.ParentForm
        End If
        ' The binding is cleared before ReColumns and ReplaceDataGrid run; passing no ds leaves
        ' the grid unbound.
        Me.DataGridView1.DataSource = Nothing
        If Not IsNothing(ds) Then
            Me.ReColumns(ds)

            ' Lets pending window messages run between the column rebuild and the grid
            ' replacement.
            Application.DoEvents()


            Me.ReplaceDataGrid(Me.DataGridView1)
            Me.DataGridView1.ResumeLayout()

            Application.DoEvents()
            ' After a rebind, the parent is notified once through its grid name + "_ROWENTER"
            ' member with a two-element empty argument array, unless row entry is suspended or
            ' disabled.
            If Not IsNothing(Me.DataGridView1.DataSource) And Me.disableautorowenter = False And Me.SuspendRowEnter = False Then
                If DynaAccessUtils.HasProperty(Me.MyParent, Me.DataGridView1.Name & "_ROWENTER") Then
                    DynaAccessUtils.SetProperty(Me.MyParent, Me.DataGridView1.Name & "_ROWENTER", New Object(1) {})
                End If
            End If
        End If
    End Sub
End Class
