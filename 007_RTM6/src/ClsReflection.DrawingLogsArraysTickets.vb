' Helpers for a script runtime: queuing drawing commands on named image containers, appending
' timestamped log lines, adding up a named field across lists or a DataSet, comparing files byte
' by byte, date shortcuts, a ticket-level gate around a shared lock, and checking whether a
' database table exists. The drawing methods find their target through GetObjectContainer and
' return False when no container has that name. The ticket routines share TicketLevel,
' DelayStacker, IsTicketStakerEnabled and OperationRun, and a wait call must be paired with a
' completion call for the same level.
Imports System.Threading
Imports Ciloci.Flee
Imports Ciloci.Flee.CalcEngine
Imports System.Management
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports First.Commons.Property

Partial Public Class ClsReflection

#Region " Graphic "


    ''' <summary>
    ''' Queues a pie command on the named image instead of painting it now, and returns False when
    ''' no container is found.
    ''' </summary>
    Public Function DrawPie(ByVal oggetto As String, ByVal X As Integer, ByVal Y As Integer, ByVal X1 As Integer, ByVal Y1 As Integer, Fill As Integer, ByVal StartAngle As Single, ByVal SweepAngle As Single) As Boolean
        DrawPie = True
        Dim miaimage As RTMImage = InternalReflection.GetObjectContainer(oggetto)
        If IsNothing(miaimage) Then
            DrawPie = False
            Exit Function
        End If
        miaimage.WaitForDrawDispose()
        Dim arc As New ClsDrawPie
        ' Pen and brush are read from the image at this point, so DrawPen and DrawBrush must be
        ' called before DrawPie to affect this pie.
        arc.DrawPen = miaimage.drawpen
        arc.drawbrush = miaimage.drawbrush
        arc.x = X
        arc.y = Y
        arc.x1 = X1
        arc.y1 = Y1
        arc.StartAngle = StartAngle
        arc.SweepAngle = SweepAngle
        arc.Fill = Fill

        Dim gendraw As New clsGenDraw
        gendraw.Name = oggetto
        gendraw.Objecttype = "PIE"
        gendraw.order = 1
        gendraw.Objectclass = arc
        ' The counter is raised before the key is built, so each queued command gets a distinct
        ' key such as "img:7".
        DrawObjectCount += 1
        miaimage.colldrawer.add(gendraw, oggetto & ":" & DrawObjectCount)
        ' A refresh is forced only while the picture box has no image yet.
        If IsNothing(miaimage.PictureBox1.Image) Then miaimage.IntRefresh()


    End Function
    ''' <summary>
    ''' Stores the font on the image for later drawing commands; returns False if the container is
    ''' not found.
    ''' </summary>
    Public Function DrawFont(ByVal oggetto As String, ByVal fonte As System.Drawing.Font) As Boolean
        DrawFont = True
        Dim miaimage As RTMImage = InternalReflection.GetObjectContainer(oggetto)
        If IsNothing(miaimage) Then
            DrawFont = False
            Exit Function
        End If
        miaimage.DrawFont = fonte
    End Function
    ''' <summary>
    ''' Replaces the image's brush with a solid brush of the given colour; DrawPie reads this brush
    ''' when it queues a command.
    ''' </summary>
    Public Function DrawBrush(ByVal oggetto As String, ByVal Colore As System.Drawing.Color) As Boolean
        DrawBrush = True
        Dim miaimage As RTMImage = InternalReflection.GetObjectContainer(oggetto)
        If IsNothing(miaimage) Then
            DrawBrush = False
            Exit Function
        End If
        miaimage.DrawBrush = New SolidBrush(Colore)
    End Function
    ''' <summary>
    ''' Replaces the image's pen with a one-pixel pen of the given colour, read by later DrawPie
    ''' calls.
    ''' </summary>
    Public Function DrawPen(ByVal oggetto As String, ByVal Colore As System.Drawing.Color) As Boolean
        DrawPen = True
        Dim miaimage As RTMImage = InternalReflection.GetObjectContainer(oggetto)
        If IsNothing(miaimage) Then
            DrawPen = False
            Exit Function
        End If
        miaimage.DrawPen = New Pen(Colore)
    End Function
    ''' <summary>
    ''' Draws only the outline: a 90 degree arc inside a diameter-by-diameter square at each corner,
    ''' joined by four straight lines that start and stop half a diameter in from the corners. For
    ''' x=0, y=0, width=100, height=50, diameter=20 the top line runs from x=10 to x=90, and the
    ''' corner square moves to (80,0), (80,30) and (0,30).
    ''' </summary>
    Public Sub DrawRoundedRectangle(ByVal objGraphics As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer,
ByVal width As Integer, ByVal height As Integer, ByVal diameter As Integer,
ByVal pen As Pen)

        'Declare a rectangle whose upper left corner is (X, Y) and has width Width and height Height
        'This is the rectangle with an ellipsis at any given corner
        Dim outerrec As RectangleF = New RectangleF(x, y, width, height)

        'Declare a rectangle, this rectangle is the one at the corner/beginning of an arc
        Dim cornerrec As RectangleF = New RectangleF(outerrec.Location, New SizeF(diameter, diameter))

        'Top left corner
        objGraphics.DrawArc(pen, cornerrec, 180, 90)

        'Draw Top
        objGraphics.DrawLine(pen, x + CInt(diameter / 2), y, (x + width) - CInt(diameter / 2), y)

        'Top right corner
        cornerrec.X = outerrec.Right - diameter
        ' GDI+ angles run clockwise from the positive x axis, so 270 to 360 is the top-right
        ' quarter.
        objGraphics.DrawArc(pen, cornerrec, 270, 90)

        'Draw Right
        objGraphics.DrawLine(pen, (x + width), y + CInt(diameter / 2), x + width, (y + height) - CInt(diameter / 2))

        'Bottom right corner
        cornerrec.Y = outerrec.Bottom - diameter
        ' CInt rounds half to even, so an odd diameter of 5 gives an offset of 2 and the lines may
        ' miss the arcs by a pixel.
        objGraphics.DrawArc(pen, cornerrec, 0, 90)

        'Draw Bottom
        objGraphics.DrawLine(pen, x + CInt(diameter / 2), (y + height), (x + width) - CInt(diameter / 2), y + height)

        'Bottom left corner
        cornerrec.X = outerrec.Left
        ' Only X is reset here; Y stays at the bottom edge from the previous corner.
        objGraphics.DrawArc(pen, cornerrec, 90, 90)

        'Draw Left
        objGraphics.DrawLine(pen, x, y + CInt(diameter / 2), x, (y + height) - CInt(diameter / 2))
    End Sub

