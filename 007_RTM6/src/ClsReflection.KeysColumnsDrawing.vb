' Exposes a set of helper methods: schema queries, shared settings, a keyed value store, CSV
' import, process checks and queued drawing on named image containers. GetKeys and GetTableColumns
' pick a catalog query by the provider type registered for the database. They run it on whichever
' SqlClient, OleDb or Odbc connection they are given, restoring the connection's open or closed
' state afterwards. The Draw methods look up an RTMImage by name and append a described shape to
' its CollDrawer collection. Keys for that collection come from the shared DrawObjectCount
' counter, and DrawRefresh asks the container to repaint.
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.odbc
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Ciloci.Flee
Imports Ciloci.Flee.CalcEngine
Imports sharedinterface.sharedinterface
Imports System.IO.Ports
Imports RTM6.ModGlobals
Imports RTM6.ClsReflection
Imports System.Reflection
Imports First.Commons.[Property]
Imports First.Commons

Partial Public Class ClsReflection

    ''' <summary>
    ''' Escapes text for a single-quoted SQL literal by doubling quotes, for example O'Brien becomes
    ''' O''Brien. With backslash set, backslashes are doubled first, so a\b becomes a\\b, which the
    ''' MYSQL branches request.
    ''' </summary>
    Private Function QuoteSqlText(ByVal valore As String, ByVal backslash As Boolean) As String
        If backslash Then valore = Replace(valore, "\", "\\")
        Return Replace(valore, "'", "''")
    End Function

    ''' <summary>
    ''' Returns the primary-key column names of a table as rows with a keyname column. The result is
    ''' whatever ExecuteQuery leaves in lkeys, so a connection of another type, or a failure
    ''' reported by message box, gives back Nothing.
    ''' </summary>
    Public Function GetKeys(ByVal dbase As Object, ByVal dbname As String, ByVal tablename As String) As DataSet

        Dim lkeys As DataSet = Nothing
        Dim querystr As String = ""

        ' The provider is the text before the first | in the runtime-type entry stored under the
        ' upper-cased database name. An unlisted provider leaves querystr empty.
        Select Case UCase(Split(CollDatabasesRutimeType(UCase(dbname)), "|")(0))
            Case "MICROSOFT"

                ' This filters on table name only, so a same-named table in another schema of the
                ' catalog also contributes rows.
                querystr = "SELECT Col.Column_Name as keyname from INFORMATION_SCHEMA.TABLE_CONSTRAINTS Tab, INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE Col " & _
                                "WHERE Col.Constraint_Name = TAB.Constraint_Name AND Col.Table_Name = Tab.Table_Name AND " &
                                "Constraint_Type = 'PRIMARY KEY' AND Col.Table_Name = '" & QuoteSqlText(tablename, False) & "'"

            Case "MYSQL"

                ' MySQL scopes the lookup by passing the database name as table_schema.
                querystr = "" &
                 "SELECT k.column_name as keyname " &
                    "FROM information_schema.table_constraints t JOIN information_schema.key_column_usage k " &
                    "USING(constraint_name,table_schema,table_name) " &
                    "WHERE t.constraint_type='PRIMARY KEY' " &
                        "AND t.table_schema='" & QuoteSqlText(dbname, True) & "' AND t.table_name='" & QuoteSqlText(tablename, True) & "' "

            Case "POSTGRES"

                querystr = "SELECT Col.Column_Name as keyname from INFORMATION_SCHEMA.TABLE_CONSTRAINTS Tab, INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE Col " & _
                "WHERE Col.Constraint_Name = TAB.Constraint_Name AND Col.Table_Name = Tab.Table_Name AND " &
                "Constraint_Type = 'PRIMARY KEY' AND Col.Table_Name = '" & QuoteSqlText(tablename, False) & "'"

        End Select


        ' The three connection blocks below are identical except for the command type. Only the
        ' block matching the runtime type of dbase runs.
        If TypeOf dbase Is SqlConnection Then
            Try
                Dim connwasopen As Boolean = True
                ' The connection is opened here only if needed, and connwasopen records that, so a
                ' caller's already-open connection is left open.
                If dbase.State <> ConnectionState.Open Then
                    dbase.Open()
                    connwasopen = False
                End If
                Dim mysqlc As SqlCommand = dbase.CreateCommand
                mysqlc.CommandText = querystr
                mysqlc.Connection = dbase

                InternalReflection.ExecuteQuery(dbname, mysqlc, lkeys)

                ' The connection is closed only when this method opened it.
                If Not connwasopen Then
                    dbase.close()
                End If
            Catch Err As Exception
                MsgBox(Err.Message.ToString)
            End Try
        End If

        If TypeOf dbase Is OleDbConnection Then
            Try
                Dim connwasopen As Boolean = True
                If dbase.State <> ConnectionState.Open Then
                    dbase.Open()
                    connwasopen = False
                End If
                Dim mysqlc As OleDbCommand = dbase.CreateCommand
                mysqlc.CommandText = querystr
                mysqlc.Connection = dbase

                InternalReflection.ExecuteQuery(dbname, mysqlc, lkeys)

                If Not connwasopen Then
                    dbase.close()
                End If
            Catch Err As Exception
                MsgBox(Err.Message.ToString)
            End Try
        End If

        If TypeOf dbase Is OdbcConnection Then
            Try
                Dim connwasopen As Boolean = True
                If dbase.State <> ConnectionState.Open Then
                    dbase.Open()
                    connwasopen = False
                End If
                Dim mysqlc As OdbcCommand = dbase.CreateCommand
                mysqlc.CommandText = querystr
                mysqlc.Connection = dbase

                InternalReflection.ExecuteQuery(dbname, mysqlc, lkeys)

                If Not connwasopen Then
                    dbase.close()
                End If
            Catch Err As Exception
                MsgBox(Err.Message.ToString)
            End Try
        End If

        Return lkeys

    End Function


    ''' <summary>
    ''' Returns the information_schema.columns rows for a table, with the same provider selection,
    ''' connection handling and Nothing result on failure as GetKeys.
    ''' </summary>
    Public Function GetTableColumns(ByVal dbase As Object, ByVal dbname As String, ByVal tablename As String) As DataSet

        Dim lkeys As DataSet = Nothing
        Dim querystr As String = ""

        Select Case UCase(Split(CollDatabasesRutimeType(UCase(dbname)), "|")(0))
            Case "MICROSOFT"

                ' Only this branch orders rows by ordinal_position. The MYSQL and POSTGRES queries
                ' carry no ORDER BY, so their row order is left to the server.
                querystr = "SELECT * from information_schema.columns WHERE Table_Name = '" & QuoteSqlText(tablename, False) & "' order by ordinal_position"

            Case "MYSQL"

                querystr = "" &
      "SELECT * " &
         "FROM information_schema.columns " &
         "WHERE table_schema='" & QuoteSqlText(dbname, True) & "' AND table_name='" & QuoteSqlText(tablename, True) & "' "

            Case "POSTGRES"

                ' PostgreSQL scopes by table_catalog, which is the database name, while MySQL
                ' scopes by table_schema.
                querystr = "SELECT * from information_schema.columns WHERE table_catalog = '" & QuoteSqlText(dbname, False) & "' AND Table_Name = '" & QuoteSqlText(tablename, False) & "'"

        End Select


        If TypeOf dbase Is SqlConnection Then
            Try
                Dim connwasopen As Boolean = True
                If dbase.State <> ConnectionState.Open Then
                    dbase.Open()
                    connwasopen = False
                End If
                Dim mysqlc As SqlCommand = dbase.CreateCommand
                mysqlc.CommandText = querystr
                mysqlc.Connection = dbase

                InternalReflection.ExecuteQuery(dbname, mysqlc, lkeys)

                If Not connwasopen Then
                    dbase.close()
                End If
            Catch Err As Exception
                MsgBox(Err.Message.ToString)
            End Try
        End If

        If TypeOf dbase Is OleDbConnection Then
            Try
                Dim connwasopen As Boolean = True
                If dbase.State <> ConnectionState.Open Then
                    dbase.Open()
                    connwasopen = False
                End If
                Dim mysqlc As OleDbCommand = dbase.CreateCommand
                mysqlc.CommandText = querystr
                mysqlc.Connection = dbase

                InternalReflection.ExecuteQuery(dbname, mysqlc, lkeys)

                If Not connwasopen Then
                    dbase.close()
                End If
            Catch Err As Exception
                MsgBox(Err.Message.ToString)
            End Try
        End If

        If TypeOf dbase Is OdbcConnection Then
            Try
                Dim connwasopen As Boolean = True
                If dbase.State <> ConnectionState.Open Then
                    dbase.Open()
                    connwasopen = False
                End If
                Dim mysqlc As OdbcCommand = dbase.CreateCommand
                mysqlc.CommandText = querystr
                mysqlc.Connection = dbase

                InternalReflection.ExecuteQuery(dbname, mysqlc, lkeys)

                If Not connwasopen Then
                    dbase.close()
                End If
            Catch Err As Exception
                MsgBox(Err.Message.ToString)
            End Try
        End If

        Return lkeys

    End Function


    ''' <summary>
    ''' MyForm is untyped, so __MyTimer is resolved late-bound at run time, and any form passed must
    ''' expose that member.
    ''' </summary>
    Public Sub FormTopMost(ByVal MyForm)
        MyForm.__MyTimer.Enabled = True
    End Sub

    Public Function GetMyPath() As String
        Return GLOBAL_PATH
    End Function

    ''' <summary>
    ''' The Boolean results are returned through a String return type.
    ''' </summary>
    Public Function IsDemoMode() As String
        If DemoMode Then
            Return True
        End If
        Return False
    End Function

    Public Sub SetMyPath(ByVal lpath As String)
        GLOBAL_PATH = lpath
    End Sub


    ''' <summary>
    ''' Stores the four values in the shared defaults DefButtonUL, DefButtonUR, DefButtonLL and
    ''' DefButtonLR, so they apply to whatever reads those globals afterwards.
    ''' </summary>
    Public Sub SetButtonCorners(ByVal UL As Integer, ByVal UR As Integer, ByVal LL As Integer, ByVal LR As Integer)
        DefButtonUL = UL
        DefButtonUR = UR
        DefButtonLL = LL
        DefButtonLR = LR
    End Sub

    Public Sub ReflRunDll(ByVal nomedll As String, ByVal args As Object)
        ' The DLL name is first resolved through GetRelativePath, and Nothing is passed as
        ' RunDll's third argument.
        RunDll(GetRelativePath(nomedll), args, Nothing)
    End Sub

    ''' <summary>
    ''' Works on the SharedValues store by upper-cased name, so "speed" and "SPEED" address the same
    ''' entry. SET returns True, EXISTS returns whether the name is present, and REMOVE returns
    ''' whether something was removed. GET returns the stored value, and any other operation returns
    ''' Nothing.
    ''' </summary>
    Public Function GestShared(ByVal shname As String, ByVal value As Object, ByVal operation As String) As Object

        Dim retv = Nothing
        shname = UCase(shname)
        Select Case UCase(operation)
            Case "SET"

                ' An existing entry is removed before Add so that SET overwrites instead of adding
                ' a second entry under the same key.
                If SharedValues.Contains(shname) Then
                    SharedValues.Remove(shname)
                End If
                SharedValues.Add(value, shname)
                retv = True

            Case "GET"

                retv = SharedValues.Item(shname)


            Case "EXISTS"

                retv = SharedValues.Contains(shname)

            Case "REMOVE"

                If Not SharedValues.Contains(shname) Then
                    retv = False
                Else
                    SharedValues.Remove(shname)
                    retv = True
                End If

        End Select


        Return retv
    End Function

    ''' <summary>
    ''' Carica le righe di un file CSV o qualsivoglia file di testo diviso per righe
    ''' nella tabella data-bound (indicata dall'oggetto binding_source).
    ''' I valori di ogni riga vengono assegnati alle colonne nell'ordine indicato
    ''' dalla lista di colonne separate da | nella proprieta' __Fields dell'elemento, ad esempio
    '''  binding_source(0).__Fields = "username|first|last" ecc.
    ''' I campi di tipo data vengono verificati prima dell'assegnazione.
    ''' </summary>
    ''' <param name="quale">binding_source che individua la table di destinazione delle righe.</param>
    ''' <param name="nomefile">Nome del file da caricare nella table</param>
    Public Sub AddRowsToRecordBinding(ByVal quale As Object, ByVal nomefile As String)
        ' The whole file is inside one Try. A failing line, such as one with fewer fields than
        ' __Fields lists, is logged to the console and stops the remaining lines, while rows
        ' already filled stay in the source.
        Try
            Dim riga As Integer = -1
            Dim lines As String() = System.IO.File.ReadAllLines(nomefile)
            For Each linea As String In lines
                riga = riga + 1
                ' Rows are addressed below as quale(riga), the line's zero-based index. The row
                ' just added sits at that index only when the binding source started empty.
                quale.AddNew()

                Dim campi As Object() = ParseFileLine(linea)

                Dim indice = -1
                For Each nomec As String In Split(DynaAccessUtils.GetProperty(quale(riga), "__Fields"), "|")
                    indice = indice + 1
                    ' A property counts as a date when its type name contains DATE, such as
                    ' System.DateTime. Those values go through verify_date, and the other values
                    ' are assigned as parsed strings.
                    If InStr(UCase(DynaAccessUtils.GetPropertyType(quale(riga), nomec).ToString), "DATE") > 0 Then
                        DynaAccessUtils.SetProperty(quale(riga), nomec, verify_date(CStr(campi(indice)), 0, ""))
                    Else
                        DynaAccessUtils.SetProperty(quale(riga), nomec, campi(indice))
                    End If
                Next

            Next
        Catch ex As Exception
            ConsWrite("Verify AddRows --> " & nomefile, 0)
            ConsWrite(ex.Message.ToString, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Splits a semicolon-separated line into trimmed fields, treating semicolons inside double
    ''' quotes as text. For example a;"b;c";d gives a, b;c and d. An empty line gives one empty
    ''' field, and a trailing semicolon adds an empty last field.
    ''' </summary>
    Public Function ParseFileLine(ByVal riga As String) As String()

        Dim v As String()
        ' in_apici is 1 while inside a quoted section and 0 outside. Each quote flips it, so a
        ' doubled quote opens and closes again.
        Dim in_apici As Integer = 0
        Dim i As Integer
        Dim stringone As String = ""
        Dim ind As Integer = -1
        Dim lenriga As Integer = Len(riga)

        For i = 1 To lenriga
            Dim ac As String = Mid(riga, i, 1)
            Select Case ac
                Case ";"
                    If in_apici = 0 Then
                        ind = ind + 1
                        ReDim Preserve v(ind)
                        stringone = Trim(stringone)
                        ' When a field starts with a quote, the leading quote and the field's
                        ' final character are dropped. For "b;c" this leaves b;c.
                        If Mid(stringone, 1, 1) = """" Then
                            stringone = Mid(stringone, 2)
                            stringone = Mid(stringone, 1, Len(stringone) - 1)
                        End If
                        v(ind) = stringone
                        stringone = ""
                        ' The separator itself is not appended to the next field.
                        Continue For
                    End If
                Case """"
                    If in_apici = 0 Then
                        in_apici = in_apici + 1
                    Else
                        If in_apici = 1 Then
                            in_apici = in_apici - 1
                        End If
                    End If
            End Select

            stringone = stringone & ac
        Next

        ' The text after the last separator becomes the final field, unwrapped the same way as the
        ' fields inside the loop.
        ind = ind + 1
        ReDim Preserve v(ind)
        stringone = Trim(stringone)
        If Mid(stringone, 1, 1) = """" Then
            stringone = Mid(stringone, 2)
            stringone = Mid(stringone, 1, Len(stringone) - 1)
        End If
        v(ind) = stringone
        stringone = ""

        Return v

    End Function

    Public Function ProcessIsActive(ByVal NomeProcesso As String) As Boolean

        Dim returnvalue As Boolean = False
        For Each p As Process In Process.GetProcesses
            ' ProcessName carries no .exe extension, so the name must be given without it. The
            ' comparison ignores case.
            If UCase(p.ProcessName) = UCase(NomeProcesso) Then
                returnvalue = True
                Exit For
            End If
        Next

        Return returnvalue

    End Function

    Public Function KillProcess(ByVal NomeProcesso As String) As Boolean

        Dim returnvalue As Boolean = False
        ' Kills only the first process whose name matches. Other instances with the same name keep
        ' running, and the result only says whether one was found.
        For Each p As Process In Process.GetProcesses
            If UCase(p.ProcessName) = UCase(NomeProcesso) Then
                p.Kill()
                returnvalue = True
                Exit For
            End If
        Next

        Return returnvalue

    End Function


    Public Sub FormTextPointer(ByVal quale As Integer)

        ' Values below 1 are raised to 1, so the stored pointer is never zero or negative.
        If quale < 1 Then quale = 1
        CurrentTextPointer = quale

    End Sub

    Public Function GetFormTextPointer() As Integer

        Return CurrentTextPointer

    End Function

    Public Function DrawRefresh(oggetto As String) As Boolean

        Dim ret_val As Boolean = True

        ' Every Draw method resolves the target RTMImage by name. When none is found, Exit
        ' Function returns the function's default False.
        Dim miaimage As RTMImage = InternalReflection.GetObjectContainer(oggetto)
        If IsNothing(miaimage) Then
            ret_val = False
            Exit Function
        End If

        miaimage.IntRefresh()
        Return ret_val

    End Function

    Public Function DrawString(oggetto As String, X As Integer, Y As Integer, Testo As String) As Boolean

        Dim ret_val As Boolean = True

        Dim miaimage As RTMImage = InternalReflection.GetObjectContainer(oggetto)
        If IsNothing(miaimage) Then
            ret_val = False
            Exit Function
        End If
        ' WaitForDrawDispose is called on the container before a new item is added to CollDrawer.
        ' The same order holds in every Draw method.
        miaimage.WaitForDrawDispose()
        Dim mystr As New ClsDrawString
        mystr.X = X
        mystr.Y = Y
        mystr.TextString = Testo
        ' The string uses the container's DrawFont and DrawBrush as they are at the time of this
        ' call.
        mystr.DrawFont = miaimage.DrawFont
        mystr.DrawBrush = miaimage.DrawBrush

        Dim mydraw As New ClsGenDraw
        mydraw.Name = oggetto
        mydraw.ObjectType = "STRING"
        mydraw.Order = 1
        mydraw.ObjectClass = mystr
        ' DrawObjectCount is shared by all containers. Keys such as img1:7 are therefore unique
        ' across every Draw call, which Add requires, and they increase in call order.
        DrawObjectCount = DrawObjectCount + 1
        miaimage.CollDrawer.Add(mydraw, oggetto & ":" & DrawObjectCount)

        ' A repaint is triggered here only when the picture box has no image yet. Otherwise the
        ' queued item is not rendered by this call, and DrawRefresh can be used to call
        ' IntRefresh.
        If IsNothing(miaimage.PictureBox1.Image) Then
            miaimage.IntRefresh()
        End If

        Return ret_val

    End Function


    Public Function DrawLine(oggetto As String, X As Integer, Y As Integer, X1 As Integer, Y1 As Integer) As Boolean
        Dim ret_val As Boolean = True

        Dim miaimage As RTMImage = InternalReflection.GetObjectContainer(oggetto)
        If IsNothing(miaimage) Then
            ret_val = False
            Exit Function
        End If

        miaimage.WaitForDrawDispose()
        Dim myline As New ClsDrawLine

        ' A line takes only the container's DrawPen. Ellipses and rectangles also take DrawBrush
        ' for their Fill setting.
        myline.DrawPen = miaimage.DrawPen
        myline.X = X
        myline.Y = Y
        myline.X1 = X1
        myline.Y1 = Y1

        Dim mydraw As New ClsGenDraw
        mydraw.Name = oggetto
        mydraw.ObjectType = "LINE"
        mydraw.Order = 1
        mydraw.ObjectClass = myline
        DrawObjectCount = DrawObjectCount + 1
        miaimage.CollDrawer.Add(mydraw, oggetto & ":" & DrawObjectCount)

        If IsNothing(miaimage.PictureBox1.Image) Then
            miaimage.IntRefresh()
        End If

        Return ret_val
    End Function


    Public Function DrawEllipse(oggetto As String, X As Integer, Y As Integer, X1 As Integer, Y1 As Integer, Fill As Integer) As Boolean
        Dim ret_val As Boolean = True

        Dim miaimage As RTMImage = InternalReflection.GetObjectContainer(oggetto)
        If IsNothing(miaimage) Then
            ret_val = False
            Exit Function
        End If

        miaimage.WaitForDrawDispose()
        Dim myellipse As New ClsDrawEllipse

        myellipse.DrawPen = miaimage.DrawPen
        myellipse.DrawBrush = miaimage.DrawBrush
        myellipse.X = X
        myellipse.Y = Y
        myellipse.X1 = X1
        myellipse.Y1 = Y1
        ' Fill is stored as given, and ClsDrawEllipse decides how it is used when drawn.
        myellipse.Fill = Fill
        Dim mydraw As New ClsGenDraw
        mydraw.Name = oggetto
        mydraw.ObjectType = "ELLIPSE"
        mydraw.Order = 1
        mydraw.ObjectClass = myellipse
        DrawObjectCount = DrawObjectCount + 1
        miaimage.CollDrawer.Add(mydraw, oggetto & ":" & DrawObjectCount)

        If IsNothing(miaimage.PictureBox1.Image) Then
            miaimage.IntRefresh()
        End If

        Return ret_val
    End Function

    Public Function DrawRectangle(oggetto As String, X As Integer, Y As Integer, X1 As Integer, Y1 As Integer, Fill As Integer) As Boolean
        Dim ret_val As Boolean = True

        Dim miaimage As RTMImage = InternalReflection.GetObjectContainer(oggetto)
        If IsNothing(miaimage) Then
            ret_val = False
            Exit Function
        End If

        miaimage.WaitForDrawDispose()
        Dim myrectangle As New ClsDrawRectangle

        myrectangle.DrawPen = miaimage.DrawPen
        myrectangle.DrawBrush = miaimage.DrawBrush
        myrectangle.X = X
        myrectangle.Y = Y
        myrectangle.X1 = X1
        myrectangle.Y1 = Y1
        ' Like the ellipse, the rectangle is described by two coordinate pairs, and Fill is passed
        ' through unchanged.
        myrectangle.Fill = Fill
        Dim mydraw As New ClsGenDraw
        mydraw.Name = oggetto
        mydraw.ObjectType = "RECTANGLE"
        mydraw.Order = 1
        mydraw.ObjectClass = myrectangle
        DrawObjectCount = DrawObjectCount + 1
        miaimage.CollDrawer.Add(mydraw, oggetto & ":" & DrawObjectCount)

        If IsNothing(miaimage.PictureBox1.Image) Then
            miaimage.IntRefresh()
        End If

        Return ret_val
    End Function

    Public Function DrawImage(oggetto As String, Filename As String, X As Integer, Y As Integer, X1 As Integer, Y1 As Integer, Fill As Integer) As Boolean
        Dim ret_val As Boolean = True

        Dim miaimage As RTMImage = InternalReflection.GetObjectContainer(oggetto)
        If IsNothing(miaimage) Then
            ret_val = False
            Exit Function
        End If

        miaimage.WaitForDrawDispose()
        Dim mypicture As New ClsDrawImage

        ' The picture is loaded through LoadImage when the call is made, so the file must be
        ' readable at that point and not only at repaint.
        mypicture.Image = LoadImage(Filename)
        mypicture.X = X
        mypicture.Y = Y
        mypicture.X1 = X1
        mypicture.Y1 = Y1

        Dim mydraw As New ClsGenDraw
        mydraw.Name = oggetto
        mydraw.ObjectType = "IMAGE"
        mydraw.Order = 1
        mydraw.ObjectClass = mypicture
        DrawObjectCount = DrawObjectCount + 1
        miaimage.CollDrawer.Add(mydraw, oggetto & ":" & DrawObjectCount)

        If IsNothing(miaimage.PictureBox1.Image) Then
            miaimage.IntRefresh()
        End If

        Return ret_val
    End Function

End Class
