' Builds Windows Forms screens from a text form definition. NewForm reads the definition from a
' file or from inline text and parses form-level settings and FIELD declarations into
' FieldAttributes objects, keyed in FieldDefinitions. It then rereads the raw lines to find each
' screen's bracketed layout, where the line and column of each [NAME] give a field's grid position
' and span. A third pass builds one Panel per screen, creates a control for each placed field and
' tracks the running extent that sizes the panels and the form. The panels are then attached to
' the given form: directly, inside a TabControl, or as one tab of a shared multi-screen
' TabControl, while PresetImages resolves image tokens and RepaintPanel draws a border in one
' style.
Imports System.IO
Imports System.Threading

''' <summary>
''' Holds the state of one form build. NewForm resets most collections and layout values at its
''' start, but not MULTISCREEN, myforce or ShowInTaskBar, so those three keep any value set by an
''' earlier definition processed with the same instance.
''' </summary>
Public Class ClsFormProcessor


    ''' <summary>
    ''' Set by the MULTISCREEN keyword. Assigning True to this Integer stores -1, and any nonzero
    ''' value makes NewForm attach the screens as a tab page of a TabControl shared by every
    ''' definition loaded into the same form.
    ''' </summary>
    Public MULTISCREEN As Integer = 0

    Public StrLastError As String = ""

    Public Svideo As String = ""

    'Recomposition
    Public ScreenName As Collection = New Collection

    ''' <summary>
    ''' Raw layout text of each screen block, with one entry for each definition line holding '}'.
    ''' The rendering pass uses the same 1-based index for ScreenRows, ScreenName, ScreenBkg and
    ''' ScreenPanel, so entry N of each must describe the same screen.
    ''' </summary>
    Public ScreenRows As Collection = New Collection

    ''' <summary>
    ''' One Panel per ScreenRows entry, added after all of that screen's controls are placed. When
    ''' there is only one, it goes straight onto the form or tab page; otherwise each panel gets its
    ''' own TabPage in an inner TabControl.
    ''' </summary>
    Public ScreenPanel As Collection = New Collection

    ''' <summary>
    ''' Background image text per screen, or an empty string when the SCREEN header has no IMAGE
    ''' clause. The empty entry is still added so that the index stays aligned with ScreenName.
    ''' </summary>
    Public ScreenBkg As Collection = New Collection

    ''' <summary>
    ''' Distinct first segments of FILL sources, keyed by the upper-cased alias, a dot and the
    ''' upper-cased segment. For example, with alias ORD, FILL Orders.Total stores the value Orders
    ''' under key ORD.ORDERS once, however many fields name that source; with no alias the key is
    ''' .ORDERS.
    ''' </summary>
    Public collRecordFill As Collection = New Collection

    ''' <summary>
    ''' FieldAttributes keyed by upper-cased field name, with grid cells keyed as GRID§CELL.
    ''' Enumeration follows declaration order, which sets IdObject numbering and decides which
    ''' controls already exist when a list view resolves LINKEDTO.
    ''' </summary>
    Public FieldDefinitions As Collection = New Collection

    'Redraw offset
    Public BorderOffSet As Integer = 5

    ''' <summary>
    ''' Set by FORCEPOSITION. When true, the form is placed at MyTop and MyLeft exactly as given;
    ''' otherwise a negative side is clamped to 0.
    ''' </summary>
    Public myforce As Boolean = False
    ''' <summary>
    ''' NewForm starts MyTop and MyLeft at -1, meaning no TOP or LEFT keyword. A value above -1 on
    ''' either side switches the form to a manual start position.
    ''' </summary>
    Public MyTop As Integer = 0
    Public MyLeft As Integer = 0

    ''' <summary>
    ''' -2 means no WIDTH keyword and -1 means WIDTH FILL, which becomes the primary screen's
    ''' working-area width minus 50. Any other value fixes both the panel width and the form width.
    ''' </summary>
    Public MyWidth As Integer = -2
    ''' <summary>
    ''' Uses the same encoding as MyWidth, applied to the height of the panels and the form.
    ''' </summary>
    Public MyHeight As Integer = -2

    ''' <summary>
    ''' Cleared by NOCONTROLBOX and copied to the form's ControlBox property in both the single and
    ''' multi-screen branches.
    ''' </summary>
    Public ControlBoxVisible As Boolean = True

    ''' <summary>
    ''' Set by SHOWINTASKBAR and copied to the form. NewForm never resets it, so a true value
    ''' survives into later definitions built with this instance.
    ''' </summary>
    Public ShowInTaskBar As Boolean = False

    'FREEZE
    Public CollFreeze As Collection = New Collection

    ''' <summary>
    ''' Row-freeze rules from FREEZE ROW, one entry per occurrence, whereas CollFreeze holds one
    ''' entry per frozen column. When several row rules name the same grid, the last one in this
    ''' collection becomes that grid's FreezeRowFunct.
    ''' </summary>
    Public CollFreezeRow As Collection = New Collection

    ''' <summary>
    ''' One FREEZE entry. gridname is the most recent DATAGRIDVIEW declared before the FREEZE
    ''' keyword, not necessarily the field that carries it, and fieldname stays Nothing for row
    ''' rules.
    ''' </summary>
    Public Class _GridFreeze

        Public gridname As String

        Public fieldname As String

        ''' <summary>
        ''' For column rules this is the word after IIF. For FREEZE ROW it is the next word after
        ''' the optional IIF. It is passed to the grid unchanged.
        ''' </summary>
        Public iffunct As String

    End Class

    ''' <summary>
    ''' Parsed description of one FIELD. The definition pass fills the attribute values, the layout
    ''' pass sets InScreen, RowAt, ColumnAt and ColumnCount, and the rendering pass reads both to
    ''' build and configure one control.
    ''' </summary>
    Public Class FieldAttributes

        ''' <summary>
        ''' 1-based screen number from the layout pass. It stays 0 when the name never appears in
        ''' brackets, and such a field gets no control of its own; grid cells are still gathered by
        ''' their grid.
        ''' </summary>
        Public InScreen As Integer

        ''' <summary>
        ''' Upper-cased lookup key into FieldDefinitions. For CELL fields it is rewritten to
        ''' GRID§NAME once the type is read.
        ''' </summary>
        Public Name As String

        ''' <summary>
        ''' Name in its written casing. A text box uses it as its QBE field when QBEFIELD is absent.
        ''' </summary>
        Public RealName As String

        ''' <summary>
        ''' 1-based line within the screen block on which the field's bracket appears.
        ''' </summary>
        Public RowAt As Integer

        ''' <summary>
        ''' 1-based character position of the opening '[' on its line, counted after tabs are
        ''' removed.
        ''' </summary>
        Public ColumnAt As Integer

        ''' <summary>
        ''' Characters from '[' to ']' inclusive. It is multiplied by DEFAULT_FIELDS_WIDTH to give
        ''' the default pixel width.
        ''' </summary>
        Public ColumnCount As Integer

        ''' <summary>
        ''' Set by LINES. It multiplies DEFAULT_FIELDS_HEIGHT, and a value above 1 makes a text box
        ''' multiline.
        ''' </summary>
        Public RowCount As Integer = 1


        ''' <summary>
        ''' Stays TextBox when TYPE is missing or names an unknown type.
        ''' </summary>
        Public FieldType As ObjectType = ObjectType.IsATextBox

        ''' <summary>
        ''' Full FILL source text. Only its part before the first dot is registered in
        ''' collRecordFill.
        ''' </summary>
        Public FillField As String

        'Text Box only
        Public Allowed As String = ""
        ''' <summary>
        ''' Input class from ALLOWED: 0 for a character set, 1 integer, 2 date, 3 decimal, 4 file
        ''' and 5 directory. Rendering right-aligns codes 1 and 3 and limits code 2 to ten
        ''' characters.
        ''' </summary>
        Public Contains As Integer = 0
        ''' <summary>
        ''' 1 for UPPER, 2 for LOWER and 0 to leave text as typed. The same codes drive text-box
        ''' casing and the grid's Upper and Lower cell lists.
        ''' </summary>
        Public Casing As Integer = 0
        Public Text As String = ""
        ''' <summary>
        ''' Copied to the text box. For a date field, the limit of 10 replaces it.
        ''' </summary>
        Public MaxLength As Integer = 0

        ''' <summary>
        ''' Set both by QBE and by QBEFIELD.
        ''' </summary>
        Public QbeAllowed As Boolean = False

        Public QbeField As String = ""

        Public Comment As String = ""

        Public FileName As String = ""

        Public IsVisible As Boolean = True

        Public IsReadOnly As Boolean = False

        Public IsDisabled As Boolean = False

        ''' <summary>
        ''' Number after ALLOWED DECIMAL. It stays 0 when that word cannot be evaluated.
        ''' </summary>
        Public NumbDecimal As Integer = 0

        ''' <summary>
        ''' Upper-cased name of the owning grid for CELL fields. It is compared with the grid
        ''' control's name when the grid is built.
        ''' </summary>
        Public CellOfDataGrid As String = ""

        Public NotEmpty As Boolean = False

        ''' <summary>
        ''' 0 keeps the grid-derived width, and any positive value replaces it in the branches that
        ''' honour overrides. Height behaves the same way.
        ''' </summary>
        Public Width As Integer = 0


        Public IsPassword As Boolean = False

        Public RefreshOnKeyDown As Boolean = False

        ''' <summary>
        ''' ALLOW words joined with '|'. Grids read ADDROW and DELETEROW from it.
        ''' </summary>
        Public Allow As String = ""

        ''' <summary>
        ''' File dialog filter, evaluated from the text after ALLOWED FILE.
        ''' </summary>
        Public Filter As String = ""

        ''' <summary>
        ''' Timer interval, which is 500 unless INTERVAL gives another value.
        ''' </summary>
        Public Interval As Integer = 500

        ''' <summary>
        ''' Transparent means no color was given. Labels test this through the color's name, and
        ''' buttons pass the name to SetColors.
        ''' </summary>
        Public cBackColor As Color = Color.Transparent

        Public cForeColor As Color = Color.Transparent

        ''' <summary>
        ''' 1 for CENTER, 2 for RIGHT and 0 for the control's default alignment.
        ''' </summary>
        Public Alignment As Integer = 0

        Public SendBack As Boolean = False

        Public DisableAutoFocus As Boolean = False

        ''' <summary>
        ''' Nothing leaves text boxes with their own font. Buttons and labels then get a fixed bold
        ''' font instead.
        ''' </summary>
        Public FontType As Font = Nothing

        Public disableautoRowEnter As Boolean = False

        ''' <summary>
        ''' Kept only if the directory exists at parse time.
        ''' </summary>
        Public InitialDirectory As String = ""

        Public ImgStretch As Boolean = False

        Public EnableResizeRow As Boolean = False

        Public EnableResizeCol As Boolean = False

        Public MaxDropItems As Integer = 0

        Public TextField As String = ""

        ''' <summary>
        ''' Key names joined with '§'. List views split the text back into CollKeys.
        ''' </summary>
        Public KeyField As String = ""

        ''' <summary>
        ''' Field name of another control. A list view resolves it through that control's Container_
        ''' name on the same panel.
        ''' </summary>
        Public LinkedTo As String = ""

        Public DefaultImage As String = ""

        Public AutoSort As Boolean = True

        Public MinimumHeight As Integer = 0

        Public IpAddress As String = ""

        Public PortNumber As String = ""

        Public AutoRun As Boolean = False

        Public ObjectPath As String = ""
        Public ObjectAs As String = ""

        Public Format As String = ""
        Public AutoRefreshText As Boolean = False

        Public NumbLimits As String = ""

        Public Height As Integer = 0

        ''' <summary>
        ''' -1 keeps the grid-derived top. 0 or more places the control at that pixel offset, in the
        ''' branches that honour overrides.
        ''' </summary>
        Public Top As Integer = -1

        ''' <summary>
        ''' Same rule as Top, applied to the horizontal position.
        ''' </summary>
        Public Left As Integer = -1

    End Class

    ''' <summary>
    ''' Builds the screens described by FormPath and attaches them to lform. FormPath is either a
    ''' file path, optionally quoted, or the definition text itself when it contains '{'.
    ''' FormMultiAlias prefixes collRecordFill keys and names the tab page in multi-screen mode.
    ''' Parsing, layout and rendering must run in that order, because rendering reads positions
    ''' written by the layout pass, and the layout pass finds fields through keys built by parsing.
    ''' When the file cannot be found, a message is shown and the application is terminated.
    ''' </summary>
    Public Sub NewForm(ByVal FormPath As String, ByVal lform As Form, Optional ByVal FormMultiAlias As String = "")

        ' The value set here is not MINIMAL, so RepaintPanel draws nothing unless the style is
        ' changed after this call.
        CurrentFormStyle = "NORNAL"

        ' NameSuffix never changes in this method, so every control name below equals the field
        ' name, with the Container_ prefix where one is used.
        Dim NameSuffix As String = ""

        StrLastError = ""

        Svideo = ""

        ScreenName = New Collection

        ScreenRows = New Collection

        ScreenPanel = New Collection

        ScreenBkg = New Collection

        collRecordFill = New Collection

        FieldDefinitions = New Collection

        BorderOffSet = 5

        ' -1 marks TOP and LEFT as absent. A position only takes effect when one of them rises
        ' above -1.
        MyTop = -1
        MyLeft = -1

        MyWidth = -2
        MyHeight = -2

        ControlBoxVisible = True

        CollFreeze = New Collection

        CollFreezeRow = New Collection

        If Verbose Then
            ConsColor(ConsoleColor.DarkRed)
            ConsWrite("Form: " & FormPath, 0)
            ConsResetColor()
        End If

        FormPath = GetRelativePath(FormPath)

        Dim Ps As New ClsParser
        ' The presence of '{' is the test for inline definition text. The layout pass below
        ' repeats the same test to choose between rereading the file and splitting the text.
        If InStr(FormPath, "{") = 0 Then

            If File.Exists(FormPath.Replace("""", "")) Then
                Ps.IIParse(File.ReadAllText(FormPath.Replace("""", "")))
            Else
                ' When the path is missing, only its last segment is kept and looked up under
                ' Repository, first relative to the working directory and then under GLOBAL_PATH.
                ' For example, C:\x\Orders.frm becomes Repository\Orders.frm.
                Dim arFilename As String() = Split(FormPath.Replace("""", ""), "\")


                Dim altPath As String = "Repository\" & arFilename(UBound(arFilename))

                If File.Exists(altPath) Then
                    FormPath = altPath
                ElseIf File.Exists(GLOBAL_PATH & "\" & altPath) Then
                    FormPath = GLOBAL_PATH & "\" & altPath
                Else
                    ' Neither candidate exists, so the relative path is kept and the check below
                    ' reports only the bare file name.
                    FormPath = altPath
                End If

                ' With no definition, nothing can be built, so the application is terminated
                ' instead of returning an empty form.
                If Not File.Exists(FormPath) Then
                    MsgBox("CRITICAL ERROR: " & arFilename(UBound(arFilename)) & " Not found.", MsgBoxStyle.Critical)
                    InternalReflection.ApplicationTerminate()
                    Exit Sub
                End If


                ' FormPath now holds the resolved path, which the layout pass rereads, so both
                ' passes read the same file.
                Ps.IIParse(File.ReadAllText(FormPath))

            End If
        Else
            Ps.IIParse(FormPath)
        End If

        ' Name of the most recent DATAGRIDVIEW field. CELL fields and FREEZE rules parsed after it
        ' are bound to that grid.
        Dim DatagridName As String = ""

        ' True from a SCREEN header until the next '}' word. The layout drawing inside a screen
        ' block is therefore never read as keywords or fields.
        Dim SkipBorder As Boolean = False

        'LOADING DEFINITIONS

        While Not Ps.IsLastWord

            Dim CurWord As String = Ps.GetNextWord
            Select Case UCase(CurWord)
                Case "SCREEN"

                    Dim ScreenName_ As String = ""
                    ' A braced list gives alternative titles, and CurrentTextPointer picks one,
                    ' falling back to the first entry when the list is shorter. For example, {A,
                    ' B} gives B for pointer 2 and A for pointer 3.
                    If Ps.ViewNextWord = "{" Then
                        Dim Names As New Collection
                        Ps.GetNextWord()
                        ' Each call takes one element up to ',' or '}' and leaves that delimiter
                        ' as the current word, so the loop stops right after the last element.
                        While Ps.GetCurrentWord <> "}"
                            Names.Add(Ps.GetNextUntilWord(",|}", " "))
                        End While

                        If Names.Count < CurrentTextPointer Then
                            ScreenName_ = Names(1)
                        Else
                            ScreenName_ = Names(CurrentTextPointer)
                        End If

                    Else
                        ' Without a list, the title runs up to '{' or to an IMAGE keyword.
                        ScreenName_ = Ps.GetNextUntilWord("{|IMAGE", " ")
                    End If

                    ' IMAGE after the title supplies the background text up to '{'. Otherwise an
                    ' empty entry keeps ScreenBkg aligned with ScreenName.
                    If UCase(Ps.GetCurrentWord()) = "IMAGE" Then
                        ScreenBkg.Add(Ps.GetNextUntilWord("{", " "))
                    Else
                        ScreenBkg.Add("")
                    End If

                    If Verbose Then
                        ConsColor(ConsoleColor.DarkGreen)
                        ConsWrite("Screen: " & ScreenName_, 0)
                        ConsResetColor()

                    End If

                    ScreenName.Add(ScreenName_)

                    SkipBorder = True

                Case "}"
                    ' This '}' ends the skipped region and then falls through the second Select
                    ' without matching any case.
                    SkipBorder = False

            End Select

            If Not SkipBorder Then

                Select Case UCase(CurWord)

                    Case "MULTISCREEN"
                        MULTISCREEN = True

                    Case "FORCEPOSITION"
                        myforce = True

                    Case "OFFSET"
                        ' OFFSET shifts every grid-positioned control right by this many pixels.
                        ' It is also added as the right margin when the panel extent grows.
                        BorderOffSet = InternalReflection.Eval(Ps.GetNextUntilWord(";", " "))

                    Case "TOP"
                        MyTop = InternalReflection.Eval(Ps.GetNextUntilWord(";", " "))

                    Case "LEFT"
                        MyLeft = InternalReflection.Eval(Ps.GetNextUntilWord(";", " "))

                    Case "HEIGHT"

                        MyHeight = -2

                        ' FILL is stored as -1 and only resolved against the screen's working area
                        ' when the form is sized.
                        If UCase(Ps.ViewNextWord) = "FILL" Then
                            Ps.GetNextWord()
                            MyHeight = -1
                        Else
                            MyHeight = InternalReflection.Eval(Ps.GetNextUntilWord(";", " "))
                        End If

                    Case "WIDTH"

                        MyWidth = -2

                        If UCase(Ps.ViewNextWord) = "FILL" Then
                            Ps.GetNextWord()
                            MyWidth = -1
                        Else
                            MyWidth = InternalReflection.Eval(Ps.GetNextUntilWord(";", " "))
                        End If

                    Case "NOCONTROLBOX"
                        ControlBoxVisible = False

                    Case "SHOWINTASKBAR"
                        ShowInTaskBar = True

                    ' A field is written as FIELD name followed by attributes separated by '&' and
                    ' closed by ';'. The name is upper-cased for the key, while RealName keeps the
                    ' written form.
                    Case "FIELD"

                        Dim Fa As New FieldAttributes

                        Fa.Name = UCase(Ps.GetNextWord)
                        Fa.RealName = Ps.GetCurrentWord

                        If Verbose Then ConsWrite("-> Field: " & Fa.Name & ": ", 1)

                        ' An exception while reading attributes is logged, and the partly filled
                        ' field is still registered below.
                        Try
                            While Not Ps.IsLastWord
                                Dim Keyword As String = Ps.GetNextWord
                                Select Case UCase(Keyword)

                                    Case "TYPE", "AS"
                                        ' The type word runs up to ';' or '&'. If it stops on ';',
                                        ' the check after the Select ends the field.
                                        Dim TypeWord As String = UCase(Ps.GetNextUntilWord(";|&", " "))

                                        If Verbose Then ConsWrite(TypeWord, 0)

                                        Select Case TypeWord
                                            Case "OBJECT"
                                                Fa.FieldType = ObjectType.IsAObject
                                            Case "LED"
                                                Fa.FieldType = ObjectType.IsALed
                                            Case "SWITCH"
                                                Fa.FieldType = ObjectType.IsASwitch
                                            Case "TEXTBOX"
                                                Fa.FieldType = ObjectType.IsATextBox
                                            Case "LABEL"
                                                Fa.FieldType = ObjectType.IsALabel
                                            Case "BUTTON"
                                                Fa.FieldType = ObjectType.IsAButton
                                            Case "DATAGRIDVIEW"
                                                ' The grid name is remembered so that later CELL
                                                ' fields and FREEZE rules attach to this grid.
                                                DatagridName = Fa.Name
                                                Fa.FieldType = ObjectType.IsDataGridView
                                            Case "CELL"

                                                ' Prefixing the grid name keeps same-named cells of
                                                ' different grids apart. For example, cell QTY of
                                                ' grid ROWS becomes ROWS§QTY, and a cell declared
                                                ' before any grid becomes §QTY.
                                                Fa.Name = DatagridName & "§" & Fa.Name

                                                Fa.FieldType = ObjectType.IsCellOfDataGridView
                                                Fa.CellOfDataGrid = DatagridName

                                            Case "REPORT"
                                                Fa.FieldType = ObjectType.IsAReport
                                            Case "PROGRESSBAR"
                                                Fa.FieldType = ObjectType.IsAProgressbar
                                            Case "TREEVIEW"
                                                Fa.FieldType = ObjectType.IsATreeView
                                            Case "PICTUREBOX"
                                                Fa.FieldType = ObjectType.IsAPictureBox
                                            Case "TIMER"
                                                Fa.FieldType = ObjectType.IsATimer
                                            Case "LISTVIEW"
                                                Fa.FieldType = ObjectType.IsAListView
                                            Case "SERVER"
                                                Fa.FieldType = ObjectType.IsATCPServer
                                            Case "CLIENT"
                                                Fa.FieldType = ObjectType.IsATCPClient
                                            Case "JOBQUEUE"
                                                Fa.FieldType = ObjectType.IaAJobQueue

                                            Case Else
                                                ' Only a message is written here. FieldType keeps
                                                ' its earlier value, which is TextBox by default.
                                                ConsWrite("Unkwnown type " & TypeWord & ": TextBox selected.", 0)

                                        End Select

                                    Case "FILL"
                                        ' Only the part before the first dot identifies the source
                                        ' registered for the alias. The full text stays in
                                        ' FillField.
                                        Fa.FillField = Ps.GetNextUntilWord(";|&", " ")

                                        Dim F As String() = Split(Fa.FillField, ".")

                                        ' Collection.Add raises an error on a duplicate key, so
                                        ' existing keys are skipped. Exit Select leaves only this
                                        ' Select, and the attribute loop continues.
                                        If collRecordFill.Contains(UCase(FormMultiAlias) & "." & UCase(F(0))) Then
                                            Exit Select
                                        End If

                                        collRecordFill.Add(F(0), UCase(FormMultiAlias) & "." & UCase(F(0)))

                                    Case "IMPORTS"
                                        ' IMPORTS takes the form path INSTANCEOF class. ObjectPath
                                        ' and ObjectAs are later handed to LoadAssemblyExt for
                                        ' OBJECT fields.
                                        Fa.ObjectPath = InternalReflection.Eval(Ps.GetNextUntilWord("INSTANCEOF", " "))
                                        Fa.ObjectAs = InternalReflection.Eval(Ps.GetNextUntilWord("&|;", " "))

                                    '----------------------------------------------

                                    Case "ALLOW"

                                        Dim allo As String

                                        ' Every word up to ';' is collected and joined with '|';
                                        ' for example, ALLOW ADDROW DELETEROW; gives
                                        ' ADDROW|DELETEROW. '&' is not a stop word here, so any
                                        ' later attributes become list items and the field ends at
                                        ' the ';'.
                                        While Not Ps.IsLastWord

                                            allo = Ps.GetNextWord
                                            If allo = ";" Then
                                                Exit While
                                            End If

                                            If Fa.Allow <> "" Then
                                                Fa.Allow &= "|"
                                            End If

                                            Fa.Allow &= allo

                                        End While


                                    Case "LINES"
                                        Fa.RowCount = InternalReflection.Eval(Ps.GetNextUntilWord(";|&", " "))

                                    Case "MAXLENGTH"
                                        Fa.MaxLength = InternalReflection.Eval(Ps.GetNextUntilWord(";|&", " "))

                                    Case "FORMAT"
                                        Fa.Format = InternalReflection.Eval(Ps.GetNextUntilWord(";|&", " "))

                                    Case "ALLOWED"

                                        ' The word after ALLOWED picks a preset character set and
                                        ' a Contains code. Any other word is evaluated and used as
                                        ' the literal set of allowed characters.
                                        Dim Allowed As String = Ps.GetNextWord

                                        Select Case UCase(Allowed)

                                            Case "LIMITS"
                                                ' LIMITS stores its evaluated text in NumbLimits
                                                ' and, through the check after this Select, leaves
                                                ' Allowed untouched.
                                                Fa.NumbLimits = InternalReflection.Eval(Ps.GetNextUntilWord(";|&", " "))

                                            Case "INTEGER"
                                                Allowed = "-0123456789"
                                                Fa.Contains = 1
                                                ' Reads the rest of the attribute up to its
                                                ' terminator, so the outer loop resumes at the next
                                                ' keyword or ends the field on ';'.
                                                Ps.GetNextUntilWord(";|&", " ")

                                            Case "DECIMAL"
                                                Allowed = "-0123456789.,"
                                                Fa.Contains = 3

                                                Try
                                                    ' The word after DECIMAL is the number of decimals;
                                                    ' for example, ALLOWED DECIMAL 2 gives Contains 3
                                                    ' and NumbDecimal 2. If the word cannot be
                                                    ' evaluated, a message is logged and NumbDecimal
                                                    ' stays 0.
                                                    Fa.NumbDecimal = InternalReflection.Eval(Ps.GetNextWord)
                                                Catch
                                                    ConsWrite("Decimal: must specify decimal numbers.", 0)
                                                End Try

                                                Ps.GetNextUntilWord(";|&", " ")

                                            Case "CHAR"
                                                Allowed = "ABCDEFGHIJKLMNOPQRSTUVWXYZ -_.,;:'!?()/=+*[{}*]^"
                                                Fa.Contains = 0

                                                Ps.GetNextUntilWord(";|&", " ")

                                            Case "ALPHA"
                                                Allowed = "ABCDEFGHIJKLMNOPQRSTUVWXYZ -_.,;:'!?()/=+*[{}*]^0123456789"
                                                Fa.Contains = 0

                                                Ps.GetNextUntilWord(";|&", " ")

                                            Case "DATE"
                                                Allowed = "0123456789 ./-"
                                                Fa.Contains = 2

                                                Ps.GetNextUntilWord(";|&", " ")

                                            Case "DIRECTORY"
                                                ' Directory and file fields get an empty character
                                                ' set. Only their Contains codes, 5 and 4, tell them
                                                ' apart.
                                                Allowed = ""
                                                Fa.Contains = 5
                                                Ps.GetNextUntilWord(";|&", " ")

                                            Case "FILE"
                                                Allowed = ""
                                                Fa.Contains = 4
                                                Fa.Filter = InternalReflection.Eval(Ps.GetNextUntilWord(";|&", " "))

                                            Case Else
                                                ' The evaluated text becomes the allowed characters
                                                ' exactly as written, with Contains 0.
                                                Allowed = InternalReflection.Eval(Allowed)
                                                Fa.Contains = 0
                                                Ps.GetNextUntilWord(";|&", " ")
                                        End Select

                                        ' Skipping the assignment for LIMITS keeps any character
                                        ' set an earlier ALLOWED gave the same field.
                                        If UCase(Allowed) = "LIMITS" Then
                                            Exit Select
                                        End If

                                        Fa.Allowed = Allowed

                                    Case "UPPER"
                                        Fa.Casing = 1

                                    Case "LOWER"
                                        Fa.Casing = 2

                                    Case "TEXT"

                                        ' Uses the same brace-list selection by CurrentTextPointer
                                        ' as screen titles. Here each alternative is evaluated
                                        ' before one is chosen.
                                        If Ps.ViewNextWord = "{" Then

                                            Dim Msg As New Collection

                                            Ps.GetNextWord()
                                            While Ps.GetCurrentWord <> "}"
                                                Msg.Add(InternalReflection.Eval(Ps.GetNextUntilWord(",|}", " ")))
                                            End While

                                            If Msg.Count < CurrentTextPointer Then
                                                Fa.Text = Msg(1)
                                            Else
                                                Fa.Text = Msg(CurrentTextPointer)
                                            End If

                                        Else

                                            Fa.Text = InternalReflection.Eval(Ps.GetNextUntilWord("&|;", " "))

                                        End If

                                    Case "QBE"
                                        Fa.QbeAllowed = True

                                    Case "QBEFIELD"
                                        Fa.QbeAllowed = True
                                        Fa.QbeField = Ps.GetNextUntilWord("&|;", " ")

                                    Case "COMMENT"

                                        ' The comment is chosen the same way as TEXT, from an
                                        ' evaluated brace list or a single evaluated value.
                                        If Ps.ViewNextWord = "{" Then

                                            Dim Msg As New Collection

                                            Ps.GetNextWord()
                                            While Ps.GetCurrentWord <> "}"
                                                Msg.Add(InternalReflection.Eval(Ps.GetNextUntilWord(",|}", " ")))
                                            End While

                                            If Msg.Count < CurrentTextPointer Then
                                                Fa.Comment = Msg(1)
                                            Else
                                                Fa.Comment = Msg(CurrentTextPointer)
                                            End If

                                        Else
                                            Fa.Comment = InternalReflection.Eval(Ps.GetNextUntilWord("&|;", " "))
                                        End If

                                    Case "IMAGE"

                                        ' STRETCH counts only when it comes directly after IMAGE.
                                        If UCase(Ps.ViewNextWord) = "STRETCH" Then
                                            Ps.GetNextWord()
                                            Fa.ImgStretch = True
                                        End If

                                        Dim imgName As String = Ps.GetNextUntilWord("&|;", " ")

                                        ' A leading quote marks a file path, while an unquoted
                                        ' word is a preset token resolved by PresetImages.
                                        If Mid(imgName, 1, 1) = """" Then

                                            Fa.FileName = GetRelativePath(Replace(InternalReflection.Eval(imgName), """", ""))

                                            If File.Exists(Fa.FileName) Then
                                                Exit Select
                                            Else
                                                ' A path that does not exist is replaced by
                                                ' Repository\ plus its file name, and the new path
                                                ' is not checked. For example, "D:\pics\logo.png"
                                                ' becomes Repository\logo.png.
                                                Dim arFilename As String() = Split(Fa.FileName, "\")

                                                Fa.FileName = "Repository\" & arFilename(UBound(arFilename))

                                            End If


                                        Else
                                            Fa.FileName = PresetImages(imgName)
                                        End If

                                    Case "IPADDRESS"
                                        ' Kept as text. TCP fields only pass the address and port
                                        ' on when AUTORUN is set.
                                        Fa.IpAddress = Ps.GetNextUntilWord("&|;", " ")

                                    Case "PORT"
                                        Fa.PortNumber = Ps.GetNextUntilWord("&|;", " ")

                                    Case "AUTORUN"
                                        Fa.AutoRun = True

                                    Case "HIDE"
                                        Fa.IsVisible = False

                                    Case "READONLY"
                                        Fa.IsReadOnly = True

                                    Case "DISABLED"
                                        Fa.IsDisabled = True

                                    Case "NOTEMPTY"
                                        Fa.NotEmpty = True

                                    Case "WIDTH"
                                        Fa.Width = InternalReflection.Eval(Ps.GetNextUntilWord("&|;", " "))

                                    Case "HEIGHT"
                                        Fa.Height = InternalReflection.Eval(Ps.GetNextUntilWord("&|;", " "))

                                    Case "TOP"
                                        Fa.Top = InternalReflection.Eval(Ps.GetNextUntilWord("&|;", " "))

                                    Case "LEFT"
                                        Fa.Left = InternalReflection.Eval(Ps.GetNextUntilWord("&|;", " "))

                                    Case "PASSWORD"
                                        Fa.IsPassword = True

                                    Case "REFRESHONKEYDOWN"
                                        Fa.RefreshOnKeyDown = True

                                    Case "INTERVAL"
                                        Fa.Interval = InternalReflection.Eval(Ps.GetNextUntilWord("&|;", " "))

                                    Case "NOAUTOFOCUS"
                                        Fa.DisableAutoFocus = True

                                    Case "BACKCOLOR"
                                        ' Color.FromName accepts known color names. An unknown
                                        ' name yields a color whose Name is the text itself, which
                                        ' the label branch relies on when it strips a Color.
                                        ' prefix.
                                        Fa.cBackColor = Color.FromName(Ps.GetNextUntilWord("&|;", " "))

                                    Case "FORECOLOR"
                                        Fa.cForeColor = Color.FromName(Ps.GetNextUntilWord("&|;", " "))

                                    Case "ALIGNMENT"

                                        ' Anything other than CENTER or RIGHT leaves Alignment at
                                        ' 0.
                                        Dim AlignWord As String = UCase(Ps.GetNextUntilWord("&|;", " "))

                                        Select Case AlignWord

                                            Case "CENTER"
                                                Fa.Alignment = 1

                                            Case "RIGHT"
                                                Fa.Alignment = 2

                                        End Select

                                    Case "SENDBACK"
                                        Fa.SendBack = True
                                        ' Any text after SENDBACK up to the terminator is read and
                                        ' discarded.
                                        Ps.GetNextUntilWord("&|;", " ")

                                    Case "DISABLEAUTOROWENTER"
                                        Fa.disableautoRowEnter = True

                                    Case "ENABLERESIZEROWS"
                                        Fa.EnableResizeRow = True

                                    Case "ENABLERESIZECOLUMNS"
                                        Fa.EnableResizeCol = True

                                    Case "MINIMUMHEIGHT"
                                        Fa.MinimumHeight = Ps.GetNextUntilWord("&|;", " ")

                                    Case "FREEZE"

                                        ' FREEZE ROW [IIF] word records one row rule for the
                                        ' current grid. The terminator is left unread, so the next
                                        ' loop pass reads it and ends the field on ';'.
                                        If UCase(Ps.ViewNextWord) = "ROW" Then
                                            Ps.GetNextWord()

                                            If UCase(Ps.ViewNextWord) = "IIF" Then Ps.GetNextWord()

                                            Dim GF As New _GridFreeze
                                            GF.gridname = DatagridName
                                            GF.iffunct = Ps.GetNextWord()
                                            CollFreezeRow.Add(GF)

                                            Exit Select
                                        End If

                                        'Grid
                                        While True
                                            ' FREEZE col [IIF cond] col ... adds one column rule
                                            ' per name until ';' or '&'. For example, FREEZE A IIF
                                            ' F B; gives (A, F) and (B, Nothing).
                                            Dim nextone As String = UCase(Ps.GetNextWord)

                                            If nextone = ";" OrElse nextone = "&" Then Exit While

                                            Dim GF As New _GridFreeze

                                            GF.gridname = DatagridName
                                            GF.fieldname = Ps.GetCurrentWord

                                            If UCase(Ps.ViewNextWord) = "IIF" Then
                                                Ps.GetNextWord()
                                                GF.iffunct = Ps.GetNextWord()
                                            End If

                                            CollFreeze.Add(GF)

                                        End While

                                    Case "INITIALDIRECTORY"
                                        Dim path As String = Replace(Ps.GetNextUntilWord("&|;", " "), """", "")

                                        'If path a directory
                                        If Not IO.Directory.Exists(path) Then Exit Select

                                        Fa.InitialDirectory = path

                                    Case "FONT"
                                        ' FONT takes a name, a size and a style. The name and size
                                        ' are single words and the style runs to the terminator,
                                        ' so FONT "Arial" 9 BOLD gives a bold font, while an
                                        ' unknown or missing style gives a regular one.
                                        Dim FontName As String = InternalReflection.Eval(Ps.GetNextWord())
                                        Dim FontSize As Single = InternalReflection.Eval(Ps.GetNextWord())

                                        Dim StyleWord As String = UCase(Ps.GetNextUntilWord("&|;", " "))

                                        Select Case StyleWord

                                            Case "REGULAR"
                                                Fa.FontType = New Font(FontName, FontSize, FontStyle.Regular)

                                            Case "BOLD"
                                                Fa.FontType = New Font(FontName, FontSize, FontStyle.Bold)

                                            Case "STRIKEOUT"
                                                Fa.FontType = New Font(FontName, FontSize, FontStyle.Strikeout)

                                            Case "UNDERLINE"
                                                Fa.FontType = New Font(FontName, FontSize, FontStyle.Underline)

                                            Case "ITALIC"
                                                Fa.FontType = New Font(FontName, FontSize, FontStyle.Italic)

                                            Case Else
                                                Fa.FontType = New Font(FontName, FontSize)

                                        End Select

                                    Case "TEXTFIELD"
                                        Fa.TextField = Ps.GetNextUntilWord("&|;", " ")

                                    Case "KEYFIELD"

                                        ' Commas are skipped and names are joined with '§' until
                                        ' '&' or ';'. For example, KEYFIELD ID, CODE; gives
                                        ' ID§CODE.
                                        Dim kx As String = ""

                                        While True
                                            Dim nextone As String = (Ps.GetNextWord)

                                            If nextone = "," Then Continue While

                                            If nextone = "&" OrElse nextone = ";" Then
                                                Exit While
                                            End If

                                            If kx <> "" Then
                                                kx &= "§"
                                            End If

                                            kx &= nextone

                                        End While

                                        Fa.KeyField = kx

                                    Case "DEFAULTIMAGE"
                                        Fa.DefaultImage = InternalReflection.Eval(Ps.GetNextUntilWord("&|;", " "))

                                    Case "NOAUTOSORT"
                                        Fa.AutoSort = False

                                    Case "MAXDROPITEMS"
                                        Fa.MaxDropItems = InternalReflection.Eval(Ps.GetNextUntilWord("&|;", " "))

                                    Case "LINKEDTO"
                                        Fa.LinkedTo = Ps.GetNextUntilWord("&|;", " ")

                                    ' ';' ends the field, while '&' is only a separator and
                                    ' matches the empty case below.
                                    Case ";"
                                        Exit While

                                    Case "&"

                                    Case Else
                                        ConsWrite("Unknown attribute: " & Keyword, 0)

                                End Select

                                ' Handlers that read up to ';' leave it as the current word, so
                                ' the field also ends here without another read.
                                If Ps.GetCurrentWord = ";" Then
                                    Exit While
                                End If

                            End While
                        Catch ex As Exception
                            ConsColor(ConsoleColor.Red)
                            ConsWrite(ex.Message.ToString, 0)
                            ConsColor(ConsoleColor.Gray)
                        End Try


                        Try
                            ' Collection keys are unique and compared without regard to case, so a
                            ' second field with the same name raises an error here. It is logged,
                            ' the first definition is kept and the build pauses for two seconds.
                            FieldDefinitions.Add(Fa, Fa.Name)
                        Catch ex As Exception

                            ConsWrite("", 0)
                            ConsWrite(ex.Message.ToString, 0)
                            ConsWrite("", 0)

                            Thread.Sleep(2000)
                        End Try


                End Select

            End If

        End While

        If Verbose Then
            ConsWrite("End of fields definition.", 0)
        End If

        'FORM CALCULATION
        Dim CopySt As Boolean = False
        Dim RowLine As String = ""

        ' The layout pass rereads raw lines because it needs character columns. A line with '{'
        ' starts copying but is not copied itself, the next line with '}' closes the block, and
        ' each line between is kept with vbCrLf. A line holding both braces counts as a start.
        ' Every closing line adds a ScreenRows entry, whether or not it closes a SCREEN block.
        For Each ln As String In If(InStr(FormPath, "{") = 0, IO.File.ReadAllLines(FormPath.Replace("""", "")), Split(Replace(FormPath, vbCr, ""), vbLf))

            If InStr(ln, "{") > 0 Then

                CopySt = True

            ElseIf InStr(ln, "}") > 0 Then

                CopySt = False

                ScreenRows.Add(RowLine)
                RowLine = ""

            Else
                If CopySt Then RowLine &= ln & vbCrLf
            End If

        Next

        ' CurCol is 0 when no '[' is open, and a ']' seen then is ignored.
        Dim CurCol As Integer = 0
        Dim CurLabel As String = ""
        Dim ScreenCount As Integer = 0

        For Each line As String In ScreenRows

            ScreenCount += 1

            CurCol = 0
            Dim LineNumber As Integer = 0
            ' After LF is removed, splitting on CR yields one string per copied line plus an empty
            ' one at the end, so LineNumber is the 1-based line within the block. Tabs are removed
            ' first, so a tab never occupies a column.
            line = Replace(line, vbLf, "")
            line = Replace(line, vbTab, "")

            Try
                For Each Ln As String In Split(line, vbCr)
                    LineNumber += 1
                    For i As Integer = 1 To Len(Ln)

                        ' A "[" starts a new name; every character after it other than "]" or a
                        ' space is appended to CurLabel, and the "]" looks the name up.
                        Select Case Mid(Ln, i, 1)
                            Case "["
                                CurCol = i
                                CurLabel = ""
                                Continue For
                            Case "]"
                                If CurCol <= 0 Then Continue For
                                CurLabel = UCase(CurLabel)
                                If Verbose Then ConsWrite(CurLabel & " -> locate.", 0)
                                ' An unknown name is logged and the build pauses two seconds. The
                                ' bracket state is still reset below, so the next field parses
                                ' normally.
                                If Not FieldDefinitions.Contains(CurLabel) Then
                                    ConsWrite("Label '" & CurLabel & "' not Found.", 0)
                                    Thread.Sleep(2000)
                                Else
                                    Dim FF As FieldAttributes = FieldDefinitions.Item(CurLabel)
                                    ' Setting InScreen is what marks the field for rendering on
                                    ' this screen. A name bracketed more than once keeps only its
                                    ' last position.
                                    FF.InScreen = ScreenCount
                                    ' The span counts both brackets. For example, '[NAME  ]'
                                    ' opening at character 3 closes at 10, giving ColumnAt 3 and
                                    ' ColumnCount 8; spaces widen the field but are not part of
                                    ' its name.
                                    FF.ColumnCount = i - CurCol + 1
                                    FF.RowAt = LineNumber
                                    FF.ColumnAt = CurCol
                                End If
                                CurCol = 0
                                CurLabel = ""
                                Continue For
                            Case " "
                                Continue For
                        End Select

                        CurLabel &= Mid(Ln, i, 1)

                    Next
                Next
            Catch ex As Exception
                ' A failure inside one screen block is logged, and the remaining blocks are still
                ' scanned.
                ConsColor(ConsoleColor.Red)
                ConsWrite(ex.Message.ToString, 0)
                ConsColor(ConsoleColor.Gray)
            End Try
        Next

        'RECOMPOSITION

        Dim MaxWidth, MaxHeight, LastComp, ScreenNumber As Integer

        ' MaxWidth and MaxHeight are set once before the screen loop and never reset. Each panel
        ' and the final form size therefore reflect the largest extent reached on this screen or
        ' any earlier one. LastComp numbers rendered controls across all screens.
        MaxWidth = 0
        MaxHeight = 0
        LastComp = 0
        ScreenNumber = 0

        For Each line As String In ScreenRows

            ' ScreenNumber is the 1-based screen index; it matches the InScreen values set by the
            ' layout pass and the order of ScreenBkg.
            ScreenNumber += 1

            'Create main panel to contain all object
            Dim MainPanel As New Panel
            MainPanel.Name = "__EVBEFEN_MainPanel__" & ScreenNumber

            If ScreenBkg(ScreenNumber) <> "" Then
                ' Quotes are stripped from the background text before loading, and the image is
                ' stretched over the whole panel.
                MainPanel.BackgroundImage = InternalReflection.LoadImage(Replace(ScreenBkg(ScreenNumber), """", ""))
                MainPanel.BackgroundImageLayout = ImageLayout.Stretch
            End If

            MainPanel.Top = 0
            MainPanel.Left = 0

            ' Each screen walks the whole FieldDefinitions list and keeps only fields whose
            ' InScreen matches, so controls are added to a panel in declaration order.
            For Each Ctrl As FieldAttributes In FieldDefinitions
                If Verbose Then ConsWrite("[Rendering: " & Ctrl.Name, 1)

                If Ctrl.InScreen = ScreenNumber Then

                    'COMPONENT IMPORT
                    '----------------------------------------------------------------

                    LastComp += 1

                    ' LastComp has just been incremented, so IdObject runs 1, 2, 3 and so on over
                    ' rendered fields in declaration order, continuing across screens.
                    Select Case Ctrl.FieldType
                        '-----------------LOADING OBJECT---------------------------------
                        Case ObjectType.IsAObject
                            ' The loaded object is late-bound, so Name, IdObject, Initialize and
                            ' the layout members are resolved at run time, and a missing member
                            ' raises an exception. This branch always uses grid geometry and
                            ' ignores WIDTH, HEIGHT, TOP and LEFT.
                            Dim FObject As Object = LoadAssemblyExt(Ctrl.ObjectPath, Ctrl.ObjectAs)

                            FObject.Name = "Container_" & Ctrl.Name & NameSuffix
                            FObject.IdObject = LastComp

                            If Ctrl.cBackColor <> Color.Transparent Then
                                FObject.BackColor = Ctrl.cBackColor
                            End If

                            If Ctrl.cForeColor <> Color.Transparent Then
                                FObject.ForeColor = Ctrl.cForeColor
                            End If

                            ' Pixel size is the span times the default cell size. For example,
                            ' ColumnCount 8 and RowCount 1 give 8 * DEFAULT_FIELDS_WIDTH by
                            ' DEFAULT_FIELDS_HEIGHT.
                            FObject.Initialize(Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH, Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT)

                            ' Rows and columns are 1-based, so row 1 sits at the top edge. The
                            ' column position also adds BorderOffSet; for example, ColumnAt 5 with
                            ' offset 5 gives 4 * DEFAULT_FIELDS_WIDTH + 5.
                            FObject.Top = (Ctrl.RowAt - 1) * DEFAULT_FIELDS_HEIGHT
                            FObject.Left = (Ctrl.ColumnAt - 1) * DEFAULT_FIELDS_WIDTH + BorderOffSet

                            FObject.Enabled = Not Ctrl.IsDisabled

                            MainPanel.Controls.Add(FObject)

                            ' When the right extent grows, BorderOffSet is added as a margin; for
                            ' example, Left 105 and width 200 with offset 5 make MaxWidth 310. The
                            ' bottom extent gets no margin.
                            If FObject.Left + (Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH) > MaxWidth Then
                                MaxWidth = FObject.Left + (Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH) + BorderOffSet
                            End If

                            If FObject.Top + (Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT) > MaxHeight Then
                                MaxHeight = FObject.Top + (Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT)
                            End If

                            '-----------------LOADING LED---------------------------------
                        Case ObjectType.IsALed
                            ' LEDs follow the OBJECT geometry, using grid-derived size and
                            ' position only.
                            Dim ALed As New RTMLed

                            ALed.Name = "Container_" & Ctrl.Name & NameSuffix
                            ALed.PictureBox1.Name = Ctrl.Name & NameSuffix

                            ALed.IdObject = LastComp

                            If Ctrl.cBackColor <> Color.Transparent Then
                                ALed.BackColor = Ctrl.cBackColor
                            End If

                            If Ctrl.cForeColor <> Color.Transparent Then
                                ALed.ForeColor = Ctrl.cForeColor
                            End If

                            ALed.Initialize(Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH, Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT)

                            ALed.Top = (Ctrl.RowAt - 1) * DEFAULT_FIELDS_HEIGHT
                            ALed.Left = (Ctrl.ColumnAt - 1) * DEFAULT_FIELDS_WIDTH + BorderOffSet

                            ALed.Enabled = Not Ctrl.IsDisabled

                            MainPanel.Controls.Add(ALed)

                            If ALed.Left + (Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH) > MaxWidth Then
                                MaxWidth = ALed.Left + (Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH) + BorderOffSet
                            End If

                            If ALed.Top + (Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT) > MaxHeight Then
                                MaxHeight = ALed.Top + (Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT)
                            End If

                            '-----------------LOADING TEXTBOX---------------------------------
                        Case ObjectType.IsATextBox
                            Dim BText As New RTMTextBox

                            ' The container takes Container_ plus the field name, while both the
                            ' inner text box and the check box take the field name itself.
                            BText.Name = "Container_" & Ctrl.Name & NameSuffix
                            BText.IdObject = LastComp
                            BText.TextBox1.Name = Ctrl.Name & NameSuffix
                            BText.CheckBox1.Name = Ctrl.Name & NameSuffix
                            BText.__Contains = Ctrl.Contains
                            BText.AutoRefreshText = Ctrl.AutoRefreshText

                            If Ctrl.cBackColor <> Color.Transparent Then
                                BText.TextBox1.BackColor = Ctrl.cBackColor
                            End If

                            If Ctrl.cForeColor <> Color.Transparent Then
                                BText.TextBox1.ForeColor = Ctrl.cForeColor
                            End If

                            BText.NumbLimits = Ctrl.NumbLimits

                            ' Explicit WIDTH or HEIGHT above 0 and TOP or LEFT above -1 replace
                            ' the grid values. The same pattern repeats in every later branch
                            ' except the TCP one.
                            Dim FWidth As Integer = Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH
                            Dim FHeight As Integer = Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT

                            If Ctrl.Width > 0 Then FWidth = Ctrl.Width
                            If Ctrl.Height > 0 Then FHeight = Ctrl.Height

                            BText.Initialize(FWidth, FHeight)


                            Dim FTop As Integer = (Ctrl.RowAt - 1) * DEFAULT_FIELDS_HEIGHT
                            Dim Fleft As Integer = (Ctrl.ColumnAt - 1) * DEFAULT_FIELDS_WIDTH + BorderOffSet

                            ' TOP 0 counts as an explicit position, because only -1 marks the
                            ' value as unset.
                            If Ctrl.Top > -1 Then FTop = Ctrl.Top
                            If Ctrl.Left > -1 Then Fleft = Ctrl.Left

                            BText.Top = FTop
                            BText.Left = Fleft

                            BText.AllowedChars = Ctrl.Allowed
                            BText.NotEmpty = Ctrl.NotEmpty

                            BText.RefreshFillOnKeyDown = Ctrl.RefreshOnKeyDown

                            If Ctrl.IsPassword Then
                                BText.TextBox1.UseSystemPasswordChar = True
                            End If

                            ' Casing 1 selects upper case, and any other positive value selects
                            ' lower case.
                            If Ctrl.Casing > 0 Then
                                If Ctrl.Casing = 1 Then
                                    BText.TextBox1.CharacterCasing = CharacterCasing.Upper
                                Else
                                    BText.TextBox1.CharacterCasing = CharacterCasing.Lower
                                End If
                            End If

                            BText.DefaultText = Ctrl.Text

                            If Not IsNothing(Ctrl.FontType) Then
                                BText.TextBox1.Font = Ctrl.FontType
                            End If

                            ' MaxLength is set before the Contains switch, so a date field's limit
                            ' of 10 replaces any MAXLENGTH.
                            BText.TextBox1.MaxLength = Ctrl.MaxLength

                            ' Numeric fields are always right-aligned and date fields ignore
                            ' ALIGNMENT. Only the remaining kinds use CENTER or RIGHT.
                            Select Case Ctrl.Contains
                                Case 1, 3 ' Numbers only
                                    BText.TextBox1.TextAlign = HorizontalAlignment.Right
                                Case 2 ' Date only
                                    BText.TextBox1.MaxLength = 10
                                Case Else
                                    Select Case Ctrl.Alignment
                                        Case 1 'Center
                                            BText.TextBox1.TextAlign = HorizontalAlignment.Center
                                        Case 2 'Right
                                            BText.TextBox1.TextAlign = HorizontalAlignment.Right
                                    End Select
                            End Select

                            BText.QbeAllowed = Ctrl.QbeAllowed
                            BText.Filter = Ctrl.Filter
                            BText.InitialDirectory = Ctrl.InitialDirectory

                            ' Without QBEFIELD, the field's written name serves as the QBE column.
                            If Ctrl.QbeField = "" Then
                                BText.QbeField = Ctrl.RealName
                            Else
                                BText.QbeField = Ctrl.QbeField
                            End If

                            BText.Comment = Ctrl.Comment
                            BText.NumbDecimal = Ctrl.NumbDecimal

                            BText.TextBox1.Visible = Ctrl.IsVisible
                            BText.TextBox1.ReadOnly = Ctrl.IsReadOnly
                            BText.Enabled = Not Ctrl.IsDisabled

                            ' Disabled, read-only or hidden boxes leave the tab order. For the
                            ' rest, the inner TextBox1 is made a tab stop.
                            If Ctrl.IsDisabled Or Ctrl.IsReadOnly Or Not Ctrl.IsVisible Then
                                BText.TabStop = False
                                BText.TextBox1.TabStop = False
                            Else
                                BText.TextBox1.TabStop = True
                            End If

                            ' LINES above 1 makes the box multiline, with word wrap and a vertical
                            ' scroll bar.
                            If Ctrl.RowCount > 1 Then
                                BText.TextBox1.Multiline = True
                                BText.TextBox1.WordWrap = True
                                BText.TextBox1.ScrollBars = ScrollBars.Vertical
                            End If

                            MainPanel.Controls.Add(BText)

                            If BText.Left + FWidth > MaxWidth Then
                                MaxWidth = BText.Left + FWidth + BorderOffSet
                            End If

                            If BText.Top + FHeight > MaxHeight Then
                                MaxHeight = BText.Top + FHeight
                            End If

                            '-----------------LOADING SWITCH---------------------------------
                        Case ObjectType.IsASwitch
                            ' The switch uses the same size and position rules as the text box,
                            ' and it honours HIDE and DISABLED.
                            Dim FSwitch As New RTMSwitch

                            FSwitch.Name = "Container_" & Ctrl.Name & NameSuffix
                            FSwitch.IdObject = LastComp

                            FSwitch.PictureBox1.Name = Ctrl.Name & NameSuffix

                            Dim FWidth As Integer = Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH
                            Dim FHeight As Integer = Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT

                            If Ctrl.Width > 0 Then FWidth = Ctrl.Width
                            If Ctrl.Height > 0 Then FHeight = Ctrl.Height

                            FSwitch.Initialize(FWidth, FHeight)

                            Dim FTop As Integer = (Ctrl.RowAt - 1) * DEFAULT_FIELDS_HEIGHT
                            Dim Fleft As Integer = (Ctrl.ColumnAt - 1) * DEFAULT_FIELDS_WIDTH + BorderOffSet

                            If Ctrl.Top > -1 Then FTop = Ctrl.Top
                            If Ctrl.Left > -1 Then Fleft = Ctrl.Left

                            FSwitch.Top = FTop
                            FSwitch.Left = Fleft

                            FSwitch.Visible = Ctrl.IsVisible
                            FSwitch.Enabled = Not Ctrl.IsDisabled

                            MainPanel.Controls.Add(FSwitch)

                            If FSwitch.Left + FWidth > MaxWidth Then
                                MaxWidth = FSwitch.Left + FWidth + BorderOffSet
                            End If

                            If FSwitch.Top + FHeight > MaxHeight Then
                                MaxHeight = FSwitch.Top + FHeight
                            End If

                        Case ObjectType.IsAButton
                            Dim FButton As New RTMButton

                            FButton.Name = "Container_" & Ctrl.Name & NameSuffix
                            FButton.IdObject = LastComp

                            FButton.Button1.Name = Ctrl.Name & NameSuffix

                            Dim FWidth As Integer = Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH
                            Dim FHeight As Integer = Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT

                            If Ctrl.Width > 0 Then FWidth = Ctrl.Width
                            If Ctrl.Height > 0 Then FHeight = Ctrl.Height

                            FButton.Initialize(FWidth, FHeight)

                            Dim FTop As Integer = (Ctrl.RowAt - 1) * DEFAULT_FIELDS_HEIGHT
                            Dim Fleft As Integer = (Ctrl.ColumnAt - 1) * DEFAULT_FIELDS_WIDTH + BorderOffSet

                            If Ctrl.Top > -1 Then FTop = Ctrl.Top
                            If Ctrl.Left > -1 Then Fleft = Ctrl.Left

                            FButton.Top = FTop
                            FButton.Left = Fleft

                            FButton.Button1.Text = Ctrl.Text

                            ' Corner settings come from the shared defaults. SetColors receives
                            ' the color's name, which is Transparent when BACKCOLOR was not given.
                            FButton.SetCorners(DefButtonUL, DefButtonUR, DefButtonLL, DefButtonLR)

                            FButton.SetColors(Ctrl.cBackColor.Name)

                            If Not IsNothing(Ctrl.FontType) Then
                                FButton.Button1.Font = Ctrl.FontType
                            End If

                            FButton.TabStop = False

                            MainPanel.Controls.Add(FButton)

                            If FButton.Left + FWidth > MaxWidth Then
                                MaxWidth = FButton.Left + FWidth + BorderOffSet
                            End If

                            If FButton.Top + FHeight > MaxHeight Then
                                MaxHeight = FButton.Top + FHeight
                            End If

                            ' The panel size is also updated in this branch, but the assignment
                            ' after the field loop sets it again from MaxWidth and MaxHeight.
                            MainPanel.Width = MaxWidth
                            MainPanel.Height = MaxHeight

                            ' A button without FONT gets a fixed bold 8-point font.
                            If IsNothing(Ctrl.FontType) Then FButton.Button1.Font = New Font("Arial New", 8, FontStyle.Bold)

                            If Ctrl.FileName <> "" Then
                                FButton.ImageFile = Ctrl.FileName

                                ' An image with no text is centered. With text, the image goes to
                                ' the top and the text to the bottom.
                                If Ctrl.Text = "" Then
                                    FButton.Button1.ImageAlign = ContentAlignment.MiddleCenter
                                Else
                                    FButton.Button1.ImageAlign = ContentAlignment.TopCenter
                                    FButton.Button1.TextAlign = ContentAlignment.BottomCenter
                                End If

                            End If

                            FButton.Visible = Ctrl.IsVisible
                            FButton.Enabled = Not Ctrl.IsDisabled


                        Case ObjectType.IsALabel
                            Dim FLabel As New RTMLabel

                            FLabel.Name = "Container_" & Ctrl.Name & NameSuffix
                            FLabel.IdObject = LastComp
                            FLabel.Label1.Name = Ctrl.Name & NameSuffix

                            ' A color name that does not contain TRANSPARENT marks the color as
                            ' given. A Color. prefix is removed so that names written as Color.Red
                            ' resolve, and alpha 255 makes the result opaque.
                            If InStr(UCase(Ctrl.cForeColor.Name), "TRANSPARENT") = 0 Then

                                FLabel.ForceForeColor = True

                                FLabel.ForeColor = Color.FromArgb(255, Color.FromName(Replace(Ctrl.cForeColor.Name, "Color.", "")))

                                FLabel.Label1.ForeColor = Color.FromArgb(255, Color.FromName(Replace(Ctrl.cForeColor.Name, "Color.", "")))
                            Else

                                FLabel.Label1.ForeColor = Color.Black

                            End If


                            If InStr(UCase(Ctrl.cBackColor.Name), "TRANSPARENT") = 0 Then

                                FLabel.ForceBackColor = True

                                FLabel.BackColor = Color.FromArgb(255, Color.FromName(Replace(Ctrl.cBackColor.Name, "Color.", "")))

                                FLabel.Label1.BackColor = Color.FromArgb(255, Color.FromName(Replace(Ctrl.cBackColor.Name, "Color.", "")))

                            ElseIf ScreenBkg(ScreenNumber) <> "" Then
                                FLabel.Parent = MainPanel
                                FLabel.BackColor = Color.Transparent
                            End If

                            Dim FWidth As Integer = Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH
                            Dim FHeight As Integer = Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT

                            If Ctrl.Width > 0 Then FWidth = Ctrl.Width
                            If Ctrl.Height > 0 Then FHeight = Ctrl.Height

                            FLabel.Initialize(FWidth, FHeight)

                            Dim FTop As Integer = (Ctrl.RowAt - 1) * DEFAULT_FIELDS_HEIGHT
                            Dim Fleft As Integer = (Ctrl.ColumnAt - 1) * DEFAULT_FIELDS_WIDTH + BorderOffSet

                            If Ctrl.Top > -1 Then FTop = Ctrl.Top
                            If Ctrl.Left > -1 Then Fleft = Ctrl.Left

                            FLabel.Top = FTop
                            FLabel.Left = Fleft

                            FLabel.Label1.Text = Ctrl.Text


                            FLabel.TabStop = False

                            MainPanel.Controls.Add(FLabel)

                            If FLabel.Left + FWidth > MaxWidth Then
                                MaxWidth = FLabel.Left + FWidth + BorderOffSet
                            End If

                            If FLabel.Top + FHeight > MaxHeight Then
                                MaxHeight = FLabel.Top + FHeight
                            End If

                            MainPanel.Width = MaxWidth
                            MainPanel.Height = MaxHeight

                            If Not IsNothing(Ctrl.FontType) Then
                                FLabel.Label1.Font = Ctrl.FontType
                            Else
                                ' A label without FONT gets a fixed bold 10-point font.
                                FLabel.Label1.Font = New Font("Arial New", 10, FontStyle.Bold)
                            End If

                            If Ctrl.FileName <> "" Then
                                FLabel.ImageFile = Ctrl.FileName
                                If Ctrl.Text = "" Then
                                    FLabel.Label1.ImageAlign = ContentAlignment.MiddleCenter
                                Else
                                    FLabel.Label1.ImageAlign = ContentAlignment.TopCenter
                                    FLabel.Label1.TextAlign = ContentAlignment.BottomCenter
                                End If
                            Else
                                ' Alignment applies only when there is no image: CENTER gives
                                ' MiddleCenter and RIGHT gives BottomRight.
                                Select Case Ctrl.Alignment
                                    Case 1 'Center

                                        FLabel.Label1.TextAlign = ContentAlignment.MiddleCenter
                                    Case 2 'Right
                                        FLabel.Label1.TextAlign = ContentAlignment.BottomRight
                                End Select

                            End If

                            ' Without a forced fore color, the glow takes the label's back color.
                            If Not FLabel.ForceForeColor Then
                                FLabel.Label1.GlowColor = FLabel.BackColor
                            End If


                            FLabel.Label1.Visible = Ctrl.IsVisible
                            FLabel.Enabled = Not Ctrl.IsDisabled

                        Case ObjectType.IsDataGridView
                            Dim FDgv As New RTMDatagrid

                            ' Grids stay out of the tab order from the start, and single selection
                            ' is enforced below whatever the attributes say.
                            FDgv.TabStop = False
                            FDgv.DataGridView1.TabStop = False

                            FDgv.Name = "Container_" & Ctrl.Name & NameSuffix
                            FDgv.IdObject = LastComp
                            FDgv.DataGridView1.Name = Ctrl.Name & NameSuffix

                            Dim FWidth As Integer = Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH
                            Dim FHeight As Integer = Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT

                            If Ctrl.Width > 0 Then FWidth = Ctrl.Width
                            If Ctrl.Height > 0 Then FHeight = Ctrl.Height

                            FDgv.Initialize(FWidth, FHeight)

                            Dim FTop As Integer = (Ctrl.RowAt - 1) * DEFAULT_FIELDS_HEIGHT
                            Dim Fleft As Integer = (Ctrl.ColumnAt - 1) * DEFAULT_FIELDS_WIDTH + BorderOffSet

                            If Ctrl.Top > -1 Then FTop = Ctrl.Top
                            If Ctrl.Left > -1 Then Fleft = Ctrl.Left

                            FDgv.Top = FTop
                            FDgv.Left = Fleft

                            FDgv.DataGridView1.MultiSelect = False

                            FDgv.Comment = Ctrl.Comment
                            FDgv.disableautorowenter = Ctrl.disableautoRowEnter

                            FDgv.DataGridView1.Visible = Ctrl.IsVisible
                            FDgv.DataGridView1.ReadOnly = Ctrl.IsReadOnly
                            FDgv.Enabled = Not Ctrl.IsDisabled


                            ' Read-only or disabled grids switch to full-row selection and lose
                            ' row headers and adding or deleting rows. ALLOW is applied later and
                            ' can turn adding or deleting back on.
                            If Ctrl.IsDisabled Or Ctrl.IsReadOnly Then
                                FDgv.DataGridView1.TabStop = False
                                FDgv.DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                                FDgv.DataGridView1.RowHeadersVisible = False
                                FDgv.DataGridView1.AllowUserToAddRows = False
                                FDgv.DataGridView1.AllowUserToDeleteRows = False
                            End If

                            If Ctrl.DisableAutoFocus Then
                                FDgv.AutoFocus = False
                            End If

                            If Ctrl.EnableResizeRow Then
                                FDgv.DataGridView1.AllowUserToResizeRows = True
                            End If

                            If Ctrl.EnableResizeCol Then
                                FDgv.DataGridView1.AllowUserToResizeColumns = True
                            End If

                            MainPanel.Controls.Add(FDgv)

                            If FDgv.Left + FWidth > MaxWidth Then
                                MaxWidth = FDgv.Left + FWidth + BorderOffSet
                            End If

                            If FDgv.Top + FHeight > MaxHeight Then
                                MaxHeight = FDgv.Top + FHeight
                            End If


                            ' Every CELL field is checked, wherever it appears in the definition.
                            ' Its owning-grid name is compared with the inner grid's name, which
                            ' equals the field name because NameSuffix is empty.
                            For Each Cell As FieldAttributes In FieldDefinitions
                                If Cell.FieldType = ObjectType.IsCellOfDataGridView _
                                    And UCase(Cell.CellOfDataGrid) = FDgv.DataGridView1.Name Then
                                    FDgv.collCells.Add(Cell)

                                    ' Casing rules go into keyed collections under the full
                                    ' GRID§CELL name. A cell lands in at most one of them, because
                                    ' Casing holds a single value.
                                    If Cell.Casing = 1 Then
                                        FDgv.Upper.Add(UCase(Cell.Name), UCase(Cell.Name))
                                    End If

                                    If Cell.Casing = 2 Then
                                        FDgv.Lower.Add(UCase(Cell.Name), UCase(Cell.Name))
                                    End If

                                End If
                            Next


                            ' Unknown words in Allow are ignored. An empty Allow splits into one
                            ' empty string, which matches no case.
                            Dim al As String() = Split(Ctrl.Allow, "|")

                            For xc As Integer = 0 To al.Length - 1
                                Select Case UCase(al(xc))
                                    Case "ADDROW"
                                        FDgv.DataGridView1.AllowUserToAddRows = True
                                    Case "DELETEROW"
                                        FDgv.DataGridView1.AllowUserToDeleteRows = True
                                End Select
                            Next


                            ' Freeze rules collected while parsing are filtered by grid name.
                            ' Column rules keep their order, and for FREEZE ROW the last matching
                            ' rule wins.
                            For Each Freeze As _GridFreeze In CollFreeze

                                If Ctrl.Name = UCase(Freeze.gridname) Then

                                    FDgv.CollFreeze.Add(Freeze.fieldname)
                                    FDgv.CollFreezeIf.Add(Freeze.iffunct)

                                End If

                            Next

                            For Each Freeze As _GridFreeze In CollFreezeRow

                                If Ctrl.Name = UCase(Freeze.gridname) Then

                                    FDgv.FreezeRowFunct = Freeze.iffunct

                                End If

                            Next


                        ' Progress bars stay out of the tab order and honour HIDE, but this branch
                        ' never sets Enabled, so DISABLED has no effect.
                        Case ObjectType.IsAProgressbar
                            Dim FPgb As New RTMProgressbar

                            FPgb.Name = "Container_" & Ctrl.Name & NameSuffix
                            FPgb.IdObject = LastComp
                            FPgb.ProgressBar1.Name = Ctrl.Name & NameSuffix

                            Dim FWidth As Integer = Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH
                            Dim FHeight As Integer = Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT

                            If Ctrl.Width > 0 Then FWidth = Ctrl.Width
                            If Ctrl.Height > 0 Then FHeight = Ctrl.Height

                            FPgb.Initialize(FWidth, FHeight)

                            Dim FTop As Integer = (Ctrl.RowAt - 1) * DEFAULT_FIELDS_HEIGHT
                            Dim Fleft As Integer = (Ctrl.ColumnAt - 1) * DEFAULT_FIELDS_WIDTH + BorderOffSet

                            If Ctrl.Top > -1 Then FTop = Ctrl.Top
                            If Ctrl.Left > -1 Then Fleft = Ctrl.Left

                            FPgb.Top = FTop
                            FPgb.Left = Fleft

                            FPgb.TabStop = False

                            MainPanel.Controls.Add(FPgb)

                            If FPgb.Left + FWidth > MaxWidth Then
                                MaxWidth = FPgb.Left + FWidth + BorderOffSet
                            End If

                            If FPgb.Top + FHeight > MaxHeight Then
                                MaxHeight = FPgb.Top + FHeight
                            End If

                            MainPanel.Width = MaxWidth
                            MainPanel.Height = MaxHeight

                            FPgb.Visible = Ctrl.IsVisible

                        Case ObjectType.IsATreeView
                            Dim FTree As New RTMTreeView

                            FTree.Name = "Container_" & Ctrl.Name & NameSuffix
                            FTree.IdObject = LastComp
                            FTree.TreeView1.Name = Ctrl.Name & NameSuffix

                            Dim FWidth As Integer = Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH
                            Dim FHeight As Integer = Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT

                            If Ctrl.Width > 0 Then FWidth = Ctrl.Width
                            If Ctrl.Height > 0 Then FHeight = Ctrl.Height

                            FTree.Initialize(FWidth, FHeight)

                            Dim FTop As Integer = (Ctrl.RowAt - 1) * DEFAULT_FIELDS_HEIGHT
                            Dim Fleft As Integer = (Ctrl.ColumnAt - 1) * DEFAULT_FIELDS_WIDTH + BorderOffSet

                            If Ctrl.Top > -1 Then FTop = Ctrl.Top
                            If Ctrl.Left > -1 Then Fleft = Ctrl.Left

                            FTree.Top = FTop
                            FTree.Left = Fleft

                            FTree.TabStop = False

                            MainPanel.Controls.Add(FTree)

                            If FTree.Left + FWidth > MaxWidth Then
                                MaxWidth = FTree.Left + FWidth + BorderOffSet
                            End If

                            If FTree.Top + FHeight > MaxHeight Then
                                MaxHeight = FTree.Top + FHeight
                            End If

                            MainPanel.Width = MaxWidth
                            MainPanel.Height = MaxHeight

                            FTree.Visible = Ctrl.IsVisible
                            FTree.Enabled = Not Ctrl.IsDisabled

                        Case ObjectType.IsAPictureBox
                            Dim FImage As New RTMImage

                            FImage.Name = "Container_" & Ctrl.Name & NameSuffix
                            FImage.IdObject = LastComp
                            FImage.PictureBox1.Name = Ctrl.Name & NameSuffix

                            Dim FWidth As Integer = Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH
                            Dim FHeight As Integer = Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT

                            If Ctrl.Width > 0 Then FWidth = Ctrl.Width
                            If Ctrl.Height > 0 Then FHeight = Ctrl.Height

                            FImage.Initialize(FWidth, FHeight)

                            Dim FTop As Integer = (Ctrl.RowAt - 1) * DEFAULT_FIELDS_HEIGHT
                            Dim Fleft As Integer = (Ctrl.ColumnAt - 1) * DEFAULT_FIELDS_WIDTH + BorderOffSet

                            If Ctrl.Top > -1 Then FTop = Ctrl.Top
                            If Ctrl.Left > -1 Then Fleft = Ctrl.Left

                            FImage.Top = FTop
                            FImage.Left = Fleft
                            FImage.TabStop = False

                            If Ctrl.SendBack Then FImage.SendToBack()
                            If Ctrl.ImgStretch Then FImage.Stretch()

                            MainPanel.Controls.Add(FImage)

                            If FImage.Left + FWidth > MaxWidth Then
                                MaxWidth = FImage.Left + FWidth + BorderOffSet
                            End If

                            If FImage.Top + FHeight > MaxHeight Then
                                MaxHeight = FImage.Top + FHeight
                            End If

                            MainPanel.Width = MaxWidth
                            MainPanel.Height = MaxHeight

                            FImage.OnlyRead = Ctrl.IsReadOnly

                            FImage.Visible = Ctrl.IsVisible

                            If Ctrl.FileName <> "" Then
                                FImage.SetImage(Ctrl.FileName)
                            End If

                            FImage.Enabled = Not Ctrl.IsDisabled

                        Case ObjectType.IsATimer
                            ' The timer host is added to the panel before sizing and is always
                            ' made visible. INTERVAL sets the inner timer's interval, 500 by
                            ' default, and DISABLED stops that inner timer.
                            Dim FTimer As New RTMTimer

                            FTimer.Name = "Container_" & Ctrl.Name & NameSuffix
                            FTimer.MyName = Ctrl.Name & NameSuffix
                            FTimer.IdObject = LastComp

                            MainPanel.Controls.Add(FTimer)

                            Dim FWidth As Integer = Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH
                            Dim FHeight As Integer = Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT

                            If Ctrl.Width > 0 Then FWidth = Ctrl.Width
                            If Ctrl.Height > 0 Then FHeight = Ctrl.Height

                            FTimer.Initialize(FWidth, FHeight)

                            Dim FTop As Integer = (Ctrl.RowAt - 1) * DEFAULT_FIELDS_HEIGHT
                            Dim Fleft As Integer = (Ctrl.ColumnAt - 1) * DEFAULT_FIELDS_WIDTH + BorderOffSet

                            If Ctrl.Top > -1 Then FTop = Ctrl.Top
                            If Ctrl.Left > -1 Then Fleft = Ctrl.Left

                            FTimer.Top = FTop
                            FTimer.Left = Fleft

                            FTimer.TabStop = False

                            If FTimer.Left + FWidth > MaxWidth Then
                                MaxWidth = FTimer.Left + FWidth + BorderOffSet
                            End If

                            If FTimer.Top + FHeight > MaxHeight Then
                                MaxHeight = FTimer.Top + FHeight
                            End If

                            MainPanel.Width = MaxWidth
                            MainPanel.Height = MaxHeight
                            FTimer.Visible = True

                            FTimer.Timer1.Interval = Ctrl.Interval
                            FTimer.Timer1.Enabled = Not Ctrl.IsDisabled

                        Case ObjectType.IsAListView
                            Dim FLt As New RTMListView

                            FLt.Name = "Container_" & Ctrl.Name & NameSuffix
                            ' The list view takes its sort flag from NOAUTOSORT and, when
                            ' DEFAULTIMAGE is given, the evaluated image as its default icon.
                            FLt.AutoSort = Ctrl.AutoSort

                            If Ctrl.DefaultImage <> "" Then
                                FLt.DefaultIcon = Ctrl.DefaultImage
                            End If

                            MainPanel.Controls.Add(FLt)

                            Dim FWidth As Integer = Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH
                            Dim FHeight As Integer = Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT

                            If Ctrl.Width > 0 Then FWidth = Ctrl.Width
                            If Ctrl.Height > 0 Then FHeight = Ctrl.Height

                            FLt.Initialize(FWidth, FHeight)

                            Dim FTop As Integer = (Ctrl.RowAt - 1) * DEFAULT_FIELDS_HEIGHT
                            Dim Fleft As Integer = (Ctrl.ColumnAt - 1) * DEFAULT_FIELDS_WIDTH + BorderOffSet

                            If Ctrl.Top > -1 Then FTop = Ctrl.Top
                            If Ctrl.Left > -1 Then Fleft = Ctrl.Left

                            FLt.Top = FTop
                            FLt.Left = Fleft

                            FLt.TabStop = False
                            FLt.MaxDropItems = Ctrl.MaxDropItems

                            ' KeyField is split back on '§'. An empty KEYFIELD still yields one
                            ' empty key.
                            Dim KeyNames As String() = Split(Ctrl.KeyField, "§")

                            For i As Integer = 0 To KeyNames.Length - 1
                                FLt.CollKeys.Add(KeyNames(i))
                            Next

                            FLt.TextField = Ctrl.TextField

                            If Ctrl.LinkedTo <> "" Then
                                ' The search starts at this screen's panel, which at this point
                                ' holds only controls of fields declared earlier and placed on the
                                ' same screen.
                                FLt.LinkedTo = FindControl(MainPanel, "Container_" & Ctrl.LinkedTo)
                            End If

                            If FLt.Left + FWidth > MaxWidth Then
                                MaxWidth = FLt.Left + FWidth + BorderOffSet
                            End If

                            If FLt.Top + FHeight > MaxHeight Then
                                MaxHeight = FLt.Top + FHeight
                            End If

                            MainPanel.Width = MaxWidth
                            MainPanel.Height = MaxHeight

                            FLt.Visible = True

                        Case ObjectType.IsATCPServer, ObjectType.IsATCPClient

                            ' Server and client fields share one control type, named with the bare
                            ' field name and no Container_ prefix. AUTORUN passes the mode,
                            ' address and port; without it they stay unset.
                            Dim FTCP As New TCPControl

                            FTCP.Name = Ctrl.Name & NameSuffix
                            MainPanel.Controls.Add(FTCP)

                            If Ctrl.AutoRun Then
                                FTCP.wAutoRun = IIf(Ctrl.FieldType = ObjectType.IsATCPServer, "SERVER", "CLIENT")
                                FTCP.myipaddress = Ctrl.IpAddress
                                FTCP.myport = Ctrl.PortNumber
                                FTCP.AutoRun = True
                            End If


                            ' TCP controls use grid position and grid extent only, ignoring WIDTH,
                            ' HEIGHT, TOP and LEFT.
                            FTCP.Top = (Ctrl.RowAt - 1) * DEFAULT_FIELDS_HEIGHT
                            FTCP.Left = (Ctrl.ColumnAt - 1) * DEFAULT_FIELDS_WIDTH + BorderOffSet
                            FTCP.TabStop = False

                            If FTCP.Left + (Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH) > MaxWidth Then
                                MaxWidth = FTCP.Left + (Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH) + BorderOffSet
                            End If

                            If FTCP.Top + (Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT) > MaxHeight Then
                                MaxHeight = FTCP.Top + (Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT)
                            End If

                            MainPanel.Width = MaxWidth
                            MainPanel.Height = MaxHeight

                            FTCP.Visible = True

                        Case ObjectType.IaAJobQueue
                            Dim FJobQueue As New RTM_JobQueue

                            FJobQueue.Name = "Container_" & Ctrl.Name & NameSuffix

                            FJobQueue.IdObject = LastComp
                            FJobQueue.DataGridView1.Name = Ctrl.Name & NameSuffix

                            Dim FWidth As Integer = Ctrl.ColumnCount * DEFAULT_FIELDS_WIDTH
                            Dim FHeight As Integer = Ctrl.RowCount * DEFAULT_FIELDS_HEIGHT

                            If Ctrl.Width > 0 Then FWidth = Ctrl.Width
                            If Ctrl.Height > 0 Then FHeight = Ctrl.Height

                            FJobQueue.Initialize(FWidth, FHeight)

                            Dim FTop As Integer = (Ctrl.RowAt - 1) * DEFAULT_FIELDS_HEIGHT
                            Dim Fleft As Integer = (Ctrl.ColumnAt - 1) * DEFAULT_FIELDS_WIDTH + BorderOffSet

                            If Ctrl.Top > -1 Then FTop = Ctrl.Top
                            If Ctrl.Left > -1 Then Fleft = Ctrl.Left

                            FJobQueue.Top = FTop
                            FJobQueue.Left = Fleft

                            FJobQueue.TabStop = False

                            MainPanel.Controls.Add(FJobQueue)

                            If FJobQueue.Left + FWidth > MaxWidth Then
                                MaxWidth = FJobQueue.Left + FWidth + BorderOffSet
                            End If

                            If FJobQueue.Top + FHeight > MaxHeight Then
                                MaxHeight = FJobQueue.Top + FHeight
                            End If

                            MainPanel.Width = MaxWidth
                            MainPanel.Height = MaxHeight

                            FJobQueue.Visible = Ctrl.IsVisible
                            ' The visibility of the queue's bar follows READONLY.
                            FJobQueue.SetBarVisible(Ctrl.IsReadOnly)

                    End Select

                End If

                If Verbose Then ConsWrite("]", 0)

            Next

            '[+] - Re-assign forced final width
            MainPanel.Width = MaxWidth
            MainPanel.Height = MaxHeight

            ' The handler is attached to every panel, because RepaintPanel decides at paint time
            ' whether to draw.
            AddHandler MainPanel.Paint, AddressOf RepaintPanel

            ' An explicit WIDTH or HEIGHT also fixes the panel size. FILL (-1) and unset (-2) keep
            ' the computed extent.
            If MyWidth <> -1 AndAlso MyWidth <> -2 Then
                MainPanel.Width = MyWidth
            End If

            If MyHeight <> -1 AndAlso MyHeight <> -2 Then
                MainPanel.Height = MyHeight
            End If
            '[-]

            ScreenPanel.Add(MainPanel)


        Next

        ' Escape anywhere on the form reaches the form's member FORMNAME_ESCKEY, as a field's
        ' Escape reaches FIELD_ESCKEY.
        If Not IsNothing(lform) AndAlso Not lform.KeyPreview Then
            ' KeyPreview is checked first, so a form built repeatedly, as in multi-screen mode,
            ' gets only one Escape handler.
            lform.KeyPreview = True
            ' The sender is the form, so its upper-cased Name plus _ESCKEY names the event passed
            ' to ExecuteEvent.
            AddHandler lform.KeyDown, Sub(s, e) If e.KeyCode = Keys.Escape Then ExecuteEvent(s, UCase(s.Name) & "_ESCKEY", s, e)
        End If

        ' ************* MULTI SCREEN ************** '
        If MULTISCREEN Then

            If Not IsNothing(lform) Then

                Dim oTab As TabControl = Nothing
                Dim P1 As TabPage

                ' The first multi-screen definition creates the shared TabControl, the form
                ' settings and the status strip. Later definitions find the TabControl by name and
                ' only add a tab page to it.
                If lform.Controls.Find("__EvbefenMDIInternal", True).Length > 0 Then

                    oTab = lform.Controls.Find("__EvbefenMDIInternal", True)(0)

                Else
                    oTab = New TabControl()
                    oTab.Name = "__EvbefenMDIInternal"

                    lform.Controls.Add(oTab)

                    lform.ControlBox = ControlBoxVisible

                    ' The start position is manual only when TOP or LEFT was given. Without
                    ' FORCEPOSITION a missing or negative side becomes 0; for example, TOP 100
                    ' alone gives Top 100 and Left 0, while with FORCEPOSITION Left stays -1.
                    If MyTop > -1 Or MyLeft > -1 Then

                        lform.StartPosition = FormStartPosition.Manual

                        If myforce = False Then
                            lform.Top = IIf(MyTop < 0, 0, MyTop)
                            lform.Left = IIf(MyLeft < 0, 0, MyLeft)

                        Else
                            lform.Top = MyTop
                            lform.Left = MyLeft
                        End If

                    Else
                        lform.StartPosition = FormStartPosition.CenterScreen
                    End If

                    ' The first screen's title, evaluated, becomes the form caption.
                    lform.Text = InternalReflection.Eval(ScreenName(1))

                    '[+] *** ADD STATUS BAR *** [+]
                    Dim mySBar As New StatusStrip
                    ' Adds a light-gray status strip holding two labels, named LabelQbe and
                    ' Comment.
                    mySBar.Name = "StatusBar"

                    mySBar.BackColor = Color.LightGray

                    Dim LabelQbe As New ToolStripStatusLabel()
                    LabelQbe.Name = "LabelQbe"

                    mySBar.Items.Add(LabelQbe)

                    Dim Comment As New ToolStripStatusLabel
                    Comment.Name = "Comment"

                    mySBar.Items.Add(Comment)

                    lform.Controls.Add(mySBar)
                    '[-] *** ADD STATUS BAR *** [-]
                End If

                ConsWrite("Adding form controls..", 0)
                oTab.Alignment = TabAlignment.Top
                oTab.Dock = DockStyle.Fill

                P1 = New TabPage
                ' The tab page is named after the alias. Its caption is the alias, or the form
                ' caption when no alias was given.
                P1.Name = FormMultiAlias
                If FormMultiAlias = "" Then
                    P1.Text = lform.Text
                Else
                    P1.Text = FormMultiAlias
                End If

                oTab.Controls.Add(P1)

                ' The form size is the overall extent plus fixed allowances. A single screen adds
                ' 50 to the width and 95 to the height; with inner tabs the additions are 56 and
                ' 123, so MaxWidth 400 gives a 456-wide form.
                If ScreenPanel.Count() = 1 Then

                    lform.Width = (MaxWidth + 25 + 25)
                    lform.Height = MaxHeight + 70 + 25

                    P1.Controls.Add(ScreenPanel(1))

                Else

                    Dim Tb As New TabControl
                    Tb.Dock = DockStyle.Fill

                    Dim nn As Integer = 0

                    ' Each screen panel gets its own inner tab, titled with its evaluated screen
                    ' name, in screen order.
                    For Each panelX As Panel In ScreenPanel
                        nn += 1
                        Dim Page As New TabPage
                        Page.Text = InternalReflection.Eval(ScreenName(nn))
                        Page.Controls.Add(panelX)
                        Tb.TabStop = False
                        Tb.TabPages.Add(Page)
                    Next

                    lform.Width = (MaxWidth + 25 + 6 + 25)
                    lform.Height = MaxHeight + 70 + 28 + 25

                    P1.Controls.Add(Tb)

                End If


                ' FILL takes the primary screen's working area minus 50, and an explicit size
                ' replaces the computed one. When unset, the computed size stays.
                If MyWidth = -1 Then
                    lform.Width = Screen.PrimaryScreen.WorkingArea.Width - 50

                ElseIf MyWidth <> -2 Then
                    lform.Width = MyWidth
                End If

                If MyHeight = -1 Then
                    lform.Height = Screen.PrimaryScreen.WorkingArea.Height - 50

                ElseIf MyHeight <> -2 Then
                    lform.Height = MyHeight

                End If

                MyWidth += 25
                MyHeight += 25

                lform.ShowInTaskbar = ShowInTaskBar
                lform.MaximizeBox = False

                ' Minimum and maximum sizes both equal the current size, so the form cannot be
                ' resized.
                lform.MinimumSize = New Size(lform.Width, lform.Height)
                lform.MaximumSize = New Size(lform.Width, lform.Height)

            Else
                'Nessun form da popolare
            End If


        Else

            ' Without MULTISCREEN, the form settings, status strip and panels are added straight
            ' to the form on every call.
            If Not IsNothing(lform) Then

                lform.ControlBox = ControlBoxVisible

                If MyTop > -1 Or MyLeft > -1 Then

                    lform.StartPosition = FormStartPosition.Manual

                    If myforce = False Then
                        lform.Top = IIf(MyTop < 0, 0, MyTop)
                        lform.Left = IIf(MyLeft < 0, 0, MyLeft)
                    Else
                        lform.Top = MyTop
                        lform.Left = MyLeft
                    End If

                Else
                    lform.StartPosition = FormStartPosition.CenterScreen
                End If

                lform.Text = InternalReflection.Eval(ScreenName(1))

                '[+] *** ADD STATUS BAR *** [+]
                Dim mySBar As New StatusStrip
                mySBar.Name = "StatusBar"

                mySBar.BackColor = Color.LightGray


                Dim LabelQbe As New ToolStripStatusLabel()
                LabelQbe.Name = "LabelQbe"

                mySBar.Items.Add(LabelQbe)

                Dim Comment As New ToolStripStatusLabel
                Comment.Name = "Comment"


                mySBar.Items.Add(Comment)

                lform.Controls.Add(mySBar)
                '[-] *** ADD STATUS BAR *** [-]


                If ScreenPanel.Count() = 1 Then

                    ' A single screen makes the form 25 pixels wider and 70 taller than the
                    ' extent. With inner tabs the additions are 31 and 98.
                    lform.Width = MaxWidth + 25
                    lform.Height = MaxHeight + 70

                    lform.Controls.Add(ScreenPanel(1))

                Else

                    Dim Tb As New TabControl
                    Tb.Dock = DockStyle.Fill

                    Dim nn As Integer = 0

                    For Each panelX As Panel In ScreenPanel
                        nn += 1
                        Dim Page As New TabPage
                        Page.Text = InternalReflection.Eval(ScreenName(nn))
                        Page.Controls.Add(panelX)
                        Tb.TabStop = False
                        Tb.TabPages.Add(Page)
                    Next

                    lform.Width = MaxWidth + 25 + 6
                    lform.Height = MaxHeight + 70 + 28

                    lform.Controls.Add(Tb)

                End If


                ' FILL and explicit sizes are applied as in the multi-screen branch, after the
                ' computed size.
                If MyWidth = -1 Then
                    lform.Width = Screen.PrimaryScreen.WorkingArea.Width - 50

                ElseIf MyWidth <> -2 Then
                    lform.Width = MyWidth

                End If

                If MyHeight = -1 Then
                    lform.Height = Screen.PrimaryScreen.WorkingArea.Height - 50

                ElseIf MyHeight <> -2 Then
                    lform.Height = MyHeight

                End If

                lform.ShowInTaskbar = ShowInTaskBar
                lform.MaximizeBox = False

                lform.MinimumSize = New Size(lform.Width, lform.Height)
                lform.MaximumSize = New Size(lform.Width, lform.Height)


            End If

        End If

    End Sub

    ''' <summary>
    ''' Maps a preset image token, without regard to case, to a PNG under PATH_IMG\imgs. An unknown
    ''' token is returned unchanged, so the caller stores the word itself as the file name.
    ''' IMAGEEXIT and IMAGEQUIT share exit.png, and IMAGESTOP and IMAGECLOSE share stop.png.
    ''' </summary>
    Public Function PresetImages(ByVal percorso As String) As String

        Select Case UCase(percorso)

            Case "IMAGERENAME"
                percorso = PATH_IMG & "\imgs\rename.png"

            Case "IMAGEFTP"
                percorso = PATH_IMG & "\imgs\ftp.png"

            Case "IMAGESTICKY"
                percorso = PATH_IMG & "\imgs\sticky.png"

            Case "IMAGEREMOTE"
                percorso = PATH_IMG & "\imgs\remote.png"

            Case "IMAGECONFIG"
                percorso = PATH_IMG & "\imgs\config.png"

            Case "IMAGEDELETE"
                percorso = PATH_IMG & "\imgs\delete.png"

            Case "IMAGESAVE"
                percorso = PATH_IMG & "\imgs\save.png"

            Case "IMAGEMODIFY"
                percorso = PATH_IMG & "\imgs\modify.png"

            Case "IMAGESEARCH"
                percorso = PATH_IMG & "\imgs\search.png"

            Case "IMAGEPRINT"
                percorso = PATH_IMG & "\imgs\print.png"

            Case "IMAGECANCELPRINT"
                percorso = PATH_IMG & "\imgs\cancelprint.png"

            Case "IMAGENEW"
                percorso = PATH_IMG & "\imgs\new.png"

            Case "IMAGEMAIL"
                percorso = PATH_IMG & "\imgs\email.png"

            Case "IMAGEEXCEL"
                percorso = PATH_IMG & "\imgs\excel.png"

            Case "IMAGEWORD"
                percorso = PATH_IMG & "\imgs\word.png"

            Case "IMAGEOPENFOLDER"
                percorso = PATH_IMG & "\imgs\openfolder.png"

            Case "IMAGEREPLACE"
                percorso = PATH_IMG & "\imgs\replace.png"

            Case "IMAGELOGIN"
                percorso = PATH_IMG & "\imgs\login.png"

            Case "IMAGERUN"
                percorso = PATH_IMG & "\imgs\run.png"

            Case "IMAGEEXIT", "IMAGEQUIT"
                percorso = PATH_IMG & "\imgs\exit.png"

            Case "IMAGESTOP"
                percorso = PATH_IMG & "\imgs\stop.png"

            Case "IMAGECLOSE"
                percorso = PATH_IMG & "\imgs\stop.png"

            Case "IMAGECHOOSE"
                percorso = PATH_IMG & "\imgs\choose.png"

            Case "IMAGECOPY"
                percorso = PATH_IMG & "\imgs\copy.png"

            Case "IMAGEREFRESH"
                percorso = PATH_IMG & "\imgs\refresh.png"

            Case "IMAGEREVISION"
                percorso = PATH_IMG & "\imgs\revision.png"

            Case "IMAGEINFO"
                percorso = PATH_IMG & "\imgs\info.png"

            Case "IMAGEAUTOCAD"
                percorso = PATH_IMG & "\imgs\AutoCadIco.png"

            Case "IMAGEQUESTION"
                percorso = PATH_IMG & "\imgs\question.png"

            Case "IMAGEEXCLAMATION"
                percorso = PATH_IMG & "\imgs\ExclamationICO.png"

            Case "IMAGEVB"
                percorso = PATH_IMG & "\imgs\VBIco.png"

            Case "IMAGESKULL"
                percorso = PATH_IMG & "\imgs\skullICO.png"

            Case "IMAGESEARCHUSER"
                percorso = PATH_IMG & "\imgs\SearchUser.png"

            Case "IMAGEADDUSER"
                percorso = PATH_IMG & "\imgs\useradd.png"

            Case "IMAGEUSERS"
                percorso = PATH_IMG & "\imgs\users.png"

            Case "IMAGECLOUDSEARCH"
                percorso = PATH_IMG & "\imgs\CloudSearch.png"

            Case "IMAGECAREFUL"
                percorso = PATH_IMG & "\imgs\Careful.png"

            Case "IMAGETREE"
                percorso = PATH_IMG & "\imgs\tree.png"

            Case "IMAGEPLUS"
                percorso = PATH_IMG & "\imgs\plus.png"

            Case "IMAGEMINUS"
                percorso = PATH_IMG & "\imgs\minus.png"

            Case "IMAGEGHOSTRED"
                percorso = PATH_IMG & "\imgs\ghostred.png"

            Case "IMAGEGHOSTBLUE"
                percorso = PATH_IMG & "\imgs\ghostblue.png"

            Case "IMAGEPIG"
                percorso = PATH_IMG & "\imgs\PIG.png"

            Case "IMAGEEURO"
                percorso = PATH_IMG & "\imgs\euro.png"

            Case "IMAGEDOLLAR"
                percorso = PATH_IMG & "\imgs\dollar.png"

            Case "IMAGECHECK"

                percorso = PATH_IMG & "\imgs\check.png"

            Case "IMAGEUNCHECK"

                percorso = PATH_IMG & "\imgs\uncheck.png"

            Case "IMAGEGEARS"

                percorso = PATH_IMG & "\imgs\gears.png"

        End Select

        Return percorso
    End Function


    ''' <summary>
    ''' Paint handler for the screen panels. It draws only when CurrentFormStyle is MINIMAL in any
    ''' case, and NewForm sets a different value at its start.
    ''' </summary>
    Private Sub RepaintPanel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)

        Select Case UCase(CurrentFormStyle)
            Case "MINIMAL"

                ' Draws four blue passes with x from 0 to 3, each moving the rectangle in by x on
                ' both sides and down by 13 + x. For example, on a 300 by 200 panel, x = 2 passes
                ' a width of 296 and a height of 183.
                Dim g As Graphics = CType(sender, Panel).CreateGraphics
                Dim x As Integer
                For x = 0 To 3
                    'Create Round Rectangle
                    InternalReflection.DrawRoundedRectangle(g, x, 13 + x, sender.Width - (x * 2), sender.Height - (x * 2) - 13, 10, Pens.Blue)
                Next

        End Select

    End Sub

End Class
