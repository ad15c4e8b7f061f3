' A Windows Forms partial class that saves several documents under one category. It also holds a
' small input record and part of a file-chooser form. Each event handler is a property setter that
' takes {sender, e} and wraps its work between RT_WaitForMyTurnTicketStacker and
' RT_TurnTicketStackerCompleted with the same number. The category box filters the grid, arrow
' keys move its selection, and Enter or a double-click copies the chosen category into
' lTabDocumenti. The save handler makes sure that category exists and reads back its ID. It then
' copies each document into RecINI.FileIn and writes a job record beside it.
Imports System.Data.OleDb

Imports System.Data.SqlClient

Imports System.IO

Imports System.Math


Imports System.Net.Mail



Imports System.Windows.Forms

Partial Public Class documental

    Partial Public Class _fSalvaMultiDoc11
        Inherits Form

        ''' <summary>
        ''' Written unchanged as the contact line of every job record.
        ''' </summary>
        Public IDAnagrafico As Object
        ''' <summary>
        ''' Carries Categoria (set from the grid and used as the filter text), IDCategoria (filled
        ''' during save) and Annotazioni (the notes line).
        ''' </summary>
        Public lTabDocumenti As Object
        ''' <summary>
        ''' Each element needs PercorsoOriginale (source path) and Titolo (destination file name).
        ''' An empty collection stops the save with a message.
        ''' </summary>
        Public ArrDocumenti As Object

        ''' <summary>
        ''' This setter acts as the save handler. Value(0) holds the sender and Value(1) the
        ''' event data, and the getter always returns Nothing.
        ''' </summary>
        Public Property BSALVA_CLICK()
            Get
                Return Nothing
            End Get
            Set(ByVal Value)
                Dim sender As Object = Value(0)
                Dim e As Object = Value(1)
                ' All three branches below fall through to the matching completion call at the
                ' end, so ticket 1 is released whether or not anything is saved.
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)

                If ArrDocumenti.Count = 0 Then
                    MsgBox("Non hai specificato documenti...")
                ElseIf Not InternalReflection.IsFormValid("fSalvaMultiDoc") Then
                    ' modulo non valido: nessun salvataggio
                Else

                    ' A count of zero means the typed category is not yet in TabCategorie. It is
                    ' inserted first so that the ID lookup after this block finds a row, for
                    ' example a new name typed by the user.
                    If __ISqlOperator8("", "select count( *) from TabCategorie where Categoria= @Par1 ", New Object() {lTabDocumenti.Categoria}) = 0 Then

                        ' Ticket 2 is taken inside ticket 1 and released before the ID lookup.
                        InternalReflection.RT_WaitForMyTurnTicketStacker(2)

                        InternalReflection.AutoCloseNewSql("DB")
                        Dim ris As Integer = 0
                        InternalReflection.SetSQLState(True)
                        Try
                            Dim WasOpen As Boolean = True
                            ' The connection is opened only if it is not already open.
                            If DB.State <> ConnectionState.Open Then
                                DB.Open()
                                WasOpen = False
                            End If
                            WasOpen = True
                            Dim SQL As Object = DB.CreateCommand
                            SQL.CommandText = "insert into TabCategorie( Categoria) values( @Par1 )"
                            SQL.Connection = DB
                            InternalReflection.Setinaddparameter(True)
                            InternalReflection.AddParameter(SQL, "@Par1", lTabDocumenti.Categoria, "Microsoft")
                            InternalReflection.Setinaddparameter(False)
                            ris = InternalReflection.ExecuteNonQuery("DB", SQL)
                            If WasOpen = False Then
                                DB.Close()
                            End If
                        Catch ex As System.Exception
                            ' An insert failure is only shown. The code still goes on to the ID
                            ' lookup and the file copies.
                            MsgBox(ex.Message.ToString)
                        End Try
                        InternalReflection.SetSQLState(False)
                        InternalReflection.RT_TurnTicketStackerCompleted(2)

                    End If

                    ' The ID is read back by category name, so every job record in this save
                    ' carries the same category ID.
                    lTabDocumenti.IDCategoria = __ISqlOperator9("INTEGER", "select ID from TabCategorie where Categoria= @Par1 ", New Object() {lTabDocumenti.Categoria})

                    For i As Integer = 0 To ArrDocumenti.Count - 1
                        Try
                            ' The copy is named after Titolo, not the source file name. An
                            ' existing file with that title in FileIn is overwritten.
                            File.Copy(ArrDocumenti(i).PercorsoOriginale, RecINI.FileIn & "\" & ArrDocumenti(i).Titolo, True)
                        Catch ex As Exception
                            ' A missing or locked source is shown and skipped; the others are filed.
                            MsgBox(ex.Message.ToString)
                            Continue For
                        End Try
                        ' Each document that copies successfully gets its own job file in the same
                        ' folder, named by GetFileName(3, 0).
                        Dim JobFile As String = RecINI.FileIn + "\" + GetFileName(3, 0)

                        ' Each record has eight lines in a fixed order: "0", title, source path,
                        ' user ID, date as dd/MM/yyyy, notes (line breaks as spaces), contact,
                        ' category ID. The last line has no trailing newline, so any reader must
                        ' rely on this order.
                        Dim JobText As Object = "0" & vbNewLine
                        JobText = JobText & ArrDocumenti(i).Titolo & vbNewLine
                        JobText = JobText & ArrDocumenti(i).PercorsoOriginale & vbNewLine
                        JobText = JobText & TabUtenti.ID & vbNewLine
                        JobText = JobText & Format(Now, "dd/MM/yyyy") & vbNewLine
                        ' CR is removed before LF becomes a space, so "a" CRLF "b" turns into "a
                        ' b" and not "a  b". This keeps the notes on a single line.
                        JobText = JobText & Replace(Replace(lTabDocumenti.Annotazioni, vbCr, ""), vbLf, " ") & vbNewLine
                        JobText = JobText & IDAnagrafico & vbNewLine
                        JobText = JobText & lTabDocumenti.IDCategoria
                        File.WriteAllText(JobFile, JobText)
                    Next

                    ' The form closes after every file is copied (or its failure shown) and its
                    ' record written.
                    InternalReflection.GetObjectContainer("fSalvaMultiDoc").Close()

                End If

                InternalReflection.RT_TurnTicketStackerCompleted(1)


            End Set
        End Property

        Private Sub fSalvaMultiDoc_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Fills the grid when the form opens, using the category text already in the record.
            AggiornaCursoreScelta(lTabDocumenti.Categoria)

        End Sub

        Public Property CATEGORIA_RETURNKEY()
            Get
                Return Nothing
            End Get
            Set(ByVal Value)
                Dim sender As Object = Value(0)
                Dim e As Object = Value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                ' Enter acts like a double-click, but only when a grid row is selected. The three
                ' Nothing values are never read by that handler.
                If InternalReflection.GetObjectContainer("fSalvaMultiDoc.griglia").Get_SelectedIndex > -1 Then
                    GRIGLIA_CELLDOUBLECLICK = New Object() {Nothing, Nothing, Nothing}
                End If
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        Public Property CATEGORIA_KEYDOWN()
            Get
                Return Nothing
            End Get
            Set(ByVal Value)
                Dim sender As Object = Value(0)
                Dim e As Object = Value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                Dim cella As Integer = InternalReflection.GetObjectContainer("fSalvaMultiDoc.griglia").Get_SelectedIndex
                If e.KeyCode = Keys.Down Then
                    ' Down moves one row only if a row exists below. With 5 rows, Down at index 4
                    ' does nothing. Up at index 0 likewise does nothing.
                    If cella + 1 <= InternalReflection.GetObjectContainer("fSalvaMultiDoc.griglia").RowsCount - 1 Then
                        InternalReflection.GetObjectContainer("fSalvaMultiDoc.griglia").Set_Selected_Index("TO", {cella + 1})
                    End If
                End If
                If e.KeyCode = Keys.Up Then
                    If cella - 1 > -1 Then
                        InternalReflection.GetObjectContainer("fSalvaMultiDoc.griglia").Set_Selected_Index("TO", {cella - 1})
                    End If
                End If
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        Public Property CATEGORIA_KEYUP()
            Get
                Return Nothing
            End Get
            Set(ByVal Value)
                Dim sender As Object = Value(0)
                Dim e As Object = Value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                ' Each key release filters the grid again, so the list follows every character
                ' typed.
                AggiornaCursoreScelta(lTabDocumenti.Categoria)
                InternalReflection.RT_TurnTicketStackerCompleted(1)

            End Set
        End Property

        Public Property GRIGLIA_CELLDOUBLECLICK()
            Get
                Return Nothing
            End Get
            Set(ByVal Value)
                Dim sender As Object = Value(0)
                Dim e As Object = Value(1)
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                ' Copies the Categoria column of the selected grid row into the record that the
                ' save handler checks and inserts.
                lTabDocumenti.Categoria = InternalReflection.GetObjectContainer("fSalvaMultiDoc.griglia").Get_SelectedItem("Categoria")
                InternalReflection.RT_TurnTicketStackerCompleted(1)
            End Set
        End Property

        ''' <summary>
        ''' Fills the grid with the categories whose name matches ricerca. Text without % is wrapped
        ''' on both sides, so "fat" matches "Fatture" anywhere in the name. Text that already
        ''' contains % is used as written, so "fat%" matches only names that start with it.
        ''' </summary>
        Public Sub AggiornaCursoreScelta(ByVal ricerca As String, Optional ByVal __SubroutineID As Integer = 16, Optional ByVal __TicketID As Integer = 0)
            If InStr(ricerca, "%") = 0 Then
                ricerca = "%" & ricerca & "%"
            End If
            InternalReflection.GetObjectContainer("fSalvaMultiDoc.griglia").RefreshDataSource(__ISqlOperator10("DATASET", "select * from TabCategorie where Categoria like @Par1  order by Categoria", New Object() {ricerca}))
        End Sub

    End Class

    ''' <summary>
    ''' A one-field input record. Each assignment to the field refreshes the forms held in MyForms.
    ''' </summary>
    Public Class ___29RecInp


        Private _PercorsoOriginale As String
        Public _Default_PercorsoOriginale As String = ""
        Public Property PercorsoOriginale() As String


            Get
                Return _PercorsoOriginale

            End Get
            Set(ByVal Value As String)

                _PercorsoOriginale = Value
                ' Every assignment triggers a refresh, even when the value is unchanged.
                gInternalReflection.RefreshFromClass(MyForms)

            End Set
        End Property

        ''' <summary>
        ''' Lists the record's field names. It holds one name, matching its one property.
        ''' </summary>
        Public __Fields As String = "PercorsoOriginale"
        Public MyForms As New Collection

        Public Sub Initialize()
            _PercorsoOriginale = _Default_PercorsoOriginale

            ' The refresh at creation is skipped if gInternalReflection is not yet set.
            If IsNothing(gInternalReflection) = False Then
                gInternalReflection.RefreshFromClass(MyForms)
            End If

        End Sub
        Public Sub New()
            Initialize()
        End Sub
        Public Sub InitClever()

        End Sub
        Public Function RecordName() As String
            Return "RecInp"
        End Function
    End Class


    Partial Public Class _fChooseFile12
        Inherits Form

        Public MyParent As Object

        Public GetSingleFile As Object

        ''' <summary>
        ''' Bringing the form to the front turns the timer off, so it runs once each time the timer
        ''' is enabled. DoEvents then handles pending window messages so the form redraws at once.
        ''' </summary>
        Public Sub __MyInterval()
            TopMost = True
            __MyTimer.Enabled = False

            BringToFront()
            Application.DoEvents()

        End Sub
        Public RecInp As Object
    End Class

End Class
