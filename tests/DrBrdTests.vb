Imports System.IO
Imports System.Xml.Serialization
Imports DrBrd
Imports DrBrd.ModGlobals
Imports NUnit.Framework

''' <summary>
''' DrBrd's jobs. Its start, run mode and quit run DrBrd.exe as the README starts it, on a project
''' whose object is a DrBrdTestObject; the other jobs drive FormMDI's code in this process.
''' </summary>
<TestFixture>
Public Class DrBrdTests

    ''' <summary>
    ''' Lines of the single DrBrd.exe run, kept for the whole fixture so the three tests that read
    ''' them share one process start; Nothing until RunDrBrd first runs it.
    ''' </summary>
    Private Shared runNotes As String()
    ''' <summary>
    ''' True when that run ended by itself within RunDrBrd's 60 second wait.
    ''' </summary>
    Private Shared runExited As Boolean
    ''' <summary>
    ''' Never shown: in this process its Load would take the test runner's command line for a
    ''' project, so the windows open in a plain MDI window instead.
    ''' </summary>
    Private Shared ReadOnly mdi As New FormMDI

    ''' <summary>
    ''' Before each test, makes a shown MDI container for MDI_MAIN if nothing has set one, then
    ''' closes its children and clears the shared globals, so no objects, DLL references or counters
    ''' carry over from the previous test.
    ''' </summary>
    <SetUp>
    Public Sub ClearLoadedState()
        If MDI_MAIN Is Nothing Then
            MDI_MAIN = New Form With {.IsMdiContainer = True}
            MDI_MAIN.Show()
        End If
        ' MdiChildren gives an array taken once, so closing forms inside the loop does not disturb
        ' it.
        For Each frm As Form In MDI_MAIN.MdiChildren
            frm.Close()
        Next
        Objects.Clear()
        DLLReferences.Clear()
        MainBoardCounter = 0
        ObjectCount = 0
    End Sub

    <Test>
    Public Sub StartShowsTheSplashThenTheMdiWindow()
        Dim notes As String() = RunDrBrd()
        ' The first note is written at load, while the splash FormInI is still open.
        StringAssert.Contains("FormInI", notes(0))
        ' At least one poll came after the splash had gone, with the main window visible.
        Assert.That(notes, Has.Some.Matches(Of String)(Function(n) n.StartsWith("poll") AndAlso Not n.Contains("FormInI") AndAlso n.Contains("visible=True")))
        ' Every poll ran on the UI thread.
        Assert.That(notes.Where(Function(n) n.StartsWith("poll")), Has.All.Contains("ui=True"))
    End Sub

    <Test>
    Public Sub RunModeOpensTheProjectWithoutTheMenuAndWithExit()
        ' The board has ObjectID -1, so its window is named F-1.
        Dim poll As String = RunDrBrd().First(Function(n) n.StartsWith("poll"))
        StringAssert.Contains("F-1", poll)
        StringAssert.Contains("menu=False border=None exit=Exit", poll)
    End Sub

    <Test>
    Public Sub QuitConfirmsThenCoversTheScreenWhileTheObjectsTerminate()
        Dim notes As String() = RunDrBrd()
        ' The second last note is written when AnswerMessageBox finds the confirm box; the last is
        ' TerminateDLL's, while FormTrasp and FormSave are still open.
        StringAssert.StartsWith("confirm", notes(notes.Length - 2))
        StringAssert.StartsWith("terminate", notes.Last)
        StringAssert.Contains("FormTrasp", notes.Last)
        StringAssert.Contains("FormSave", notes.Last)
        Assert.IsTrue(runExited)
    End Sub

    <Test>
    Public Sub NewProjectOpensOneNewBoardForTheFolder()
        ' A project with a loaded object is opened first, so the checks below show that NewProject
        ' drops it.
        mdi.open_project(WriteProject(Board(), TestObject(1)))
        ' With no objects, WriteProject makes an empty test.npg; only its new folder is used.
        Dim folder As String = Path.GetDirectoryName(WriteProject())
        NewProject(folder)
        ' Single fails if any window of the earlier project is left.
        Dim frm As Form1 = MDI_MAIN.MdiChildren.Single()
        Assert.AreEqual(folder, frm.Text)
        Assert.AreEqual(1, frm.Main_Board.BoardID)
        Assert.AreEqual(1, Objects.Count)
        Assert.AreEqual(folder, Objects(1).ProjectName)
        Assert.AreEqual(0, DLLReferences.Count)
    End Sub

    <Test>
    Public Sub OpenProjectLoadsTheDllsAndOpensTheOpenWindowsAtTheirPlaces()
        Dim bin As String = TestContext.CurrentContext.TestDirectory
        ' Bounds are Left, Top, Width, Height, so this window is expected at (450, 120) with size
        ' 300 by 200.
        Dim ricerca As New RifObject With {.ObjectID = 1, .BoardID = 2, .ContainerID = 1, .ProjectName = "test", .ObjectName = "Ricerca",
            .DLLReference = Path.Combine(bin, "anagrafico.dll"), .DLLClass = "___9RecRicerca", .ImageFile = Path.Combine(bin, "data.png"),
            .WinIsOpen = True, .WinTop = 120, .WinLeft = 450, .WinWidth = 300, .WinHeight = 200}
        ' No DLL and WinIsOpen left False, so no F2 window must appear.
        Dim closed As New RifObject With {.ObjectID = 2, .BoardID = 3, .ContainerID = 1, .ProjectName = "test", .ObjectName = "Closed"}
        mdi.open_project(WriteProject(Board(), ricerca, closed))
        ' DLLReferences and the image list key each object as "O" and its ObjectID.
        Assert.AreEqual("___9RecRicerca", DLLReferences("O1").GetType().Name)
        Dim frm As Form = Application.OpenForms("F1")
        Assert.AreEqual(New Rectangle(450, 120, 300, 200), frm.Bounds)
        Assert.IsNotNull(frm.Icon)
        Assert.IsNull(Application.OpenForms("F2"))
        ' The first control of the board window's Main_Board is the icon list, with items in the
        ' project file's order.
        Dim icons As ListView = CType(Application.OpenForms("F-1"), Form1).Main_Board.Controls(0)
        Assert.AreEqual({"Ricerca", "Closed"}, icons.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        Assert.IsTrue(icons.LargeImageList.Images.ContainsKey("O1"))
    End Sub

    ''' <summary>
    ''' The project opened again, now with a window to open beside the board window already open.
    ''' </summary>
    <Test>
    Public Sub ReopenedProjectLoadsItsObjectsAgainAndOpensTheirWindows()
        mdi.open_project(WriteProject(Board(), TestObject(1)))
        ' Kept to check that reopening creates a new instance.
        Dim first As Object = DLLReferences("O1")
        Dim opened As RifObject = TestObject(2)
        opened.WinIsOpen = True
        Dim shown As Boolean = False
        ' If any modal box shows during the reopen, shown turns True; the Using disposes the timer
        ' afterwards.
        Using AnswerMessageBox(DialogResult.OK, Sub() shown = True)
            mdi.open_project(WriteProject(Board(), TestObject(1), opened))
        End Using
        Assert.IsFalse(shown)
        Assert.AreNotSame(first, DLLReferences("O1"))
        Assert.IsNotNull(Application.OpenForms("F2"))
        ' InLoad must be back to False once the load has finished.
        Assert.IsFalse(InLoad)
    End Sub

    ''' <summary>
    ''' The splash closes also when the load ends after its fade-in.
    ''' </summary>
    <Test>
    Public Sub SplashClosesWhenTheLoadEndsLate()
        Dim splash As New FormInI
        splash.Show()
        ' Runs the message loop for ms milliseconds so the splash's timers tick, sleeping 20 ms
        ' between passes.
        Dim pump As Action(Of Integer) = Sub(ms)
                                             Dim fine As Date = Now.AddMilliseconds(ms)
                                             While Now < fine
                                                 Application.DoEvents()
                                                 Threading.Thread.Sleep(20)
                                             End While
                                         End Sub
        ' 3.5 seconds lets the fade-in end before okclose is set, which is the late case.
        pump(3500)
        splash.okclose = True
        pump(1000)
        Assert.IsTrue(splash.IsDisposed)
    End Sub

    <Test>
    Public Sub TimerTickAnswersTheObjectsRequests()
        mdi.open_project(WriteProject(Board(), TestObject(1)))
        Dim obj As DrBrdTestObject = DLLReferences("O1")
        obj.RequestToHost = "CHANGESTATUSREFRESH|1000"
        ' The first request is answered "OK|1000" and cleared.
        mdi.TimerTick()
        Assert.AreEqual({"", "OK|1000"}, {obj.RequestToHost, obj.ResponseFromHost})
        obj.RequestToHost = "CHANGESTATUSREFRESH|2000"
        ' A second request at the next tick is left as it is, and the earlier answer stays.
        mdi.TimerTick()
        Assert.AreEqual({"CHANGESTATUSREFRESH|2000", "OK|1000"}, {obj.RequestToHost, obj.ResponseFromHost})
        obj.RequestToHost = "MESSAGE|hello"
        Dim answered As Boolean = False
        ' MESSAGE shows a modal box; this timer answers it OK, and afterwards both request and
        ' response are empty.
        AnswerMessageBox(DialogResult.OK, Sub() answered = True)
        mdi.TimerTick()
        Assert.IsTrue(answered)
        Assert.AreEqual({"", ""}, {obj.RequestToHost, obj.ResponseFromHost})
    End Sub

    ''' <summary>
    ''' Answers the next modal box shown on this thread, once its loop runs; disposing the timer
    ''' stops waiting for it.
    ''' </summary>
    Public Shared Function AnswerMessageBox(ByVal answer As DialogResult, ByVal shown As Action) As Timer
        ' Polls every 200 ms; a WinForms timer ticks only while some message loop runs, which the
        ' modal box's own loop does.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal)
                               If box Is Nothing Then Exit Sub
                               ' Stopped before answering, so it answers at most one box; setting
                               ' DialogResult on a modal form closes it.
                               t.Stop()
                               shown()
                               box.DialogResult = answer
                           End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>
    ''' Runs DrBrd.exe on a project of the board and a DrBrdTestObject once, and gives its notes.
    ''' </summary>
    Private Shared Function RunDrBrd() As String()
        ' Only the first call starts the process; later calls return the same notes.
        If runNotes Is Nothing Then
            Dim npg As String = WriteProject(Board(), TestObject(1))
            Dim notes As String = Path.Combine(Path.GetDirectoryName(npg), "notes.txt")
            ' UseShellExecute must be False for the environment variable below to reach the
            ' process.
            Dim psi As New ProcessStartInfo("mono", "DrBrd.exe """ & npg & """") With {.UseShellExecute = False, .WorkingDirectory = TestContext.CurrentContext.TestDirectory}
            ' Tells DrBrdTestObject inside DrBrd.exe where to append its notes.
            psi.EnvironmentVariables("DRBRD_TEST_NOTES") = notes
            Using p As Process = Process.Start(psi)
                ' Waits at most 60000 ms and kills the process on timeout; the notes are read
                ' either way.
                runExited = p.WaitForExit(60000)
                If Not runExited Then p.Kill()
            End Using
            runNotes = File.ReadAllLines(notes)
        End If
        Return runNotes
    End Function

    Private Shared Function Board() As RifObject
        ' The board: ObjectID -1, BoardID 1, no container, window at left 20, top 10, size 400 by
        ' 250.
        Return New RifObject With {.ObjectID = -1, .BoardID = 1, .ProjectName = "test", .ObjectName = "test", .WinTop = 10, .WinLeft = 20, .WinWidth = 400, .WinHeight = 250}
    End Function

    Private Shared Function TestObject(ByVal id As Integer) As RifObject
        ' BoardID is id + 1, so TestObject(1) has BoardID 2; the DLL is this assembly, so DrBrd
        ' loads DrBrdTestObject.
        Return New RifObject With {.ObjectID = id, .BoardID = id + 1, .ContainerID = 1, .ProjectName = "test", .ObjectName = "Test object",
            .DLLReference = GetType(DrBrdTestObject).Assembly.Location, .DLLClass = GetType(DrBrdTestObject).FullName}
    End Function

    ''' <summary>
    ''' Writes each RifObject to its XML file and the list of them to test.npg, in a new folder.
    ''' </summary>
    Private Shared Function WriteProject(ByVal ParamArray objs() As RifObject) As String
        ' A GUID folder per call, so no two projects share files.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "drbrdtest_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        For Each obj As RifObject In objs
            ' Files are named after ObjectID, e.g. obj-1.xml for the board; two objects with the
            ' same ObjectID write the same file.
            Using fs As FileStream = File.Create(Path.Combine(folder, "obj" & obj.ObjectID & ".xml"))
                Call New XmlSerializer(GetType(RifObject)).Serialize(fs, obj)
            End Using
        Next
        ' test.npg lists the XML file names, one per line, in the order given.
        File.WriteAllLines(Path.Combine(folder, "test.npg"), objs.Select(Function(o) "obj" & o.ObjectID & ".xml"))
        Return Path.Combine(folder, "test.npg")
    End Function

End Class

''' <summary>
''' An object of a DrBrd project, loaded by DrBrd from this assembly. In DrBrd.exe started by a test
''' (DRBRD_TEST_NOTES names a file) it notes what it sees when loaded, at each poll and at
''' TerminateDLL, and once the splash has gone it quits through the Exit menu, answering Yes.
''' </summary>
Public Class DrBrdTestObject
    Public Property ResponseFromHost As String = ""
    Public Property BoardObjects As Object
    Public Property ImageShow As String
    Private request As String = ""
    Private mdi As Form
    ''' <summary>
    ''' Set once the quit is queued, so it is started only once.
    ''' </summary>
    Private quitting As Boolean = False

    ''' <summary>
    ''' Setting it writes the "load" note; Note reads mdi, so it is stored first.
    ''' </summary>
    Public Property MDIMAIN As Form
        Get
            Return mdi
        End Get
        Set(value As Form)
            mdi = value
            Note("load")
        End Set
    End Property

    Public Property RequestToHost As String
        Get
            ' DrBrd polls this getter; Note returns False without a notes file, so only DrBrd.exe
            ' started by RunDrBrd quits, and only after the splash FormInI has gone.
            If Not quitting AndAlso Note("poll") AndAlso Application.OpenForms("FormInI") Is Nothing Then
                quitting = True
                ' Queued with BeginInvoke, so the getter returns before the confirm box blocks the
                ' UI thread.
                mdi.BeginInvoke(New MethodInvoker(Sub()
                                                      ' Armed before the click, since the click shows the
                                                      ' modal confirm and waits in it.
                                                      DrBrdTests.AnswerMessageBox(DialogResult.Yes, Sub() Note("confirm"))
                                                      mdi.ContextMenuStrip.Items(0).PerformClick()
                                                  End Sub))
            End If
            Return request
        End Get
        Set(value As String)
            request = value
        End Set
    End Property

    Public Sub TerminateDLL()
        ' Written when DrBrd terminates the object on quit; the quit test expects it as the last
        ' note.
        Note("terminate")
    End Sub

    Private Function Note(ByVal what As String) As Boolean
        Dim notes As String = Environment.GetEnvironmentVariable("DRBRD_TEST_NOTES")
        ' Unset or empty variable: nothing is written and False is returned.
        If notes = "" Then Return False
        ' One line per call: the tag, open form names, window visibility, main menu visibility,
        ' border style, first context menu item's text (empty if there is no context menu) and
        ' whether the call is on the UI thread.
        File.AppendAllText(notes, what & " forms=" & String.Join(",", Application.OpenForms.Cast(Of Form).Select(Function(f) f.Name)) &
            " visible=" & mdi.Visible & " menu=" & mdi.MainMenuStrip.Visible & " border=" & mdi.FormBorderStyle.ToString() &
            " exit=" & mdi.ContextMenuStrip?.Items(0).Text & " ui=" & (Not mdi.InvokeRequired) & vbLf)
        Return True
    End Function
End Class
