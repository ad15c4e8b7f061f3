Imports System.IO
Imports System.Reflection

''' <summary>
''' The runtime's shared state, paths and helpers, and its start (Sub Main).
''' </summary>
Public Module ModGlobals

    Public InternalReflection As ClsReflection
    Public InternalFormProcessor As ClsFormProcessor
    Public CollDllRunning As New Collection
    Public gFrmDesktop As Object
    Public globalfs As FileStream
    Public Ritorni As New ArrayList
    Public gSource_from As New Collection

    Public GLOBAL_PATH As String = ""
    Public PATH_DBS As String = ""
    Public PATH_EXE As String = ""
    Public PATH_IMG As String = ""
    Public PATH_TMP As String = ""
    Public FolderCounters As String = ""

    ' Collections keyed by upper-case name.
    Public CollDatabases As New Collection
    Public CollDatabasesForced As New Collection
    Public CollDatabasesRutime As New Collection
    Public CollDatabasesRutimeType As New Collection
    Public CollRules As New Collection
    Public SharedValues As New Collection
    Public colldbautoclose As New Collection
    Public collPaths As New Collection
    Public collBindingName As New Collection
    Public collBindingCode As New Collection
    Public collMenuName As New Collection
    Public collMenu As New Collection

    Public AutoCloseDisabled As Boolean = False
    Public CiclaInDbg As Boolean = False
    ''' <summary>
    ''' The demo limit: after ten SQL statements the application is closed.
    ''' </summary>
    Public DemoMode As Boolean = True
    Public ForcedFilterString As Boolean = False
    Public IsApplicationTerminated As Boolean = False
    Public SQLConnectionRunning As Boolean = False
    Public SQLTraceOut As Boolean = False
    Public inaddparameter As Boolean = False
    Public Verbose As Boolean = False
    Public GenerateDebug As Boolean = False
    Public CntImgs As Integer = 0
    Public CurrentTextPointer As Integer = 1
    Public DebugPos As Integer = 0
    Public LastGenDebug As Integer = 0
    Public SqlCount As Integer = 0
    Public DefButtonUL As Integer = 0
    Public DefButtonUR As Integer = 0
    Public DefButtonLL As Integer = 0
    Public DefButtonLR As Integer = 0
    Public DEFAULT_FIELDS_WIDTH As Integer = 10
    Public DEFAULT_FIELDS_HEIGHT As Integer = 25
    Public CurrentFormStyle As String = "NORMAL"
    Public SQL_DECRYPT_PASSWORD As String = ""
    Public DATEFORMAT As String = "dd/MM/yyyy"
    Public DEFAULT_STRING As String = ""
    Public DEFAULT_DATE As Date = New Date(1800, 1, 1)
    Public DEFAULT_NUMBER As Integer = 0

    ''' <summary>
    ''' RTM6.exe [application.dll [class]]: loads the application and runs its EntryMain; with no
    ''' argument, opens the script test screen.
    ''' </summary>
    <STAThread()>
    Public Sub Main(ByVal args() As String)
        Application.EnableVisualStyles()
        InitRuntime()
        If args.Length = 0 Then
            Application.Run(New Form1)
        Else
            InternalReflection.LoadAssemblyRTM(args(0), If(args.Length > 1, args(1), Path.GetFileNameWithoutExtension(args(0))))
        End If
        ' Form1 is closed or the application's EntryMain has returned: the runtime ends, its ticket
        ' and auto-close threads too.
        InternalReflection.ApplicationTerminate()
    End Sub

    ''' <summary>
    ''' Sets the paths from the working folder, creates the runtime's reflection and form
    ''' processor and starts the ticket thread.
    ''' </summary>
    Public Sub InitRuntime()
        GLOBAL_PATH = Directory.GetCurrentDirectory
        PATH_EXE = Path.GetDirectoryName([Assembly].GetExecutingAssembly().Location)
        PATH_IMG = PATH_EXE
        PATH_DBS = GLOBAL_PATH
        PATH_TMP = Path.GetTempPath
        InternalReflection = New ClsReflection
        InternalFormProcessor = New ClsFormProcessor
        StartThreadTicket()
    End Sub

    ''' <summary>
    ''' Writes to the console: modo 0 ends the line, 1 leaves it open.
    ''' </summary>
    Public Sub ConsWrite(ByVal testo As String, ByVal modo As Integer)
        If modo = 1 Then Console.Write(testo) Else Console.WriteLine(testo)
    End Sub

    Public Sub ConsColor(ByVal colore As ConsoleColor)
        Console.ForegroundColor = colore
    End Sub

    Public Sub ConsResetColor()
        Console.ResetColor()
    End Sub

    ''' <summary>
    ''' Searches the control's children at every depth for the name, ignoring case.
    ''' </summary>
    Public Function FindControl(ByVal padre As Control, ByVal nome As String) As Control
        For Each c As Control In padre.Controls
            If UCase(c.Name) = UCase(nome) Then Return c
            Dim trovato As Control = FindControl(c, nome)
            If Not IsNothing(trovato) Then Return trovato
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Hands a control's event to the form's member named FIELD_EVENT, when the form has it; the
    ''' value is the array of the event's arguments (sender, e).
    ''' </summary>
    Public Sub ExecuteEvent(ByVal target As Object, ByVal nome As String, ByVal ParamArray valori() As Object)
        If First.Commons.Property.DynaAccessUtils.HasProperty(target, nome) Then
            First.Commons.Property.DynaAccessUtils.SetProperty(target, nome, valori)
        End If
    End Sub

    ''' <summary>
    ''' A relative path is taken under GLOBAL_PATH; a rooted one is kept.
    ''' </summary>
    Public Function GetRelativePath(ByVal percorso As String) As String
        If percorso Is Nothing OrElse percorso = "" OrElse GLOBAL_PATH = "" Then Return percorso
        If Path.IsPathRooted(percorso) OrElse Mid(percorso, 2, 1) = ":" OrElse percorso.StartsWith("\") Then Return percorso
        Return GLOBAL_PATH & "\" & percorso
    End Function

    ''' <summary>
    ''' Loads the assembly at the path and creates the type named in full (the class of an
    ''' application has no namespace, so its full name is its name).
    ''' </summary>
    Public Function LoadAssemblyExt(ByVal dllpath As String, ByVal classname As String) As Object
        Dim asm As [Assembly] = [Assembly].LoadFrom(dllpath)
        Dim tipo As Type = asm.GetType(classname, False, True)
        If IsNothing(tipo) Then tipo = asm.GetTypes().First(Function(t) UCase(t.Name) = UCase(classname))
        Return Activator.CreateInstance(tipo)
    End Function

    ''' <summary>
    ''' Hands the loaded application what its EntryMain uses, where it has the field.
    ''' </summary>
    Public Sub InitializeDLL(ByVal dll As Object)
        Dim valori As New Dictionary(Of String, Object) From {
            {"InternalReflection", InternalReflection}, {"InternalForm", InternalFormProcessor},
            {"IFile", New IFiles}, {"__Gui", New ClsGUI}}
        For Each v In valori
            Dim campo As FieldInfo = dll.GetType().GetField(v.Key, BindingFlags.Public Or BindingFlags.Static Or BindingFlags.Instance)
            If Not IsNothing(campo) Then campo.SetValue(If(campo.IsStatic, Nothing, dll), v.Value)
        Next
    End Sub

    Public Sub RunDll(ByVal dllpath As String, ByVal args As Object, ByVal classname As String)
        If IsNothing(classname) Then classname = Path.GetFileNameWithoutExtension(dllpath)
        Dim dll As Object = LoadAssemblyExt(dllpath, classname)
        InitializeDLL(dll)
        dll.EntryMain = args
    End Sub

    Public Function ReadEncryptedFile(ByVal percorso As String) As String
        Dim testo As String = File.ReadAllText(percorso)
        Try
            Return New RTMCrypt(SQL_DECRYPT_PASSWORD).DecryptData(testo)
        Catch
            ' A wrong key gives back text that is not a list of connections.
            Return testo
        End Try
    End Function

    Public Sub WriteEncryptedFile(ByVal percorso As String, ByVal testo As String)
        File.WriteAllText(percorso, New RTMCrypt(SQL_DECRYPT_PASSWORD).EncryptData(testo))
    End Sub

    Public Function ConvertHexStringToByteArray(ByVal hex As String) As Byte()
        If hex.StartsWith("0x") Then hex = hex.Substring(2)
        Dim bytes(hex.Length \ 2 - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = Convert.ToByte(hex.Substring(i * 2, 2), 16)
        Next
        Return bytes
    End Function

    ''' <summary>
    ''' Reads a date written in DATEFORMAT (or any form the culture takes); text that is no date
    ''' gives DEFAULT_DATE.
    ''' </summary>
    Public Function verify_date(ByVal testo As String, ByVal tipo As Integer, ByVal formato As String) As Date
        If formato = "" Then formato = DATEFORMAT
        Dim risultato As Date
        If Date.TryParseExact(Trim(testo), {formato, formato & " HH:mm:ss", formato & " HH:mm"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, risultato) Then Return risultato
        If Date.TryParse(Trim(testo), risultato) Then Return risultato
        Return DEFAULT_DATE
    End Function

    Public Function Verify_time(ByVal testo As String) As Boolean
        Dim risultato As Date
        Return Date.TryParseExact(Trim(testo), {"H:mm", "H:mm:ss", "HH:mm", "HH:mm:ss"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, risultato)
    End Function

    ''' <summary>
    ''' Wraps generated code as an application class, the way the applications 001–008 are built.
    ''' Its EntryMain comes from the script's main block (ClsInterpreter.Analyze).
    ''' </summary>
    Public Function GenerateClass(ByVal nome As String, ByVal codice As String) As String
        Return "Partial Public Class " & nome & vbCrLf &
            "    Public Shared InternalReflection As Object" & vbCrLf &
            "    Public Shared InternalForm As Object" & vbCrLf &
            "    Public Shared __Gui" & vbCrLf &
            "    Public Shared IFile" & vbCrLf &
            "    Public Args" & vbCrLf &
            "    Public sInDebug As Boolean = False" & vbCrLf &
            codice & vbCrLf &
            "End Class" & vbCrLf
    End Function

    ''' <summary>
    ''' Wraps generated globals as the Globals_ module of an application.
    ''' </summary>
    Public Function GenerateGlobals(ByVal nome As String, ByVal codice As String) As String
        Return "Module Globals_" & nome & vbCrLf &
            "    Public InDebug As Boolean = False" & vbCrLf &
            "    Public Name As String = """ & LCase(nome) & ".dll""" & vbCrLf &
            "    Public gInternalReflection As Object" & vbCrLf &
            "    Public RowsAffected As Integer" & vbCrLf &
            codice & vbCrLf &
            "End Module" & vbCrLf
    End Function

End Module
