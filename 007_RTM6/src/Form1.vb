''' <summary>
''' Form1 is a test harness for the parser and interpreter. Text typed in TextBox1 is saved to
''' prova.rtm and parsed by ClsParser. The parser object is then handed to a ClsInterpreter, whose
''' generated strings become a class shown in TextBox2 and written to prova.vb, with a separate
''' globals file written beside it. The parser's word collection fills a one-column grid. At load,
''' the last saved prova.rtm is put back into TextBox1, so input carries over between runs. The
''' second button opens the database connection screen only after the key dialog returns OK.
''' </summary>
Public Class Form1

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' The input is saved before any parsing, so it is already on disk if the parser or
        ' interpreter throws. Form1_Load reads this same path back on the next start.
        System.IO.File.WriteAllText("C:\rtm\rtm6\Testparser\prova.rtm", TextBox1.Text)
        ' The constructor gets a different file path and 0. The text to parse reaches the parser
        ' through IIParse on the next line.
        Dim parser As New ClsParser("C:\RTM\RTM6\TestParser\TestParser.rtm", 0)
        ' Parsing runs here, before the parser is given to the interpreter, so the interpreter
        ' receives an object that has already parsed the current text.
        parser.IIParse(TextBox1.Text)

        Dim interpreter As New ClsInterpreter

        ' The interpreter is given the parser object itself, not a copy of its results, so
        ' whatever IIParse left on it is what Analyze sees.
        interpreter.Parsed = parser
        ' This setting is made before Analyze so it is in effect for the run below.
        interpreter.GenerateComment = True
        ' The three strings used below (StrGlobalsLocal, StrCode and StrGlobals) are read only
        ' after this call returns.
        interpreter.Analyze(0, False)

        ' The class body is the local globals followed by the code, each ending with CRLF, and
        ' GenerateClass wraps it under the name "Prova". For example, StrGlobalsLocal "Dim a" and
        ' StrCode "a = 1" give the body "Dim a" CRLF "a = 1" CRLF.
        TextBox2.Text = ModGlobals.GenerateClass("Prova", interpreter.StrGlobalsLocal + vbCrLf + interpreter.StrCode + vbCrLf)

        ' Globals are not placed in TextBox2. They go to their own file, generated under the same
        ' name "Prova" as the class above.
        System.IO.File.WriteAllText("c:\rtm\rtm6\TestParser\Globals_prova.vb", GenerateGlobals("Prova", interpreter.StrGlobals))


        ' The file is written from TextBox2.Text, not from the generated string, so prova.vb
        ' always holds exactly what the form displays.
        System.IO.File.WriteAllText("C:\rtm\rtm6\Testparser\prova.vb", TextBox2.Text)

        ' Old rows are cleared so the grid lists only the words from this run. The column itself
        ' survives between clicks.
        DataGridView1.Rows.Clear()
        ' The column is created on the first click only. Later clicks find it by name and reuse
        ' it, so it is never added twice.
        If Not DataGridView1.Columns.Contains("parola") Then
            DataGridView1.Columns.Add("parola", "parola")
        End If
        ' Each entry of CollWords gets its own row, in collection order. For example, three words
        ' fill rows 0, 1 and 2.
        For Each s In parser.CollWords
            ' Rows.Add with no arguments appends an empty row and returns its index, which the
            ' next line uses to fill that row's first cell.
            Dim newrow As Integer = DataGridView1.Rows.Add

            DataGridView1.Rows(newrow).Cells(0).Value = s
        Next

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click


        ' The list is read and saved with the key typed here, the one the applications pass to
        ' ReadDatabases; without a key the screen is not opened.
        If New DecryptKey().ShowDialog() <> DialogResult.OK Then Exit Sub
        ' The connection screen is created only once the key dialog has returned OK.
        Dim dbc As New DatabaseConnection
        ' ShowDialog is modal, so this handler finishes only after the connection screen is
        ' closed.
        dbc.ShowDialog()

    End Sub

    Private Sub Form1_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated

    End Sub

    Private Sub Form1_AutoSizeChanged(sender As Object, e As EventArgs) Handles MyBase.AutoSizeChanged

    End Sub

    Private Sub Form1_AutoValidateChanged(sender As Object, e As EventArgs) Handles MyBase.AutoValidateChanged

    End Sub

    Private Sub Form1_BackColorChanged(sender As Object, e As EventArgs) Handles MyBase.BackColorChanged

    End Sub

    Private Sub Form1_BackgroundImageChanged(sender As Object, e As EventArgs) Handles MyBase.BackgroundImageChanged

    End Sub

    Private Sub Form1_BackgroundImageLayoutChanged(sender As Object, e As EventArgs) Handles MyBase.BackgroundImageLayoutChanged

    End Sub

    Private Sub Form1_BindingContextChanged(sender As Object, e As EventArgs) Handles MyBase.BindingContextChanged

    End Sub

    Private Sub Form1_CausesValidationChanged(sender As Object, e As EventArgs) Handles MyBase.CausesValidationChanged

    End Sub

    Private Sub Form1_ChangeUICues(sender As Object, e As UICuesEventArgs) Handles MyBase.ChangeUICues

    End Sub

    Private Sub Form1_Click(sender As Object, e As EventArgs) Handles MyBase.Click

    End Sub

    Private Sub Form1_ClientSizeChanged(sender As Object, e As EventArgs) Handles MyBase.ClientSizeChanged

    End Sub

    Private Sub Form1_ContextMenuChanged(sender As Object, e As EventArgs) Handles MyBase.ContextMenuChanged

    End Sub

    Private Sub Form1_ContextMenuStripChanged(sender As Object, e As EventArgs) Handles MyBase.ContextMenuStripChanged

    End Sub

    Private Sub Form1_ControlAdded(sender As Object, e As ControlEventArgs) Handles MyBase.ControlAdded

    End Sub

    Private Sub Form1_ControlRemoved(sender As Object, e As ControlEventArgs) Handles MyBase.ControlRemoved

    End Sub

    Private Sub Form1_CursorChanged(sender As Object, e As EventArgs) Handles MyBase.CursorChanged

    End Sub

    Private Sub Form1_Deactivate(sender As Object, e As EventArgs) Handles MyBase.Deactivate

    End Sub

    Private Sub Form1_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed

    End Sub

    Private Sub Form1_DockChanged(sender As Object, e As EventArgs) Handles MyBase.DockChanged

    End Sub

    Private Sub Form1_DoubleClick(sender As Object, e As EventArgs) Handles MyBase.DoubleClick

    End Sub

    Private Sub Form1_DragDrop(sender As Object, e As DragEventArgs) Handles MyBase.DragDrop

    End Sub

    Private Sub Form1_DragEnter(sender As Object, e As DragEventArgs) Handles MyBase.DragEnter

    End Sub

    Private Sub Form1_DragLeave(sender As Object, e As EventArgs) Handles MyBase.DragLeave

    End Sub

    Private Sub Form1_DragOver(sender As Object, e As DragEventArgs) Handles MyBase.DragOver

    End Sub

    Private Sub Form1_EnabledChanged(sender As Object, e As EventArgs) Handles MyBase.EnabledChanged

    End Sub

    Private Sub Form1_Enter(sender As Object, e As EventArgs) Handles MyBase.Enter

    End Sub

    Private Sub Form1_FontChanged(sender As Object, e As EventArgs) Handles MyBase.FontChanged

    End Sub

    Private Sub Form1_ForeColorChanged(sender As Object, e As EventArgs) Handles MyBase.ForeColorChanged

    End Sub

    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

    End Sub

    Private Sub Form1_GiveFeedback(sender As Object, e As GiveFeedbackEventArgs) Handles MyBase.GiveFeedback

    End Sub

    Private Sub Form1_GotFocus(sender As Object, e As EventArgs) Handles MyBase.GotFocus

    End Sub

    Private Sub Form1_HandleCreated(sender As Object, e As EventArgs) Handles MyBase.HandleCreated

    End Sub

    Private Sub Form1_HandleDestroyed(sender As Object, e As EventArgs) Handles MyBase.HandleDestroyed

    End Sub

    Private Sub Form1_HelpButtonClicked(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.HelpButtonClicked

    End Sub

    Private Sub Form1_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles MyBase.HelpRequested

    End Sub

    Private Sub Form1_ImeModeChanged(sender As Object, e As EventArgs) Handles MyBase.ImeModeChanged

    End Sub

    Private Sub Form1_InputLanguageChanged(sender As Object, e As InputLanguageChangedEventArgs) Handles MyBase.InputLanguageChanged

    End Sub

    Private Sub Form1_InputLanguageChanging(sender As Object, e As InputLanguageChangingEventArgs) Handles MyBase.InputLanguageChanging

    End Sub

    Private Sub Form1_Invalidated(sender As Object, e As InvalidateEventArgs) Handles MyBase.Invalidated

    End Sub

    Private Sub Form1_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown

    End Sub

    Private Sub Form1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress

    End Sub

    Private Sub Form1_KeyUp(sender As Object, e As KeyEventArgs) Handles MyBase.KeyUp

    End Sub

    Private Sub Form1_Layout(sender As Object, e As LayoutEventArgs) Handles MyBase.Layout

    End Sub

    Private Sub Form1_Leave(sender As Object, e As EventArgs) Handles MyBase.Leave

    End Sub

    ''' <summary>
    ''' Load puts the last input saved by Button1_Click back into TextBox1, so the previous test
    ''' text reappears at startup.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The existence check keeps ReadAllText from throwing on a first run, before any click has
        ' written the file. In that case TextBox1 keeps its designer text.
        If System.IO.File.Exists(System.IO.Path.GetFullPath("C:\rtm\rtm6\Testparser\prova.rtm")) Then
            Me.TextBox1.Text = System.IO.File.ReadAllText("C:\rtm\rtm6\Testparser\prova.rtm")
        End If
    End Sub

    Private Sub Form1_LocationChanged(sender As Object, e As EventArgs) Handles MyBase.LocationChanged

    End Sub

    Private Sub Form1_LostFocus(sender As Object, e As EventArgs) Handles MyBase.LostFocus

    End Sub

    Private Sub Form1_MaximizedBoundsChanged(sender As Object, e As EventArgs) Handles MyBase.MaximizedBoundsChanged

    End Sub

    Private Sub Form1_MaximumSizeChanged(sender As Object, e As EventArgs) Handles MyBase.MaximumSizeChanged

    End Sub

    Private Sub Form1_MdiChildActivate(sender As Object, e As EventArgs) Handles MyBase.MdiChildActivate

    End Sub

    Private Sub Form1_MenuComplete(sender As Object, e As EventArgs) Handles MyBase.MenuComplete

    End Sub

    Private Sub Form1_MenuStart(sender As Object, e As EventArgs) Handles MyBase.MenuStart

    End Sub

    Private Sub Form1_MinimumSizeChanged(sender As Object, e As EventArgs) Handles MyBase.MinimumSizeChanged

    End Sub

    Private Sub Form1_MouseCaptureChanged(sender As Object, e As EventArgs) Handles MyBase.MouseCaptureChanged

    End Sub

    Private Sub Form1_MouseClick(sender As Object, e As MouseEventArgs) Handles MyBase.MouseClick

    End Sub

    Private Sub Form1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDoubleClick

    End Sub

    Private Sub Form1_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown

    End Sub

    Private Sub Form1_MouseEnter(sender As Object, e As EventArgs) Handles MyBase.MouseEnter

    End Sub

    Private Sub Form1_MouseHover(sender As Object, e As EventArgs) Handles MyBase.MouseHover

    End Sub

    Private Sub Form1_MouseLeave(sender As Object, e As EventArgs) Handles MyBase.MouseLeave

    End Sub

    Private Sub Form1_MouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove

    End Sub

    Private Sub Form1_MouseUp(sender As Object, e As MouseEventArgs) Handles MyBase.MouseUp

    End Sub

    Private Sub Form1_MouseWheel(sender As Object, e As MouseEventArgs) Handles MyBase.MouseWheel

    End Sub

    Private Sub Form1_Move(sender As Object, e As EventArgs) Handles MyBase.Move

    End Sub

    Private Sub Form1_PaddingChanged(sender As Object, e As EventArgs) Handles MyBase.PaddingChanged

    End Sub

    Private Sub Form1_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint

    End Sub

    Private Sub Form1_ParentChanged(sender As Object, e As EventArgs) Handles MyBase.ParentChanged

    End Sub

    Private Sub Form1_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles MyBase.PreviewKeyDown

    End Sub

    Private Sub Form1_QueryAccessibilityHelp(sender As Object, e As QueryAccessibilityHelpEventArgs) Handles MyBase.QueryAccessibilityHelp

    End Sub

    Private Sub Form1_QueryContinueDrag(sender As Object, e As QueryContinueDragEventArgs) Handles MyBase.QueryContinueDrag

    End Sub

    Private Sub Form1_RegionChanged(sender As Object, e As EventArgs) Handles MyBase.RegionChanged

    End Sub

    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize

    End Sub

    Private Sub Form1_ResizeBegin(sender As Object, e As EventArgs) Handles MyBase.ResizeBegin

    End Sub

    Private Sub Form1_ResizeEnd(sender As Object, e As EventArgs) Handles MyBase.ResizeEnd

    End Sub

    Private Sub Form1_RightToLeftChanged(sender As Object, e As EventArgs) Handles MyBase.RightToLeftChanged

    End Sub

    Private Sub Form1_RightToLeftLayoutChanged(sender As Object, e As EventArgs) Handles MyBase.RightToLeftLayoutChanged

    End Sub

    Private Sub Form1_Scroll(sender As Object, e As ScrollEventArgs) Handles MyBase.Scroll

    End Sub

    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

    End Sub

    Private Sub Form1_SizeChanged(sender As Object, e As EventArgs) Handles MyBase.SizeChanged

    End Sub

    Private Sub Form1_StyleChanged(sender As Object, e As EventArgs) Handles MyBase.StyleChanged

    End Sub

    Private Sub Form1_SystemColorsChanged(sender As Object, e As EventArgs) Handles MyBase.SystemColorsChanged

    End Sub

    Private Sub Form1_TextChanged(sender As Object, e As EventArgs) Handles MyBase.TextChanged

    End Sub

    Private Sub Form1_Validated(sender As Object, e As EventArgs) Handles MyBase.Validated

    End Sub

    Private Sub Form1_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Validating

    End Sub

    Private Sub Form1_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged

    End Sub

End Class
