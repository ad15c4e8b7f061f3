' Keeps the grid's cursor off read-only cells and tidies cell values for display. When the current
' cell is read-only, cercaprimalibera steps cell by cell, wrapping across rows, to the nearest
' editable, unfrozen, visible cell. The field lastcol decides the direction of that search, and
' in_refresh suppresses it. drgrid, reached through ReplaceDataGrid only when DataGridView1 has no
' data source, blanks DEFAULT_DATE values and trims strings in the grid passed in.
Imports SharedInterface
Imports System.Data.SqlClient

Partial Public Class RTMDatagrid
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Exits during a refresh, with no current cell, or when the whole grid is read-only. An
    ''' editable current cell is also left where it is.
    ''' </summary>
    Public Sub cercaprimalibera(ByVal rowcurr As Integer, ByVal colcurr As Integer)
        If in_refresh Then Exit Sub
        If IsNothing(DataGridView1.CurrentCell) Then Exit Sub
        If DataGridView1.ReadOnly Then Exit Sub
        Dim newcol As Integer = 0
        Dim newrow As Integer = rowcurr
        Dim dir As Integer = 0
        If DataGridView1.Rows(rowcurr).Cells(colcurr).ReadOnly = True Then
            ' A column past lastcol makes the scan run forward (right, then down). Otherwise it
            ' runs backward (left, then up).
            If colcurr > lastcol Then
                dir = 0
            Else
                dir = 1
            End If
            Dim cont As Integer = 0
            Do
                If dir = 0 Then
                    cont = cont + 1
                    newcol = colcurr + cont
                    ' Example with four columns and colcurr 2: the steps reach column 3, then
                    ' column 4, which wraps to column 0 of the next row and is tested in the same
                    ' pass.
                    If newcol > DataGridView1.ColumnCount - 1 Then
                        newrow = newrow + 1
                        newcol = 0
                        ' The next step goes on from column 1 of the new row.
                        cont = -colcurr
                    End If
                    ' Past the last row, the scan stops on column 0 of the last row without
                    ' finding an editable cell.
                    If newrow > DataGridView1.Rows.Count - 1 Then
                        newrow = DataGridView1.Rows.Count - 1
                        Exit Do
                    End If
                    If DataGridView1.Rows(newrow).Cells(newcol).ReadOnly = False And DataGridView1.Rows(newrow).Cells(newcol).Frozen = False And DataGridView1.Rows(newrow).Cells(newcol).Visible = True Then Exit Do
                ElseIf dir = 1 Then
                    cont = cont - 1
                    newcol = colcurr + cont
                    ' Wrapping backward lands on the last column of the previous row, which is
                    ' tested in this same pass.
                    If newcol < 0 Then
                        newrow = newrow - 1
                        newcol = DataGridView1.ColumnCount - 1
                        ' The next step goes on from the column before the last of the new row.
                        cont = newcol - colcurr
                    End If
                    If newrow < 0 Then
                        newrow = 0
                        Exit Do
                    End If
                    If DataGridView1.Rows(newrow).Cells(newcol).ReadOnly = False And DataGridView1.Rows(newrow).Cells(newcol).Frozen = False And DataGridView1.Rows(newrow).Cells(newcol).Visible = True Then Exit Do
                End If
            Loop
            ' The cursor moves only to a visible cell, and after an edge stop that cell may still
            ' be read-only.
            If DataGridView1.Rows(newrow).Cells(newcol).Visible = True Then
                DataGridView1.CurrentCell = DataGridView1.Rows(newrow).Cells(newcol)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Leaves the scroll position unchanged when no column is visible.
    ''' </summary>
    Public Sub FirstColumnVisible()
        For I As Integer = 0 To DataGridView1.ColumnCount - 1 Step 1
            If DataGridView1.Columns(I).Visible = True Then
                DataGridView1.FirstDisplayedScrollingColumnIndex = I
                Exit For
            End If
        Next
    End Sub
    Public Sub ReplaceDataGrid(ByVal quale As DataGridView)
        ' The pass runs only when the grid has no data source, on the calling (UI) thread, so
        ' it can run again on every refresh.
        If IsNothing(DataGridView1.DataSource) Then drgrid(quale)
    End Sub

    Public Sub drgrid(ByVal griglia As DataGridView)
        ' Any exception ends the whole pass silently, so later cells keep their values.
        Try
            For i As Integer = 0 To griglia.Rows.Count - 1
                For iic As Integer = 0 To griglia.ColumnCount - 1
                    If griglia.Columns(iic).Visible = True Then
                        ' VarType returns Null for DBNull, so database nulls are left untouched.
                        If Not VarType(griglia.Rows(i).Cells(iic).Value) = VariantType.Null Then
                            If Not IsNothing(griglia.Rows(i).Cells(iic).Value) Then
                                ' Matching is on the upper-cased type name, so "System.DateTime"
                                ' contains DATE.
                                If (InStr(UCase(griglia.Rows(i).Cells(iic).ValueType.ToString), "DATE") > 0) Then
                                    If (griglia.Rows(i).Cells(iic).Value = DEFAULT_DATE) Then griglia.Rows(i).Cells(iic).Value = ""
                                End If
                            End If
                            If Not IsNothing(griglia.Rows(i).Cells(iic).Value) Then
                                If (InStr(UCase(griglia.Rows(i).Cells(iic).ValueType.ToString), "STRING") > 0) Then griglia.Rows(i).Cells(iic).Value = Trim(griglia.Rows(i).Cells(iic).Value)
                            End If
                        End If

                    End If
                Next
            Next
        Catch ex As Exception

        End Try

    End Sub

End Class
