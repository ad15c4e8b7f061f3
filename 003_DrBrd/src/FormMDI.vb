Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Timers
Imports DrBrd.ModGlobals


Public Class FormMDI

    ''' <summary>
    ''' Timer from System.Timers whose Elapsed handler is TimerTick; Load sets a 3000 ms interval
    ''' and makes the form its SynchronizingObject.
    ''' </summary>
    Private mtimer As New Timer()

    ''' <summary>
    ''' Shuts down every loaded object instance through BoardTerminate before the reflection helper
    ''' ends the application.
    ''' </summary>
    Private Sub FormMDI_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        BoardTerminate()
        BrdInternalReflection.ApplicationTerminate()
    End Sub
    ''' <summary>
    ''' Polls each object's loaded instance, stored in DLLReferences under the key "O" plus its
    ''' ObjectID, for a pipe-separated request left in RequestToHost. The timer is disabled for the
    ''' whole pass so a blocking MsgBox cannot let another tick overlap. Any exception, such as a
    ''' missing key, an absent late-bound member or a request with no second field, skips that
    ''' object for this pass.
    ''' </summary>
    Sub TimerTick()
        mtimer.Enabled = False
        For Each rOb As RifObject In Objects
            Try
                Dim clRef As Object = DLLReferences("O" & rOb.ObjectID)
                If clRef.RequestToHost = "" Then Continue For
                Dim request() As String
                request = Split(clRef.RequestToHost, "|")
                Select Case UCase(request(0))
                    Case "CHANGESTATUSREFRESH"
                        ' Val of the second field must lie strictly between 500 and 1500. For
                        ' example, "ChangeStatusRefresh|1000" is answered with "OK|1000" and
                        ' cleared, while "…|2000" stays pending and is read again on every tick.
                        If Val(request(1)) > 500 And Val(request(1)) < 1500 Then
                            clRef.RequestToHost = ""
                            clRef.ResponseFromHost = "OK|" & request(1)
                        End If
                    Case "MESSAGE"
                        ' The message text is shown modally, and then both request and response
                        ' are cleared.
                        MsgBox(request(1))
                        clRef.RequestToHost = ""
                        clRef.ResponseFromHost = ""
                End Select
            Catch ex As Exception
            End Try

        Next

        mtimer.Enabled = True
    End Sub
    Private Sub FormMDI_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Answering No cancels the close, so FormClosed and the shutdown work never run.
        If MsgBox("Confirm quit?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "") = MsgBoxResult.No Then
            e.Cancel = True
        End If
    End Sub

    Private Sub FormMDI_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' A missing or unreadable icon file is ignored and the default icon stays.
            Me.Icon = New Icon("imgs\minotaur.ico")
        Catch
        End Try
        Dim splash As FormInI = New FormInI()
        splash.Show()
        ' Lets the splash form paint before the blocking setup below.
        Application.DoEvents()
        RTM6.ModGlobals.GLOBAL_PATH = System.IO.Directory.GetCurrentDirectory
        MDI_MAIN = Me
        Control.CheckForIllegalCrossThreadCalls = False
        AddHandler mtimer.Elapsed, AddressOf TimerTick
        ' Raises Elapsed on this form's thread, so TimerTick can show message boxes and touch
        ' forms directly.
        mtimer.SynchronizingObject = Me
        mtimer.Interval = 3000
        mtimer.Enabled = True
        ' Any command-line argument switches to a viewer mode: the menu is hidden, modification is
        ' disallowed, the border is removed, and the whole command line is opened as a project.
        If Environment.GetCommandLineArgs().Count > 1 Then
            Me.MainMenuStrip.Visible = False
            ModifyAllowed = False
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            Me.ContextMenuStrip = Me.ContextMenuStrip1
            open_project(Microsoft.VisualBasic.Command())
        End If
        ' Tells the splash form it may close.
        splash.okclose = True
    End Sub

    Private Sub NewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NewToolStripMenuItem.Click
        If Me.FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then NewProject(Me.FolderBrowserDialog1.SelectedPath)
    End Sub

    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        If Me.OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then open_project(Me.OpenFileDialog1.FileName)
    End Sub
    ''' <summary>
    ''' The project file lists one object file per line, relative to the project's folder. Objects
    ''' already loaded for the same project are removed first by case-insensitive name, with ".NPG"
    ''' stripped, so "Demo.npg" matches "DEMO". The loop runs backward because Objects is indexed
    ''' from 1 and each Remove shifts later items down.
    ''' </summary>
    Public Sub open_project(filename As String)
        ' Quotes are stripped because a path passed on the command line may arrive quoted.
        filename = Replace(filename, Chr(34), "")
        Dim myProjectName As String = ""
        If filename <> "" Then
            Dim myFile As System.IO.FileInfo = New System.IO.FileInfo(filename)
            For k As Integer = Objects.Count To 1 Step -1
                Dim rOb As RifObject = Objects.Item(k)
                If UCase(rOb.ProjectName) = Replace(UCase(myFile.Name), ".NPG", "") Then
                    Objects.Remove(k)
                    If DLLReferences.Contains("O" & rOb.ObjectID) Then DLLReferences.Remove("O" & rOb.ObjectID)
                End If
            Next

            Dim OBJSYS As RifObject = Nothing
            For Each rifFile As String In System.IO.File.ReadAllLines(filename)
                Dim myfileinfo As New System.IO.FileInfo(filename)
                Dim rOb As RifObject = SimpleXmlDeserialization(myfileinfo.DirectoryName & "\" & rifFile)
                Objects.Add(rOb)
                myProjectName = rOb.ProjectName
                ' ObjectID -1 marks the object whose window is always opened and has no control
                ' box.
                If rOb.ObjectID = -1 Then
                    OBJSYS = rOb
                End If

                ' Keeps the global counters at the highest BoardID and ObjectID seen across loaded
                ' objects.
                If rOb.BoardID > ModGlobals.MainBoardCounter Then ModGlobals.MainBoardCounter = rOb.BoardID
                If rOb.ObjectID > ModGlobals.ObjectCount Then ModGlobals.ObjectCount = rOb.ObjectID
                ' A DLL instance is loaded only when both class and reference are set. It is
                ' registered under the same "O" plus ID key that TimerTick and BoardTerminate look
                ' up. Each later assignment sits in its own Try so one missing member does not
                ' block the others.
                If Not rOb.DLLClass = "" And Not rOb.DLLReference = "" Then
                    Try
                        RTM6.ModGlobals.InternalFormProcessor = New RTM6.ClsFormProcessor()
                        Dim clRef As Object = ModGlobals.BrdInternalReflection.LoadAssemblyRTM(rOb.DLLReference, rOb.DLLClass)
                        ModGlobals.DLLReferences.Add(clRef, "O" & rOb.ObjectID)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                    Try
                        DLLReferences("O" & rOb.ObjectID).MDIMAIN = MDI_MAIN
                    Catch ex As Exception
                    End Try
                    Try
                        DLLReferences("O" & rOb.ObjectID).BoardObjects = DLLReferences
                    Catch ex As Exception
                    End Try
                    Try
                        DLLReferences("O" & rOb.ObjectID).ImageShow = rOb.ImageFile
                    Catch ex As Exception
                    End Try
                End If
            Next

            ' Second pass, after all objects and instances exist: opens a window named "F" plus ID
            ' for each open or ID -1 object, or brings an existing one forward.
            For Each rOb As RifObject In Objects
                If rOb.WinIsOpen Or rOb.ObjectID = -1 Then
                    ' InLoad stays True only while a window is being built and is reset on both
                    ' exit paths.
                    ModGlobals.InLoad = True
                    Dim NewFrm As Form1 = New Form1
                    If rOb.ObjectID = -1 Then
                        NewFrm.ControlBox = False
                    End If
                    NewFrm.MdiParent = ModGlobals.MDI_MAIN
                    Dim dlg As Form
                    dlg = System.Windows.Forms.Application.OpenForms("F" & rOb.ObjectID)
                    If Not IsNothing(dlg) Then
                        dlg.BringToFront()
                        NewFrm.Dispose()
                        ModGlobals.InLoad = False
                        Continue For
                    End If

                    NewFrm.Text = rOb.ObjectName
                    NewFrm.Name = "F" & rOb.ObjectID
                    NewFrm.Main_Board = New MainBoard()

                    NewFrm.ProjectRif = rOb.ProjectName
                    NewFrm.Main_Board.ProjectRif = rOb.ProjectName
                    NewFrm.Icon = ModGlobals.GetIcon(rOb.ImageFile)
                    NewFrm.Main_Board.Dock = DockStyle.Fill
                    NewFrm.Panel1.Controls.Add(NewFrm.Main_Board)
                    NewFrm.Main_Board.BoardID = rOb.BoardID
                    NewFrm.AggiornaIcone(rOb.BoardID)
                    NewFrm.Show()
                    ' The saved position and size are applied after Show.
                    NewFrm.Top = rOb.WinTop
                    NewFrm.Left = rOb.WinLeft
                    NewFrm.Width = rOb.WinWidth
                    NewFrm.Height = rOb.WinHeight
                    ModGlobals.InLoad = False
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Shows an overlay and a wait screen, and asks each DLL-backed object to terminate, ignoring
    ''' failures. It then blocks for a fixed 2 seconds before closing both screens. DoEvents is
    ''' needed because the loop and Sleep hold the UI thread.
    ''' </summary>
    Sub BoardTerminate()
        Dim overlay As New FormTrasp
        overlay.TopMost = True
        overlay.Show()
        Dim waitScreen As New FormSave
        waitScreen.TopMost = True
        waitScreen.Show()
        Application.DoEvents()

        For Each rOb As RifObject In Objects
            If Not rOb.DLLClass = "" And Not rOb.DLLReference = "" Then
                Try
                    Call DLLReferences("O" & rOb.ObjectID).TerminateDLL
                Catch ex As Exception
                End Try
            End If
        Next
        Threading.Thread.Sleep(2000)
        waitScreen.Close()
        overlay.Close()

    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class
