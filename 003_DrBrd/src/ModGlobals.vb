Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' The program's shared state: the loaded objects of the project, their DLLs and the runtime that
''' loads them.
''' </summary>
Public Module ModGlobals

    ''' <summary>
    ''' The runtime's reflection class, set up as RTM6.exe sets it up: it is the runtime's
    ''' InternalReflection, the one the runtime hands to each DLL it loads.
    ''' </summary>
    Public BrdInternalReflection As RTM6.ClsReflection = NewInternalReflection()
    Public MDI_MAIN As Form
    ''' <summary>
    ''' False in run mode (a project given on the command line).
    ''' </summary>
    Public ModifyAllowed As Boolean = True
    ''' <summary>
    ''' The RifObject of every loaded object, and of every board window (ObjectID -1).
    ''' </summary>
    Public Objects As New Collection
    ''' <summary>
    ''' The loaded DLL of each object, keyed "O" &amp; ObjectID.
    ''' </summary>
    Public DLLReferences As New Collection
    ''' <summary>
    ''' The highest BoardID in use.
    ''' </summary>
    Public MainBoardCounter As Integer = 0
    ''' <summary>
    ''' The highest ObjectID in use.
    ''' </summary>
    Public ObjectCount As Integer = 0
    ''' <summary>
    ''' True while a project opens its windows, so their events leave the stored places alone.
    ''' </summary>
    Public InLoad As Boolean = False

    Private Function NewInternalReflection() As RTM6.ClsReflection
        RTM6.ModGlobals.InitRuntime()
        Return RTM6.ModGlobals.InternalReflection
    End Function

    ''' <summary>
    ''' The image file as an icon; Nothing if it cannot be read.
    ''' </summary>
    Public Function GetIcon(ByVal file As String) As Icon
        Return New RTM6.ClsGDI().GetIconFromImage(file)
    End Function

    ''' <summary>
    ''' Reads a RifObject from its XML file.
    ''' </summary>
    Public Function SimpleXmlDeserialization(ByVal percorso As String) As RifObject
        Dim ser As New XmlSerializer(GetType(RifObject))
        ' deserialize without resolving DTDs or external entities
        Dim settings As New XmlReaderSettings()
        settings.DtdProcessing = DtdProcessing.Prohibit
        settings.XmlResolver = Nothing
        Using fs As New FileStream(percorso, FileMode.Open, FileAccess.Read), xr As XmlReader = XmlReader.Create(fs, settings)
            Return CType(ser.Deserialize(xr), RifObject)
        End Using
    End Function

    ''' <summary>
    ''' Closes the open boards, forgets the loaded objects and opens a new board window for the
    ''' folder; the window's Load builds board 1.
    ''' </summary>
    Public Sub NewProject(ByVal folder As String)
        For Each frm As Form In MDI_MAIN.MdiChildren
            frm.Close()
        Next
        Objects.Clear()
        DLLReferences.Clear()
        MainBoardCounter = 0
        ObjectCount = 0
        Dim NewFrm As New Form1
        NewFrm.ProjectRif = folder
        NewFrm.MdiParent = MDI_MAIN
        NewFrm.Show()
    End Sub

End Module
