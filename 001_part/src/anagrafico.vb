' Starts the application and opens its screens, with the shared InternalReflection object tying
' the steps together. Assigning EntryMain reads any redirected standard input, registers the
' databases listed by ReadDatabases, opens the DBDEMO connection and shows the desktop form
' modally. ShowMenu builds a tree menu in a form that is parented to that desktop when one has
' been set. Each Gestione_ sub pairs a new table object with its form, registers the columns the
' form fills, and shows the form modally.
Partial Public Class anagrafico

    Public Shared __Gui
    Public Shared IFile

    Public Args

    ''' <summary>
    ''' The getter is empty and returns Nothing, and the setter never reads value, so assigning
    ''' anything to this property runs the whole startup sequence.
    ''' </summary>
    Public Property EntryMain()
        Get
        End Get
        Set(value)
            ' Standard input is read to the end only when it is redirected, so a program started
            ' from an interactive console does not block here waiting for typed input.
            If Console.IsInputRedirected = True Then
                Using stdin = New IO.StreamReader(Console.OpenStandardInput(), _
                System.Console.InputEncoding)
                    Me.StandardInput = stdin.ReadToEnd()
                End Using
            End If
            gInternalReflection = InternalReflection
            InDebug = sInDebug

            Dim i
            For Each i In InternalReflection.ReadDatabases("prova")
                ' Lines that are empty or only whitespace are skipped before Split, which lets
                ' blank lines appear in the list without failing at the field indexes below.
                If Len(Trim(i)) = 0 Then
                    Continue For
                End If

                Dim S As String()
                S = Split(i, "|")

                ' Each line needs at least four "|"-separated fields or the index S(3) throws. For
                ' example, the line "a|b|c|d" registers name "B" with "c" and "a" appended as
                ' "d|a".
                InternalReflection.AddRemoveDatabase(UCase(S(1)), S(2), S(3) & "|" & S(0))

            Next
            ' The name is written in upper case, the same form the loop above gives every name it
            ' registers through UCase.
            DBDEMO = InternalReflection.GetIConnection("DBDEMO", InternalReflection.GetDbStringConnection("DBDEMO"))

            InternalReflection.DataBaseAutoClose("DBDEMO", DBDEMO, 15000)
            Dim oDesktop As New _MyDesktop1
            InternalReflection.SetDesktopForm(oDesktop)
            ' ShowDialog blocks, so the setter returns only after the desktop form is closed.
            oDesktop.ShowDialog()


        End Set
    End Property

    ''' <summary>
    ''' The menu form is opened with Show rather than ShowDialog, so this sub returns as soon as the
    ''' tree has been built. Neither parameter is read in the body.
    ''' </summary>
    Public Shared Sub ShowMenu(Optional ByVal __SubroutineID As Int32 = 1, Optional ByVal __TicketID As Int32 = 0)

        Dim frm As New _FormMenu2
        InternalForm.NewForm("FormMenu.frm", frm, )

        If Not (IsNothing(InternalReflection.GetDesktop)) Then
            frm.MdiParent = InternalReflection.GetDesktop
        End If
        frm.Show()

        Dim rootnode As New TreeNode
        Dim myImageList As New ImageList
        ' The 1x1 bitmap occupies index 0, so the four icons loaded below land at indexes 1 to 4,
        ' matching the ImageIndex values set on the nodes. Inserting or reordering an image shifts
        ' these indexes.
        myImageList.Images.Add(New Bitmap(1, 1))


        rootnode.Text = "Principale"
        rootnode.Tag = "__MenuEntry1"
        myImageList.Images.Add(InternalReflection.LoadImage("menu-edit.ico"))
        rootnode.ImageIndex = 1
        rootnode.SelectedImageIndex = 1

        InternalReflection.GetObjectContainer("FormMenu.oMenu").ImgList(myImageList)

        ' The node list is cleared before the root is added, so calling ShowMenu again rebuilds
        ' the tree instead of adding a second root.
        InternalReflection.GetObjectContainer("FormMenu.oMenu").ClearNodes()
        InternalReflection.GetObjectContainer("FormMenu.oMenu").AddNode(rootnode)

        InternalReflection.GetObjectContainer("FormMenu.oMenu").MenuName = "__MenuEntry1"

        Dim __ObjectForm1 As New TreeNode

        __ObjectForm1.Text = "Anagrafico"
        __ObjectForm1.Tag = "__MnuItmAuto2"
        myImageList.Images.Add(InternalReflection.LoadImage("users.png"))
        __ObjectForm1.ImageIndex = 2
        __ObjectForm1.SelectedImageIndex = 2

        rootnode.Nodes.Add(__ObjectForm1)

        Dim __ObjectForm2 As New TreeNode
        __ObjectForm2.Text = "Tipi Movimento"
        __ObjectForm2.Tag = "__MnuItmAuto3"
        myImageList.Images.Add(InternalReflection.LoadImage("Ambiti.png"))
        __ObjectForm2.ImageIndex = 3
        __ObjectForm2.SelectedImageIndex = 3

        rootnode.Nodes.Add(__ObjectForm2)

        Dim __ObjectForm3 As New TreeNode
        __ObjectForm3.Text = "Movimenti"
        __ObjectForm3.Tag = "__MnuItmAuto4"
        myImageList.Images.Add(InternalReflection.LoadImage("data.png"))
        __ObjectForm3.ImageIndex = 4
        __ObjectForm3.SelectedImageIndex = 4

        rootnode.Nodes.Add(__ObjectForm3)
        ' Expand runs after all three children have been attached, so the menu opens with its
        ' entries visible.
        rootnode.Expand()


        InternalReflection.GetObjectContainer("FormMenu.oMenu").AutoIcon(Nothing)


    End Sub

    ''' <summary>
    ''' Every field adds a display name and column pair to MyFillNameCollection and the same column,
    ''' bound to the table object, to MyFillCollection. The two adds come in the same order, so the
    ''' two collections stay in step entry by entry.
    ''' </summary>
    Public Shared Sub Gestione_TabAnag(Optional ByVal __SubroutineID As Int32 = 2, Optional ByVal __TicketID As Int32 = 0)

        Dim cTabAnagrafica As New ___1gTabAnagrafica
        Dim frm As New _FormAnag3
        frm.cTabAnagrafica = cTabAnagrafica


        ' Only table objects that expose a MyForms property are passed to AddFormToClass.
        If InternalReflection.HasProperty(cTabAnagrafica, "MyForms") Then
            InternalReflection.AddFormToClass(cTabAnagrafica, frm)
        End If
        'NEW
        frm.MyFillNameCollection.Add("Codice", "CODICE", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabAnagrafica, "CODICE", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("Cognome", "COGNOME", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabAnagrafica, "COGNOME", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("Nome", "NOME", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabAnagrafica, "NOME", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("DataNasc", "DATANASC", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabAnagrafica, "DATANASC", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("Indirizzo", "INDIRIZZO", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabAnagrafica, "INDIRIZZO", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("Telefono", "TELEFONO", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabAnagrafica, "TELEFONO", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("Appunti", "APPUNTI", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabAnagrafica, "APPUNTI", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("Valido", "V", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabAnagrafica, "V", Nothing, Nothing)
        '\NEW

        InternalForm.NewForm("FormAnag.frm", frm, )


        ' Runs modally, so the table object and the form stay in use until the user closes the
        ' form.
        frm.ShowDialog()


    End Sub



    ''' <summary>
    ''' Follows the same steps as Gestione_TabAnag with three columns. "TipoMov" maps to column
    ''' "TM".
    ''' </summary>
    Public Shared Sub Gestione_TabTipoMovimenti(Optional ByVal __SubroutineID As Int32 = 4, Optional ByVal __TicketID As Int32 = 0)

        Dim cTabTipoMovimenti As New ___2gTabTipoMovimenti
        Dim frm As New _FormTipoMov4
        frm.cTabTipoMovimenti = cTabTipoMovimenti


        If InternalReflection.HasProperty(cTabTipoMovimenti, "MyForms") Then
            InternalReflection.AddFormToClass(cTabTipoMovimenti, frm)
        End If
        'NEW
        frm.MyFillNameCollection.Add("CodiceMov", "CODICEMOV", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabTipoMovimenti, "CODICEMOV", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("DesMovimento", "DESMOVIMENTO", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabTipoMovimenti, "DESMOVIMENTO", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("TipoMov", "TM", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabTipoMovimenti, "TM", Nothing, Nothing)
        '\NEW

        InternalForm.NewForm("FormTipoMov.frm", frm, )


        frm.ShowDialog()


    End Sub

    ''' <summary>
    ''' Follows the same steps with nine columns. It includes CODICE and CODICEMOV together with
    ''' their description columns, which match the key columns used by the two other screens.
    ''' </summary>
    Public Shared Sub Gestione_TabMovimenti(Optional ByVal __SubroutineID As Int32 = 6, Optional ByVal __TicketID As Int32 = 0)

        Dim cTabMovimenti As New ___3gTabMovimenti
        Dim frm As New _FormMovimenti5
        frm.cTabMovimenti = cTabMovimenti


        If InternalReflection.HasProperty(cTabMovimenti, "MyForms") Then
            InternalReflection.AddFormToClass(cTabMovimenti, frm)
        End If
        'NEW
        frm.MyFillNameCollection.Add("ID", "ID", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabMovimenti, "ID", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("Progressivo", "PROGRESSIVO", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabMovimenti, "PROGRESSIVO", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("DataMov", "DATAMOV", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabMovimenti, "DATAMOV", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("Codice", "CODICE", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabMovimenti, "CODICE", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("DesAnagrafico", "DESANAGRAFICO", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabMovimenti, "DESANAGRAFICO", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("CodiceMov", "CODICEMOV", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabMovimenti, "CODICEMOV", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("DesMovimento", "DESMOVIMENTO", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabMovimenti, "DESMOVIMENTO", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("Qta", "QTA", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabMovimenti, "QTA", Nothing, Nothing)
        '\NEW
        'NEW
        frm.MyFillNameCollection.Add("Appunti", "APPUNTI", Nothing, Nothing)
        frm.MyFillCollection.Add(cTabMovimenti, "APPUNTI", Nothing, Nothing)
        '\NEW

        InternalForm.NewForm("FormMovimenti.frm", frm, )


        ' Returns only when the movements form is closed.
        frm.ShowDialog()


    End Sub

End Class