#End Region

    ''' <summary>
    ''' A missing file is created empty and the caller's message is replaced by "Log created." for
    ''' that call. Every entry is prefixed with CRLF, so the file's first line stays empty.
    ''' </summary>
    Public Sub WriteLog(ByVal percorsofile As String, ByVal messaggio As String)
        If Not System.IO.File.Exists(percorsofile) Then
            System.IO.File.WriteAllText(percorsofile, "")
            messaggio = "Log created."
        End If
        Dim strDate As String = Format(Now, "[yyyy-MM-dd HH:mm:ss]: ")
        System.IO.File.AppendAllText(percorsofile, vbCrLf & strDate & messaggio)
    End Sub
    ''' <summary>
    ''' Kill raises an error for a missing file; here that error, like any other, is shown in a
    ''' message box and not passed on.
    ''' </summary>
    Public Sub DeleteLog(ByVal percorsofile As String)
        Try
            Kill(percorsofile)
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Computes SUMOF, MINOF, MAXOF or AVGOF (any case) over the field named nomecampo. Unsupported
    ''' container types and unknown operations give 0.
    ''' </summary>
    Public Function Array_OPS(ByVal objarray As Object, ByVal nomecampo As String, ByVal operazione As String) As Object
        Dim cont, ret As Object
        ret = 0
        Dim bb As Integer = 0
        Dim ee As Integer = 0
        ' Sets the index range: arrays and binding lists are zero-based, while a VB Collection is
        ' one-based, so bb=1 and ee=Count.
        If TypeOf objarray Is System.Array Then
            ee = UBound(objarray)
        ElseIf TypeOf objarray Is System.ComponentModel.IBindingList Then
            ee = objarray.Count - 1
        ElseIf TypeOf objarray Is Collection Then
            bb = 1
            ee = objarray.Count
        ElseIf TypeOf objarray Is System.Data.DataSet Then
            If CType(objarray, DataSet).Tables.Count = 0 Then
                Array_OPS = 0
                Exit Function
            End If
            ' Only the first table is read; a row whose field cannot be read is skipped by the
            ' empty Catch.
            For cont = 0 To objarray.tables(0).rows.count - 1
                Dim valore
                Try
                    valore = CType(objarray, DataSet).Tables(0).Rows(cont)(nomecampo)
                    ' VarType reports DBNull as vbNull, so null fields are counted as 0.
                    If VarType(valore) = vbNull Then valore = 0
                    Select Case UCase(operazione)
                        Case "SUMOF"
                            ret += valore
                        Case "MINOF"
                            ' cont = 0 makes the first row seed the minimum rather than comparing
                            ' it with the initial 0.
                            If valore < ret Or cont = 0 Then ret = valore
                        Case "MAXOF"
                            If valore > ret Or cont = 0 Then ret = valore
                        Case "AVGOF"
                            bb = 0
                            ' The divisor becomes the full row count, including null and skipped
                            ' rows: values 2, null and 4 give 6 / 3 = 2.
                            ee = CType(objarray, DataSet).Tables(0).Rows.Count - 1
                            ret += valore
                    End Select
                Catch ex As Exception
                End Try

            Next
            If UCase(operazione) = "AVGOF" Then
                ' With zero rows ee is still 0, so the divisor is 1 and the average is 0.
                ret = ret / (ee - bb + 1)
            End If
            Return ret
        Else
            Return ret
        End If
        ' For lists and arrays each element's field is read by name through
        ' DynaAccessUtils.GetProperty.
        Select Case UCase(operazione)
            Case "SUMOF"
                Try
                    ' Any read error ends the loop and shows a message, and ret keeps the partial
                    ' sum.
                    For i As Integer = bb To ee
                        ret += DynaAccessUtils.GetProperty(objarray(i), nomecampo)
                    Next
                Catch
                    MsgBox("ERROR in LIST OPS")
                End Try
            Case "MINOF"
                Try
                    For i As Integer = bb To ee
                        ' The i = bb test seeds the minimum from the first element; OrElse skips
                        ' the property read for it.
                        If i = bb OrElse DynaAccessUtils.GetProperty(objarray(i), nomecampo) < ret Then ret = DynaAccessUtils.GetProperty(objarray(i), nomecampo)
                    Next
                Catch
                    MsgBox("ERROR in LIST OPS")
                End Try
            Case "MAXOF"
                Try
                    For i As Integer = bb To ee
                        If i = bb OrElse DynaAccessUtils.GetProperty(objarray(i), nomecampo) > ret Then ret = DynaAccessUtils.GetProperty(objarray(i), nomecampo)
                    Next
                Catch
                    MsgBox("ERROR in LIST OPS")
                End Try
            Case "AVGOF"
                Try
                    For i As Integer = bb To ee
                        ret += DynaAccessUtils.GetProperty(objarray(i), nomecampo)
                    Next
                    ' Divides by the element count ee - bb + 1, for example 3 for indexes 0 to 2
                    ' or for a Collection holding 3 items.
                    ret = ret / (ee - bb + 1)
                Catch
                    MsgBox("ERROR in LIST OPS")
                End Try
        End Select
        Return ret
    End Function

    ''' <summary>
    ''' An identical path string returns True without opening either file.
    ''' </summary>
    Function FileCompare(ByVal file1 As String, ByVal file2 As String) As Boolean
        Dim b1, b2 As Integer
        If file1 = file2 Then
            Return True
        End If
        ' FileShare.ReadWrite lets the files be read while other processes hold them open for
        ' writing.
        Dim fs1 As New System.IO.FileStream(file1, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
        Dim fs2 As New System.IO.FileStream(file2, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
        ' Files of different lengths cannot match, so the byte loop is skipped.
        If fs1.Length <> fs2.Length Then
            fs1.Close()
            fs2.Close()
            Return False
        End If
        ' Reads one byte from each stream until they differ or ReadByte returns -1 at the end.
        Do
            b1 = fs1.ReadByte()
            b2 = fs2.ReadByte()
        Loop While b1 = b2 And b1 <> -1
        fs1.Close()
        fs2.Close()
        ' The result is True only when both streams reached -1 together, meaning every byte
        ' matched.
        Return ((b1 - b2) = 0)
    End Function

    ''' <summary>
    ''' Takes the first day of the following month and steps back one day; month 12 rolls over to
    ''' month 1 of the next year. February in a leap year gives day 29.
    ''' </summary>
    Public Function GetLastDayOfMonth(ByVal miogiorno As Date) As Date
        Dim mese, ANNO As Integer
        mese = DateAndTime.Month(miogiorno)
        ANNO = DateAndTime.Year(miogiorno)
        If mese = 12 Then
            mese = 1 : ANNO = ANNO + 1
        Else
            mese = mese + 1
        End If
        Return DateAdd(DateInterval.Day, -1, (New Date(ANNO, mese, 1)))
    End Function

    ''' <summary>
    ''' Thin wrapper that passes the string and tipo to verify_date with an empty third argument.
    ''' </summary>
    Public Function StringToDate(ByVal stringa As String, Optional ByVal tipo As Integer = 0) As Date
        Return verify_date(stringa, tipo, "")
    End Function
    Public Function IsTime(ByVal stringa As String) As Boolean
        Return Verify_time(stringa)
    End Function
    ''' <summary>
    ''' Returns the day of the month, from 1 to 31.
    ''' </summary>
    Public Function GetDay(ByVal miadata As Date) As Integer
        Return DateAndTime.Day(miadata)
    End Function

    ''' <summary>
    ''' Any value other than 1 selects level 2, so 0 and 5 both mean SQL critical.
    ''' </summary>
    Public Sub RT_FixTicketLevel(ByVal NewLevel As Integer)
        Console.Write("New Thread Ticket Level: ")
        Select Case NewLevel
            Case 1
                TicketLevel = 1
                Console.WriteLine("Code Critical.")
            Case Else
                TicketLevel = 2
                Console.WriteLine("SQL Critical.")
        End Select

    End Sub

    ''' <summary>
    ''' The stacker is entered only when the requested level matches the current TicketLevel; in
    ''' every other case the call does nothing.
    ''' </summary>
    Public Sub RT_WaitForMyTurnTicketStacker(ByVal level As Integer)
        Select Case TicketLevel
            Case 1
                If level = 1 Then
                    ConsColor(ConsoleColor.Red)
                    ConsWrite("Code critical Lock.", 0)
                    ConsColor(ConsoleColor.Gray)
                    WaitForMyTurnTicketStacker()
                End If
            Case 2
                If level = 2 Then
                    WaitForMyTurnTicketStacker()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Must be called with the same level as the matching wait call. If TicketLevel changes between
    ''' the two calls, this release is skipped.
    ''' </summary>
    Public Sub RT_TurnTicketStackerCompleted(ByVal level As Integer)
        Select Case TicketLevel
            Case 1
                If level = 1 Then
                    ConsColor(ConsoleColor.Green)
                    ConsWrite("Code critical Unlock.", 0)
                    ConsColor(ConsoleColor.Gray)
                    TurnTicketStackerCompleted()
                End If
            Case 2
                If level = 2 Then
                    TurnTicketStackerCompleted()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Stores the new delay in DelayStacker and logs the value in yellow.
    ''' </summary>
    Public Sub RT_FixTicketFrequency(ByVal frequenza As Integer)
        ConsColor(ConsoleColor.Yellow)
        ConsWrite("Thread ticket delay set to: " & frequenza, 0)
        DelayStacker = frequenza
        ConsColor(ConsoleColor.Gray)
    End Sub

    ''' <summary>
    ''' The console message is written before IsTicketStakerEnabled is set.
    ''' </summary>
    Public Sub RT_TicketSetState(ByVal cosa As Boolean)
        ConsColor(ConsoleColor.Yellow)
        ConsWrite(IIf(cosa, "Ticketing enabled.", "Ticketing disabled."), 0)
        ConsColor(ConsoleColor.Gray)
        IsTicketStakerEnabled = cosa
    End Sub

    ''' <summary>
    ''' Reports the shared OperationRun flag as the current lock state.
    ''' </summary>
    Public Function RT_IsLockActive() As Boolean
        RT_IsLockActive = OperationRun
    End Function

    ''' <summary>
    ''' Tries to open the file with an exclusive read-write lock; any failure is reported as in use.
    ''' A file that does not exist gives False.
    ''' </summary>
    Public Function FileInUse(ByVal sFile As String) As Boolean
        FileInUse = False
        If System.IO.File.Exists(sFile) Then
            Dim intFileNum As Int16
            Try
                intFileNum = FreeFile()
                FileOpen(intFileNum, sFile, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                FileClose(intFileNum)

            Catch
                FileInUse = True
            End Try
        End If
    End Function


    ''' <summary>
    ''' Passes arg, which may be Nothing, straight to the clsDocuments constructor.
    ''' </summary>
    Public Function NewDocument(Optional ByVal arg As Object = Nothing) As clsDocuments
        Return New clsDocuments(arg)
    End Function

    ''' <summary>
    ''' Each call creates a new ToolTip with its delays in milliseconds. Only text boxes, buttons,
    ''' labels and images receive it; other types are ignored and errors are swallowed.
    ''' </summary>
    Public Sub SetToolTip(ByVal NomeOggetto As String, ByVal Testo As String)
        Dim mytip As New ToolTip
        mytip.AutoPopDelay = 5000
        mytip.InitialDelay = 500
        mytip.ReshowDelay = 500
        Try
            If TypeOf (GetObjectContainer(NomeOggetto)) Is RTMTextBox Then mytip.SetToolTip(CType(GetObjectContainer(NomeOggetto), RTMTextBox).TextBox1, Testo)
            If TypeOf (GetObjectContainer(NomeOggetto)) Is RTMButton Then mytip.SetToolTip(CType(GetObjectContainer(NomeOggetto), RTMButton).Button1, Testo)
            If TypeOf (GetObjectContainer(NomeOggetto)) Is RTMLabel Then mytip.SetToolTip(CType(GetObjectContainer(NomeOggetto), RTMLabel).Label1, Testo)
            If TypeOf (GetObjectContainer(NomeOggetto)) Is RTMImage Then mytip.SetToolTip(CType(GetObjectContainer(NomeOggetto), RTMImage).PictureBox1, Testo)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Turns each source line into a quoted string expression, with quotes written as C34 and each
    ''' line ending in CR LF. The line say "hi" becomes {"say "} C34 {"hi"} C34 {""} CR LF.
    ''' </summary>
    Public Sub StringBuilderPassTrough(ByVal fileorig As String, ByVal filedest As String)
        Dim Sb As String = ""
        For Each Line As String In System.IO.File.ReadLines(fileorig)
            Line = Replace(Line, """", """} C34 {""")
            Sb &= "{""" & Line & """} CR LF" & vbCrLf
        Next
        System.IO.File.WriteAllText(filedest, Sb)
    End Sub

    ''' <summary>
    ''' The database kind is the first "|" field of the entry stored under the upper-cased name. The
    ''' query counts information_schema columns for the table: Postgres also filters by catalog,
    ''' MySQL by schema, and other kinds by table name only.
    ''' </summary>
    Public Function TableExists(ByVal dbase As Object, ByVal dbname As String, ByVal Qualetabella As String) As Boolean
        Dim arrDB() As String
        TableExists = False
        Dim miaquery As String = ""
        arrDB = Split(CollDatabasesRutimeType.Item(UCase(dbname)), "|")
        ' Single quotes are doubled so that names containing them stay inside the SQL string
        ' literals.
        Dim safeDbName As String = Replace(dbname, "'", "''")
        Dim safeTableName As String = Replace(Qualetabella, "'", "''")
        Select Case UCase(arrDB(0))
            Case "POSTGRES"
                miaquery = "SELECT count(*) FROM information_schema.columns WHERE table_catalog = '" & safeDbName & "' and table_name = '" & safeTableName & "'"
            Case "MYSQL"
                miaquery = "SELECT count(*) FROM information_schema.columns WHERE table_schema = '" & safeDbName & "' and table_name = '" & safeTableName & "'"
            Case Else
                miaquery = "SELECT count(*) FROM information_schema.columns where table_name = '" & safeTableName & "'"
        End Select
        Dim cont As Integer = 0
        ' SqlConnection, OleDbConnection and OdbcConnection are each handled; any other object
        ' leaves the result False.
        If TypeOf dbase Is SqlConnection Then
            Try
                Dim ciseranogia As Boolean = True
                ' A closed connection is opened here and closed again afterwards, while an already
                ' open one is left open.
                If dbase.State <> ConnectionState.Open Then 'IF NOT CONNECTION OPEN, THEN
                    dbase.open()
                    ciseranogia = False ' O APRO
                End If
                Dim mysqlc As SqlCommand
                mysqlc = dbase.CreateCommand
                mysqlc.CommandText = miaquery
                mysqlc.Connection = dbase

                ' A column count above zero means the table exists.
                TableExists = IIf(InternalReflection.ExecuteScalar(dbname, mysqlc, cont) > 0, True, False)

                If Not ciseranogia Then
                    dbase.close()
                End If
            Catch ex As Exception
                ' Errors are shown in a message box and the result stays False.
                MsgBox(ex.Message.ToString)
            End Try
        End If
        If TypeOf dbase Is OleDbConnection Then
            Try
                Dim ciseranogia As Boolean = True
                If dbase.State <> ConnectionState.Open Then 'IF NOT CONNECTION OPEN, THEN
                    dbase.open()
                    ciseranogia = False ' O APRO
                End If
                Dim mysqlc As System.Data.OleDb.OleDbCommand
                mysqlc = dbase.CreateCommand
                mysqlc.CommandText = miaquery
                mysqlc.Connection = dbase

                TableExists = IIf(InternalReflection.ExecuteScalar(dbname, mysqlc, cont) > 0, True, False)

                If Not ciseranogia Then
                    dbase.close()
                End If
            Catch ex As Exception
                MsgBox(ex.Message.ToString)
            End Try
        End If
        If TypeOf dbase Is Odbc.OdbcConnection Then
            Try
                Dim ciseranogia As Boolean = True
                If dbase.State <> ConnectionState.Open Then 'IF NOT CONNECTION OPEN, THEN
                    dbase.open()
                    ciseranogia = False ' O APRO
                End If
                Dim mysqlc As System.Data.Odbc.OdbcCommand
                mysqlc = dbase.CreateCommand
                mysqlc.CommandText = miaquery
                mysqlc.Connection = dbase

                TableExists = IIf(InternalReflection.ExecuteScalar(dbname, mysqlc, cont) > 0, True, False)

                If Not ciseranogia Then
                    dbase.close()
                End If
            Catch ex As Exception
                MsgBox(ex.Message.ToString)
            End Try
        End If

    End Function

End Class
