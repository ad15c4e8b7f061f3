' Starts the application and wires its screens together. Setting EntryMain reads any redirected
' standard input, registers databases with InternalReflection, opens the "DB" connection, applies
' INI overrides and then shows the desktop form modally. ShowLogon shows a modal logon form bound
' to a user record, then opens the menu form under that desktop and fills its tree through
' ShowMenu. GetFileName builds job file names from the clock and a shared counter, and
' GesTabAnagrafica shows the form loaded from forms\GesDocum.frm modally.
Partial Public Class documental

    Public Shared __Gui
    Public Shared IFile
    Public Args
    Public Property EntryMain()

        Get
            ' The getter always returns Nothing; all the work is in the setter, and the assigned
            ' value itself is never read.
            Dim oReturn = Nothing

            Return oReturn
        End Get
        Set(value)

            ' Input is read only when redirected, and ReadToEnd blocks until the stream closes;
            ' otherwise StandardInput is left as it was.
            If Console.IsInputRedirected Then
                Using stdin As New IO.StreamReader(Console.OpenStandardInput(), Console.InputEncoding())
                    StandardInput = stdin.ReadToEnd()
                End Using
            End If

            Globals_documental.gInternalReflection = InternalReflection
            Globals_documental.InDebug = sInDebug
            'Effettua le  regitazioni nella classe internalReflection
            For Each sDatabase In InternalReflection.ReadDatabases("prova")
                If Len(Trim(sDatabase)) = 0 Then Continue For
                ' Each non-blank entry needs at least four pipe-separated fields, or sa(3) throws.
                ' For example, "a|db|b|c" becomes AddRemoveDatabase("DB", "b", "c|a").
                Dim sa As String() = Split(sDatabase, "|")

                Call InternalReflection.AddRemoveDatabase(UCase(sa(1)), sa(2), sa(3) & "|" & sa(0))

            Next
            DB = InternalReflection.GetIConnection("DB", InternalReflection.GetDbStringConnection("DB"))
            Call InternalReflection.DataBaseAutoClose("DB", DB, 12000)
            ' If the INI file cannot be read, the RecINI defaults stay. Otherwise each key
            ' replaces its field only when it is present and not empty.
            If Globals_documental.cINI.ReadINI("Documental.INI") Then
                If Globals_documental.cINI.GetINI("PATH", "FILEIN") <> "" Then Globals_documental.RecINI.FileIn = Globals_documental.cINI.GetINI("PATH", "FILEIN")
                If Globals_documental.cINI.GetINI("PATH", "FILEOUT") <> "" Then Globals_documental.RecINI.FileOut = Globals_documental.cINI.GetINI("PATH", "FILEOUT")
                If Globals_documental.cINI.GetINI("PATH", "STORAGE") <> "" Then Globals_documental.RecINI.StorageFolder = Globals_documental.cINI.GetINI("PATH", "STORAGE")
                If Globals_documental.cINI.GetINI("GENERAL", "MAXRETRY") <> "" Then Globals_documental.RecINI.MaxRetry = Globals_documental.cINI.GetINI("GENERAL", "MAXRETRY")
            End If
            ' The connection is opened only after the INI settings have been applied.
            DB.Open()

            Dim frmDesktop As New _MyDesktop1
            InternalReflection.SetDesktopForm(frmDesktop)
            InternalReflection.ChangeWallPaper("Imgs\background.jpg", 2)
            ' ShowDialog blocks, so the setter returns only when the desktop form closes.
            frmDesktop.ShowDialog()

        End Set
    End Property
    ''' <summary>
    ''' The proposed user name goes into both the record and the logon form. Each name entry is
    ''' paired with the same record, so the form fills IUTENTE and IPASSWORD from rUtente.
    ''' </summary>
    Shared Sub ShowLogon(UtenteProposto As String, Optional __SubroutineID As Integer = 1, Optional __TicketID As Integer = 0)
        Dim rUtente As New ___8RecUtenti
        Dim frmLog As _FormLogon2
        Dim frmGen As _FormMenu3
        rUtente.iUtente = UtenteProposto
        frmLog = New _FormLogon2()
        frmLog.UtenteProposto = UtenteProposto
        frmLog.RecUtenti = rUtente
        If InternalReflection.HasProperty(rUtente, "MyForms") Then Call InternalReflection.AddFormToClass(rUtente, frmLog)
        frmLog.MyFillNameCollection.Add("iUtente", "IUTENTE")
        frmLog.MyFillCollection.Add(rUtente, "IUTENTE")
        frmLog.MyFillNameCollection.Add("iPassword", "IPASSWORD")
        frmLog.MyFillCollection.Add(rUtente, "IPASSWORD")
        InternalForm.NewForm("Forms\FormLogon.frm", frmLog, )
        ' The logon is modal. The menu form opens after it closes, and no check of the logon
        ' outcome is made here.
        frmLog.ShowDialog()

        frmGen = New _FormMenu3
        frmGen.UtenteProposto = UtenteProposto
        frmGen.RecUtenti = rUtente
        InternalForm.NewForm("Forms\FormMenu.frm", frmGen, )
        ' With no desktop set, the menu form is shown as a top-level window instead of an MDI
        ' child.
        If Not IsNothing(InternalReflection.GetDesktop) Then frmGen.MdiParent = InternalReflection.GetDesktop
        frmGen.Show()
        Call ShowMenu("Principale", 2, 0)


    End Sub

    Shared Sub ShowMenu(quale As String, Optional __SubroutineID As Integer = 2, Optional __TicketID As Integer = 0)
        Dim objTree As New TreeNode
        objTree.Text = "Principale"
        objTree.Tag = "__MenuEntry1" 'Nome menu
        Dim oList As New ImageList()
        ' The 1x1 placeholder takes index 0, so the loaded icons land at indexes 1, 2 and 3,
        ' matching the ImageIndex values below.
        oList.Images.Add(New Bitmap(1, 1))
        Call oList.Images.Add(InternalReflection.LoadImage("imgs\menu-edit.ico"))
        objTree.ImageIndex = 1
        objTree.SelectedImageIndex = 1
        Call InternalReflection.GetObjectContainer("FormMenu.oMenu").ImgList(oList)
        Call InternalReflection.GetObjectContainer("FormMenu.oMenu").ClearNodes()
        Call InternalReflection.GetObjectContainer("FormMenu.oMenu").AddNode(objTree)
        InternalReflection.GetObjectContainer("FormMenu.oMenu").MenuName = "__MenuEntry1"
        Dim Tree1 As New TreeNode
        Tree1.Text = "Anagrafico"
        Tree1.Tag = "__MnuItmAuto2"
        oList.Images.Add(InternalReflection.LoadImage("imgs\users.png"))
        Tree1.ImageIndex = 2
        Tree1.SelectedImageIndex = 2
        objTree.Nodes.Add(Tree1)
        Dim Tree2 As New TreeNode
        Tree2.Text = "Utenti"
        Tree2.Tag = "__MnuItmAuto3"
        oList.Images.Add(InternalReflection.LoadImage("imgs\users.png"))
        Tree2.ImageIndex = 3
        Tree2.SelectedImageIndex = 3
        objTree.Nodes.Add(Tree2)
        objTree.Expand()
        Call InternalReflection.GetObjectContainer("FormMenu.oMenu").AutoIcon(Nothing)

    End Sub

    Shared Function GetFileName(Optional __SubroutineID As Integer = 3, Optional __TicketID As Integer = 0) As String
        Dim oReturn As String = Nothing
        ' The counter is incremented first, so two calls in the same second still give different
        ' names. A count of 7 yields the 14-digit timestamp, then "7.job", with no padding.
        Globals_documental.gconta = Globals_documental.gconta + 1
        oReturn = Format(Now(), "yyyyMMddHHmmss") & Globals_documental.gconta & ".job"

        Return oReturn
    End Function

    Shared Sub GesTabAnagrafica(Optional __SubroutineID As Integer = 4, Optional __TicketID As Integer = 0)
        Dim frmGes As New _fGesDocum4
        InternalForm.NewForm("forms\GesDocum.frm", frmGes, )
        frmGes.ShowDialog()
    End Sub
End Class
