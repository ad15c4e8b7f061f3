' A user control wraps a ListView that shows the rows of a data set's first table as large icons
' and lets items be moved by drag and drop between RTMListView controls linked to each other.
' Assigning Data_source renders each row through AddNew, which builds the item key from the
' CollKeys columns, resolves an image path and loads each distinct image into Image_List only
' once. Dragging packs the selected items into a DataObject. The drop handler checks capacity and
' link rules, copies the accepted items, removes them from their source and can sort the result.
' Rejected drops make Timer1 blink the list red. Drag, drop, selection and drag-error
' notifications go to the parent by setting a property named after the control, when that property
' exists. Initialize clears CollKeys and attaches the image list, so it must run before keys are
' configured and before rendering.
Imports System.IO
Imports First.Commons.Property
Public Class RTMListView
    Public IdObject As Integer = 0
    Public MyParent As Object
    Public Image_List As New ImageList
    ''' <summary>
    ''' Column names whose row values, joined with "§", become each item's Name; when it is empty,
    ''' the row number is used instead.
    ''' </summary>
    Public CollKeys As New Collection
    ''' <summary>
    ''' Image paths already loaded into Image_List, each keyed by itself, so a file is loaded once
    ''' and its path also serves as the item's ImageKey.
    ''' </summary>
    Public SaveImgKey As New Collection
    Public TextField As String = ""
    Public ImageField As String = ""
    Public DefaultIcon As String = PATH_IMG & "\imgs\generic.png"
    ''' <summary>
    ''' One-based number of the row being rendered; the item numbered 1 is selected.
    ''' </summary>
    Public MyCount As Integer = 0
    ''' <summary>
    ''' Partner RTMListView; together with the partner's own link, it decides which items a drop
    ''' accepts.
    ''' </summary>
    Public _LinkedTo
    Public AutoSort As Boolean = True
    Public IsInitialized As Boolean = False
    ''' <summary>
    ''' contatmr counts Timer1 ticks during a blink, and coloriginale is the back colour that even
    ''' ticks restore.
    ''' </summary>
    Public contatmr As Integer = 0
    Public coloriginale As Color = Color.White
    ''' <summary>
    ''' Drop capacity of the list; zero means no limit.
    ''' </summary>
    Public MaxDropItems As Integer = 0

    Public _Data_Source
    ''' <summary>
    ''' Assigning a data set re-renders at once, so the list always reflects the last set assigned.
    ''' </summary>
    Public Property Data_source()
        Get
            Return _Data_Source
        End Get
        Set(value)
            _Data_Source = value
            RenderRecords()
        End Set
    End Property

    Public Property LinkedTo()
        Get
            Return _LinkedTo
        End Get
        Set(value)
            _LinkedTo = value

        End Set
    End Property

    Public Sub RefreshDataSource(mydataset)
        Data_source = mydataset
    End Sub

    Public Sub Initialize(myWidth As Integer, myHeight As Integer)

        ' Dimensiona lo userControl
        Me.Width = myWidth
        Me.Height = myHeight

        ' A new image list drops the images of earlier renders, so SaveImgKey is cleared with it
        ' to keep the two in step.
        Image_List = New ImageList
        CollKeys.Clear()
        SaveImgKey.Clear()

        ' Crea il listview
        ListView1.Clear()

        ListView1.AllowDrop = True

        Image_List.ImageSize = New Size(32, 32)

        ' Imposta i 3 elementi usati nel listview
        ' * LargeImageList, * SmallImageList e * View.
        ListView1.LargeImageList = Image_List
        ListView1.SmallImageList = Image_List
        ListView1.View = View.LargeIcon

    End Sub

    Private Sub RTMListView_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Late-bound read: the parent form must expose MyParent, and that object receives all
        ' forwarded notifications.
        MyParent = CType(Me.ParentForm, Object).MyParent
        ' The inner ListView takes the control's name, because event property names and the drop
        ' checks compare ListView names.
        ListView1.Name = Me.Name

    End Sub
    Public Function GetKeys() As Collection

        Dim col As New Collection

        For Each lvi As ListViewItem In ListView1.Items
            ' Collection.Add throws when two items share a Name, so the keys must be unique.
            col.Add(lvi.Name, lvi.Name)
        Next lvi

        Return col

    End Function
    Public Sub RenderRecords()

        If Not IsInitialized Then
            IsInitialized = True
        End If

        If Not IsNothing(Data_source) Then

            ' Reset Count MyCount
            MyCount = 0

            ' The rows replace the items already shown, so a new render does not repeat keys.
            ListView1.Items.Clear()
            ' Only the first table of the data set is read.
            For Each row As DataRow In Data_source.tables(0).rows

                ' Incrementa la variabile MyCount
                MyCount += 1

                Dim mykey As String = ""

                If CollKeys.Count > 0 Then

                    ' Example: with CollKeys holding columns A and B and row values 12 and 7, the
                    ' key becomes "12§7".
                    For Each mystring As String In CollKeys

                        If mykey <> "" Then
                            mykey &= "§"
                        End If

                        ' A missing column only shows a message; row.Item is still called with
                        ' that name afterwards.
                        If Not row.Table.Columns.Contains(mystring) Then
                            MsgBox("Verify field key in listview: " & mystring)
                        End If

                        mykey &= row.Item(mystring)

                    Next

                Else

                    ' Without key columns, the key is the row number as text, for example "3" for
                    ' the third row.
                    mykey = MyCount

                End If

                Dim myimage As String = ""
                If ImageField <> "" Then
                    If Not row.Table.Columns.Contains(ImageField) Then
                        MsgBox("Verify image in listview: " & ImageField)
                    End If
                    ' Concatenating with "" turns a DBNull value into an empty string, which
                    ' AddNew then replaces with DefaultIcon.
                    myimage = row.Item(ImageField) & ""
                End If

                If Not row.Table.Columns.Contains(TextField) Then
                    MsgBox("Verify image in textfield: " & TextField)
                End If
                AddNew(MyCount, mykey, row.Item(TextField) & "", myimage)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Adds one rendered row as an item, resolving its image path first.
    ''' </summary>
    Public Sub AddNew(itemNumber As Integer, chiave As String, testo As String, imgpath As String)

        ' Controlla il file immagine
        If imgpath = "" Then
            imgpath = DefaultIcon
        End If

        ' The empty check runs before the conversion and the existence check after it, so both an
        ' empty path and a converted path with no file end as DefaultIcon.
        imgpath = GetRelativePath(imgpath)


        If Not File.Exists(imgpath) Then imgpath = DefaultIcon

        ' Salva le chiavi nella collection
        ' le key sono le firme in sinu
        ' per evitare il carico ripetuto
        ' delle immagini
        If Not SaveImgKey.Contains(imgpath) Then
            ' The path is both the collection key and the Image_List key, so each file is loaded
            ' once per image list.
            SaveImgKey.Add(imgpath, imgpath)
            Image_List.Images.Add(imgpath, InternalReflection.LoadImage(imgpath))
        End If

        Dim itm As New ListViewItem

        ' Seleziona il primo elemento
        If itemNumber = 1 Then
            itm.Selected = True
        End If

        ' Inserisce il nome nel listview
        itm.Name = chiave

        itm.Text = Trim(testo)

        ' Assegna l'immagine, che sarà
        ' codice kad.cod+idrel
        itm.ImageKey = SaveImgKey(imgpath)
        ListView1.Items.Add(itm)

    End Sub

    ''' <summary>
    ''' Aggiunge un elemento alla cardform corrente per visualizzarlo
    ''' contestualmente senza rieseguire renderupdate
    ''' </summary>
    Public Sub AddNew(sender As Object, myItem As ListViewItem)

        ' Aggiornamento 07/11/2015
        ' Caricamento solo delle immagini necessarie
        ' se non esiste su listview e se non esiste
        ' su image list
        ' ---------------------------------------------
        ' Se esiste l'immagine allora carica l'image list
        ' dal listview collegato
        If IsNothing(LinkedTo) And Not SaveImgKey.Contains(myItem.ImageKey) Then
            SaveImgKey.Add(myItem.ImageKey, myItem.ImageKey)
            Image_List.Images.Add(myItem.ImageKey, InternalReflection.LoadImage(myItem.ImageKey))
        End If

        If Not IsNothing(LinkedTo) Then
            If Not SaveImgKey.Contains(myItem.ImageKey) Then
                SaveImgKey.Add(myItem.ImageKey, myItem.ImageKey)
                Image_List.Images.Add(myItem.ImageKey, InternalReflection.LoadImage(myItem.ImageKey))
            Else
                ' Reached only when the key is already recorded; if this control has no image
                ' list, it reuses the linked control's list.
                If IsNothing(Image_List) Then Image_List = DirectCast(LinkedTo, RTMListView).Image_List
            End If

            ' With a link, every call re-attaches the image list and resets the view.
            Image_List.ImageSize = New Size(32, 32)

            ' Imposta i 3 elementi usati nel listview
            ' * LargeImageList, * SmallImageList e * View.
            ListView1.LargeImageList = Image_List
            ListView1.SmallImageList = Image_List
            ListView1.View = View.LargeIcon
        End If
        ' ------------------------------------------------

        Dim itm As New ListViewItem

        itm.Text = myItem.Text
        itm.Name = myItem.Name
        itm.ImageKey = myItem.ImageKey

        ' sender is late bound; in the drop handler it is the receiving ListView.
        sender.Items.Add(itm)

    End Sub

    Public Sub blinkback()

        ' The colour is captured before the timer starts, so the last tick restores it.
        Me.contatmr = 0
        Me.coloriginale = Me.ListView1.BackColor
        Me.Timer1.Enabled = True

    End Sub

    Private Sub ListView1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListView1.DragDrop

        ' A list already at capacity rejects the whole drop.
        If Me.MaxDropItems > 0 And Me.MaxDropItems = ListView1.Items.Count Then
            blinkback()
            Exit Sub
        End If

        ' The format name matches the one ItemDrag uses when it packs the items.
        Dim selectedRows As ListViewItem() = DirectCast(e.Data.GetData("System.Windows.Forms.ListViewItem()"), ListViewItem())

        Dim moved As Integer = 0


        ' controlla che con movimento di tutti selected items non si superi maxdropitems
        If Me.MaxDropItems > 0 And ListView1.Items.Count + selectedRows.Length > Me.MaxDropItems Then
            blinkback()
            Exit Sub
        End If

        ' With a link, an item is accepted if it comes from the linked control or from a control
        ' linked to this one by name. Without a link, it is accepted only if its source control is
        ' linked to this one by name. Rejected items blink and are skipped.
        For Each sel As ListViewItem In selectedRows

            If Not IsNothing(LinkedTo) Then
                If sel.ListView.Name = DirectCast(LinkedTo, RTMListView).ListView1.Name Then
                    ' ok non è lastesso listview
                ElseIf Not IsNothing(DirectCast(sel.ListView.Parent, RTMListView).LinkedTo) Then

                    If DirectCast(sel.ListView.Parent, RTMListView).LinkedTo.name = Me.Name Then
                        ' ok se provenienza linkata
                    Else
                        blinkback()
                        Continue For
                    End If

                Else
                    blinkback()
                    Continue For
                End If

            Else
                If IsNothing(DirectCast(sel.ListView.Parent, RTMListView).LinkedTo) And IsNothing(LinkedTo) Then
                    blinkback()
                    Continue For

                ElseIf DirectCast(sel.ListView.Parent, RTMListView).LinkedTo.name <> Me.Name Then
                    blinkback()
                    Continue For
                End If
            End If

            AddNew(sender, sel)

            sel.ListView.Items.Remove(sel.ListView.SelectedItems(0))

            ' Counts accepted items; only a positive count triggers the sort.
            moved += 1

        Next

        ' Controlla se fare AUTOSORT
        If AutoSort And moved > 0 Then
            ' Sorts ascending by item text.
            CType(sender, ListView).Sorting = Windows.Forms.SortOrder.Ascending
            sender.sort()
        End If

        ' Tenta di eseguire l'evento ListView1_DRAGDROP
        ' nella form chiamante se esiste
        ' --------------------------------------------------------- 
        Dim evt As String = Replace(ListView1.Name, "Container_", "") & "_DRAGDROP"
        ' Example: a control named Container_Items notifies the parent property Items_DRAGDROP
        ' with the sender and the event args.
        If DynaAccessUtils.HasProperty(MyParent, evt) Then
            DynaAccessUtils.SetProperty(MyParent, evt, New Object() {sender, e})
        End If
        ' ---------------------------------------------------------             

    End Sub

    Private Sub ListView1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListView1.DragEnter

        If e.Data.GetDataPresent("System.Windows.Forms.ListViewItem()") Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    ' Al suo inizio, il metodo crea un nuovo  
    ' System.Windows.Forms.DataObject contenuto un nodo selezionato e dopo inizia un evento di   
    ' trascinamento decidendo dove si concluderà. Questo evento causerà un evento DragEnter.
    Private Sub ListView1_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ListView1.ItemDrag

        ' The array is sized to the number of selected items.
        Dim selectedRows As ListViewItem() = New ListViewItem(sender.SelectedItems.Count - 1) {}

        Dim index As Integer = 0
        Dim mykey() As String = Nothing

        For Each sel As ListViewItem In sender.SelectedItems
            selectedRows(index) = sel
            index += 1
            ' mykey grows by one per item and ends up holding the item names in selection order.
            ReDim Preserve mykey(index - 1)
            mykey(index - 1) = sel.Name
        Next

        ' DoDragDrop blocks until the drag ends, so the ITEMDRAG notification is sent after any
        ' drop has already moved the items.
        sender.DoDragDrop(New DataObject("System.Windows.Forms.ListViewItem()", selectedRows), DragDropEffects.Move)

        ' Tenta di eseguire l'evento ListView1_ItemDrag
        ' nella form chiamante se esiste
        ' --------------------------------------------------------- 
        Dim evt As String = Replace(ListView1.Name, "Container_", "") & "_ITEMDRAG"
        If DynaAccessUtils.HasProperty(MyParent, evt) Then
            DynaAccessUtils.SetProperty(MyParent, evt, New Object() {sender, e, mykey})
        End If
        ' ---------------------------------------------------------             

    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged

        ' Events with no selection, such as a plain deselection, are not forwarded.
        If Me.ListView1.SelectedIndices.Count = 0 Then Exit Sub

        Dim mykey() As String = Nothing

        Dim index As Integer = 0

        For Each sel As ListViewItem In ListView1.SelectedItems
            ReDim Preserve mykey(index)
            mykey(index) = sel.Name
            index += 1
        Next


        ' Tenta di eseguire l'evento ListView1_SelectedIndexChanged
        ' nella form chiamante se esiste
        ' --------------------------------------------------------- 
        Dim evt As String = Replace(ListView1.Name, "Container_", "") & "_SELECTEDINDEXCHANGED"
        If DynaAccessUtils.HasProperty(MyParent, evt) Then
            ' The parent receives the sender, the args, the selected count and the selected names.
            DynaAccessUtils.SetProperty(MyParent, evt, New Object() {sender, e, Me.ListView1.SelectedIndices.Count, mykey})
        End If
        ' --------------------------------------------------------- 

    End Sub

    ''' <summary>
    ''' Odd ticks paint the list red and even ticks restore the colour, giving red, original, red,
    ''' original; the fourth tick stops the timer.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Me.contatmr += 1

        If Me.contatmr Mod 2 = 0 Then
            Me.ListView1.BackColor = Me.coloriginale
        Else
            Me.ListView1.BackColor = Color.Red
        End If

        ' DRAGERROR is forwarded only once per blink, on the first tick.
        If Me.contatmr = 1 Then
            Dim evt As String = Replace(ListView1.Name, "Container_", "") & "_DRAGERROR"
            If DynaAccessUtils.HasProperty(MyParent, evt) Then
                DynaAccessUtils.SetProperty(MyParent, evt, New Object() {sender, e})
            End If
        End If

        If Me.contatmr = 4 Then
            Me.Timer1.Enabled = False
        End If

    End Sub
End Class
