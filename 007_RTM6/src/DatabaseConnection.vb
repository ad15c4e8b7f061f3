' Edits and stores a list of database connections, one grid row each holding a type, a name, a
' connection string and a brand. On load the rows are read from the encrypted
' Config\DatabaseConnections file under PATH_DBS. Leaving a row checks that it is complete, and
' the save button rewrites the file from the grid and closes the form. Load and save share one
' line format, type|name|connection|brand|, with lines joined by CR LF.
Imports System.IO

Public Class DatabaseConnection
    ''' <summary>
    ''' Runs when the focus leaves a row. A fully blank row, such as an untouched new row, passes
    ''' silently. A row missing the type, name or connection string gets a notice, but the focus
    ''' still moves on and nothing is changed.
    ''' </summary>
    Private Sub DataGridView1_RowLeave(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.RowLeave
        ' EditedFormattedValue reads the type as currently typed, even while the cell is still in
        ' edit mode and Value may not hold it yet.
        Dim DbTypeText As String = DataGridView1.Rows(e.RowIndex).Cells(0).EditedFormattedValue
        Dim DbNameText As String = DataGridView1.Rows(e.RowIndex).Cells(1).Value
        Dim StringConnection = DataGridView1.Rows(e.RowIndex).Cells(2).Value
        Dim DatabaseBrand = DataGridView1.Rows(e.RowIndex).Cells(3).Value
        If IsNothing(DbTypeText) Then DbTypeText = ""
        If IsNothing(DbNameText) Then DbNameText = ""
        If IsNothing(StringConnection) Then StringConnection = ""
        If IsNothing(DatabaseBrand) Then DatabaseBrand = ""

        DbTypeText = DbTypeText.Trim
        DbNameText = DbNameText.Trim
        StringConnection = StringConnection.trim
        DatabaseBrand = DatabaseBrand.trim
        If (DbTypeText = "" And DbNameText = "") And StringConnection = "" And DatabaseBrand = "" Then Exit Sub

        If DbTypeText = "" Or DbNameText = "" Or StringConnection = "" Then
            MsgBox("Input data incomplete.", MsgBoxStyle.Information)
            Exit Sub
        End If
    End Sub

    Private Sub DatabaseConnection_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim gs As New ClsGDI
        Icon = (gs.GetIconFromImage(PATH_EXE & "\Imgs\SQL.png"))

        ' If the Config folder cannot be created, loading stops here and the grid stays empty.
        If Directory.Exists(PATH_DBS & "\Config") = False Then
            Try
                Directory.CreateDirectory(PATH_DBS & "\Config")
            Catch ex As Exception
                MsgBox("Cannot create 'Config' directory.")
                Exit Sub
            End Try
        End If

        ToolStripButton1.Image = InternalReflection.LoadImage(PATH_IMG & "\Imgs\Save.png")
        If File.Exists(PATH_DBS & "\Config\DatabaseConnections") Then

            Dim Fields() As String
            ' LF characters are removed and the text is split on CR, so CR LF and CR-only line
            ' ends both give one entry per line.
            Dim lgstr() As String = Split(Replace(ReadEncryptedFile(PATH_DBS & "\Config\DatabaseConnections"), vbLf, ""), vbCr)

            For i = 0 To UBound(lgstr)
                If lgstr(i) = "" Then Continue For
                DataGridView1.Rows.Add()
                Try
                    Fields = Split(lgstr(i), "|")
                    ' A first field other than the three type names is reported as a wrong
                    ' password, and the form closes. So is a line with fewer than four fields,
                    ' whose index error lands in Catch.
                    If Not (Fields(0) = "MSSQL" Or Fields(0) = "OLEDB" Or Fields(0) = "ODBC") Then
                        MsgBox("Incorrect Password")
                        Me.Close()
                        Exit For
                    End If
                    DataGridView1.Rows(i).Cells(0).Value = Fields(0)
                    DataGridView1.Rows(i).Cells(1).Value = Fields(1)
                    DataGridView1.Rows(i).Cells(2).Value = Fields(2)
                    DataGridView1.Rows(i).Cells(3).Value = Fields(3)

                Catch
                    MsgBox("Incorrect Password")
                    DataGridView1.Rows.Clear()
                    Me.Close()
                    Exit For
                End Try

            Next
            ' Under Mono the first cell is already being edited (EditOnEnter) before the rows are
            ' filled: its editor takes the loaded value and is closed, or it would show and save
            ' that cell empty.
            DataGridView1.RefreshEdit()
            DataGridView1.CurrentCell = Nothing

        End If
    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        DataGridView1.EndEdit()
        Try
            If File.Exists(PATH_DBS & "\Config\DatabaseConnections") Then
                ' The old file is removed first. If that fails, the save stops and the old file is
                ' kept.
                File.Delete(PATH_DBS & "\Config\DatabaseConnections")
            End If

        Catch ex As Exception
            MsgBox("Deleting DatabaseConnections file: " & ex.Message.ToString)
            Exit Sub
        End Try

        Dim lgstr As String = ""
        For xr = 0 To DataGridView1.Rows.Count - 1
            Dim DbTypeText As String = DataGridView1.Rows(xr).Cells(0).EditedFormattedValue
            Dim DbNameText As String = DataGridView1.Rows(xr).Cells(1).Value
            Dim StringConnection = DataGridView1.Rows(xr).Cells(2).Value
            Dim DatabaseBrand As String = DataGridView1.Rows(xr).Cells(3).Value
            If IsNothing(DbTypeText) Then DbTypeText = ""
            If IsNothing(DbNameText) Then DbNameText = ""
            If IsNothing(StringConnection) Then StringConnection = ""
            If IsNothing(DatabaseBrand) Then DatabaseBrand = ""

            DbTypeText = DbTypeText.Trim
            DbNameText = DbNameText.Trim
            StringConnection = StringConnection.trim
            DatabaseBrand = DatabaseBrand.Trim
            ' Unlike the row-leave check, this also requires the brand, so rows with any blank
            ' field are left out of the file.
            If DbTypeText = "" Or DbNameText = "" Or StringConnection = "" Or DatabaseBrand = "" Then Continue For
            If lgstr <> "" Then lgstr = lgstr & vbCrLf
            ' Example: MSSQL, Sales, Server=db1;Database=s, SqlServer gives
            ' MSSQL|Sales|Server=db1;Database=s|SqlServer| with a trailing separator.
            lgstr = lgstr & DbTypeText & "|" & DbNameText & "|" & StringConnection & "|" & DatabaseBrand & "|"
        Next
        WriteEncryptedFile(PATH_DBS & "\Config\DatabaseConnections", lgstr)
        Close()
    End Sub
End Class
