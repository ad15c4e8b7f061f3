' Edits one document record: the user picks a category from a grid filtered by what is typed, and
' saving makes sure that category exists in TabCategorie. Saving then copies the original file
' into the RecINI.FileIn folder, writes a line-based descriptor beside it and closes the form.
' Each event handler is a property whose setter receives the sender and event args as an array,
' and wraps its work in RT_WaitForMyTurnTicketStacker(1) and RT_TurnTicketStackerCompleted(1); the
' category insert nests ticket 2 inside ticket 1. The record class below stores five fields and
' calls gInternalReflection.RefreshFromClass(MyForms) after every assignment.
Imports System.IO
Imports System.Data.SqlClient

Partial Public Class documental

    Partial Public Class _fGesSingleDoc8
        Inherits System.Windows.Forms.Form



        Property BSALVA_CLICK()
            Get

            End Get
            Set(ByVal Value)
                ' Only elements 0 and 1 are read, so a caller may pass a longer array.
                Dim sender As Object = Value(0)
                Dim e As Object = Value(1)

                InternalReflection.RT_WaitForMyTurnTicketStacker(1)

                If Not InternalReflection.IsFormValid("fGesSingleDoc") Then
                Else

                    ' A count of zero means the typed category is new, so it is inserted first and
                    ' the ID lookup below can find a row.
                    If __ISqlOperator4("", "select count( *) from TabCategorie where Categoria= @Par1 ", New Object() {lTabDocumenti.Categoria}) = 0 Then

                        InternalReflection.RT_WaitForMyTurnTicketStacker(2)

                        InternalReflection.AutoCloseNewSql("DB")
                        Dim risp As Integer = 0
                        Dim MyCmd As Object, WasOpen As Boolean
                        InternalReflection.SetSQLState(True)
                        Try
                            WasOpen = True
                            ' An already open connection is reused as it is; it is opened only
                            ' when its state is not Open.
                            If DB.State <> ConnectionState.Open Then
                                DB.Open()
                                WasOpen = False
                            End If
                            WasOpen = True
                            MyCmd = DB.CreateCommand

                            MyCmd.CommandText = "insert into TabCategorie( Categoria) values( @Par1 )"
                            MyCmd.Connection = DB

                            InternalReflection.Setinaddparameter(True)
                            InternalReflection.AddParameter(MyCmd, "@Par1", lTabDocumenti.Categoria, "Microsoft")
                            InternalReflection.Setinaddparameter(False)
                            risp = InternalReflection.ExecuteNonQuery("DB", MyCmd)

                            If Not WasOpen Then DB.Close()

                        Catch ex As Exception
                            ' An insert failure is shown, but execution goes on through ticket 2's
                            ' release to the ID lookup and the file copy.
                            MsgBox(ex.Message.ToString)
                        End Try
                        InternalReflection.SetSQLState(False)

                        InternalReflection.RT_TurnTicketStackerCompleted(2)
                    End If

                    ' The category is matched by its name, so the ID comes from whichever row
                    ' holds the text now in lTabDocumenti.Categoria.
                    lTabDocumenti.IDCategoria = __ISqlOperator5("INTEGER", "select ID from TabCategorie where Categoria= @Par1 ", New Object() {lTabDocumenti.Categoria})

                    'Qui lavoro anche con i file originali
                    Try
                        ' The destination file is named after the title, and the True flag
                        ' overwrites an earlier file that has the same title.
                        System.IO.File.Copy(lTabDocumenti.PercorsoOriginale, RecINI.FileIn & "\" & lTabDocumenti.Titolo, True)
                    Catch ex As Exception
                        ' A missing or locked original is shown, and the form stays open with its input.
                        MsgBox(ex.Message.ToString)
                        InternalReflection.RT_TurnTicketStackerCompleted(1)
                        Exit Property
                    End Try

                    ' Positional descriptor, one field per line: "0", title, original path, user
                    ' ID, date as dd/MM/yyyy, notes, IDAnagrafico, category ID. Line breaks in
                    ' the notes become spaces, so no field after them shifts.
                    File.WriteAllText(RecINI.FileIn & "\" & GetFileName(3, 0), "0" & vbNewLine & lTabDocumenti.Titolo & vbNewLine & _
                    lTabDocumenti.PercorsoOriginale & vbNewLine & _
                    TabUtenti.ID & vbNewLine & _
                    Format(Now, "dd/MM/yyyy") & vbNewLine & _
                    Replace(Replace(lTabDocumenti.Annotazioni, vbCr, ""), vbLf, " ") & vbNewLine & _
                    IDAnagrafico & vbNewLine & _
                    lTabDocumenti.IDCategoria)

                    ' The form is closed only after both the copy and the descriptor write have
                    ' finished.
                    InternalReflection.GetObjectContainer("fGesSingleDoc").Close()
                End If

                ' Reached on both the invalid and the saved path, so ticket 1 is always released
                ' unless the descriptor write throws.
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        ''' <summary>
        ''' The grid opens already filtered by the record's current category.
        ''' </summary>
        Private Sub fGesSingleDoc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            AggiornaCursoreScelta(lTabDocumenti.Categoria)
        End Sub

        Property CATEGORIA_RETURNKEY()
            Get

            End Get
            Set(ByVal Value)
                Dim sender As Object = Value(0)
                Dim e As Object = Value(1)

                InternalReflection.RT_WaitForMyTurnTicketStacker(1)

                ' Enter acts as a double-click on the selected row, so Enter with no row selected
                ' changes nothing.
                If InternalReflection.GetObjectContainer("fGesSingleDoc.griglia").Get_SelectedIndex > -1 Then
                    ' The three-element array is enough, because the double-click setter reads
                    ' only the first two elements, both Nothing here.
                    Me.GRIGLIA_CELLDOUBLECLICK = New Object() {Nothing, Nothing, Nothing}
                End If

                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        Property CATEGORIA_KEYDOWN()
            Get

            End Get
            Set(ByVal Value)
                Dim sender As Object = Value(0)
                Dim e As Object = Value(1)
                Dim cella As Integer
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)

                cella = InternalReflection.GetObjectContainer("fGesSingleDoc.griglia").Get_SelectedIndex

                If e.KeyCode = Keys.Down Then
                    ' With 5 rows and index 4 selected, 5 <= 4 is false, so Down leaves the last
                    ' row selected.
                    If cella + 1 <= InternalReflection.GetObjectContainer("fGesSingleDoc.griglia").RowsCount - 1 Then
                        InternalReflection.GetObjectContainer("fGesSingleDoc.griglia").Set_Selected_Index("TO", New Integer() {cella + 1})
                    End If
                End If

                If e.KeyCode = Keys.Up Then
                    ' From index 0, Up gives -1 > -1, which is false, so the selection stays on
                    ' the first row.
                    If cella - 1 > -1 Then
                        InternalReflection.GetObjectContainer("fGesSingleDoc.griglia").Set_Selected_Index("TO", New Integer() {cella - 1})
                    End If

                End If

                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property
        Property CATEGORIA_KEYUP()
            Get

            End Get
            Set(ByVal Value)
                Dim sender As Object = Value(0)
                Dim e As Object = Value(1)

                InternalReflection.RT_WaitForMyTurnTicketStacker(1)

                ' Every key release runs the search again with the current category text, so the
                ' grid follows what is typed.
                AggiornaCursoreScelta(lTabDocumenti.Categoria)

                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        Property GRIGLIA_CELLDOUBLECLICK()
            Get

            End Get
            Set(ByVal Value)
                Dim sender As Object = Value(0)
                Dim e As Object = Value(1)

                InternalReflection.RT_WaitForMyTurnTicketStacker(1)

                ' Copies the Categoria column of the selected row into the record, and that text
                ' becomes the search key for the next refresh.
                lTabDocumenti.Categoria = InternalReflection.GetObjectContainer("fGesSingleDoc.griglia").Get_SelectedItem("Categoria")

                InternalReflection.RT_TurnTicketStackerCompleted(1)

            End Set
        End Property

        ''' <summary>
        ''' __SubroutineID and __TicketID are accepted but are not read in the body.
        ''' </summary>
        Public Sub AggiornaCursoreScelta(ByVal ricerca As String, Optional ByVal __SubroutineID As Integer = 10, Optional ByVal __TicketID As Integer = 0)
            ' Text without a percent sign is wrapped for a contains match: "fat" becomes "%fat%".
            ' Text that already has one is passed as typed, so "fa%" matches only names that start
            ' with "fa". Empty text becomes "%%".
            If InStr(ricerca, "%") = 0 Then
                ricerca = "%" & ricerca & "%"
            End If

            InternalReflection.GetObjectContainer("fGesSingleDoc.griglia").RefreshDataSource( _
            __ISqlOperator6("DATASET", _
            "select * from TabCategorie where Categoria like @Par1  order by Categoria", _
            New Object() {ricerca}))

        End Sub
    End Class

End Class


'Classe mia
Partial Public Class documental

    Partial Class ___20RecDocumenti
        ''' <summary>
        ''' Every property setter passes this collection to RefreshFromClass, so the forms held here
        ''' are refreshed after each change to a field.
        ''' </summary>
        Public MyForms As New Collection
        Private _SiNo As Boolean
        Public _Default_SiNo As Boolean
        Private _ID As Integer
        Public _Default_ID As Integer
        Private _Titolo As String
        Public _Default_Titolo As String
        Private _DataUltimaMod As Date
        Public _Default_DataUltimaMod As Date
        Private _Annotazioni As String
        Public _Default_Annotazioni As String

        ''' <summary>
        ''' Each setter stores the value and then refreshes, even when the new value equals the old
        ''' one, so each assignment costs one refresh.
        ''' </summary>
        Property [SiNo]() As Boolean
            Get
                [SiNo] = _SiNo
            End Get
            Set(ByVal value As Boolean)
                _SiNo = value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Property [ID]() As Integer
            Get
                [ID] = _ID
            End Get
            Set(ByVal value As Integer)
                _ID = value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Property [Titolo]() As String
            Get
                [Titolo] = _Titolo
            End Get
            Set(ByVal value As String)
                _Titolo = value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Property [DataUltimaMod]() As Date
            Get
                [DataUltimaMod] = _DataUltimaMod
            End Get
            Set(ByVal value As Date)
                _DataUltimaMod = value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property
        Property [Annotazioni]() As String
            Get
                [Annotazioni] = _Annotazioni
            End Get
            Set(ByVal value As String)
                _Annotazioni = value
                gInternalReflection.RefreshFromClass(MyForms)
            End Set
        End Property

        ''' <summary>
        ''' Lists the five property names, pipe-separated, in the same order as the properties
        ''' above.
        ''' </summary>
        Public __Fields As String = "SiNo|ID|Titolo|DataUltimaMod|Annotazioni"

    End Class

End Class
