' Holds a named document whose data is either the bytes of a file or a value stored as given.
' Setting DocumentData, the constructor and SetDocument all pass through SetData, which treats a
' string as a file path when GetRelativePath of it names an existing file and otherwise stores the
' value unchanged. The data can be written back out with WriteDataToFile. ExportDataToXML and
' ImportDataFromXML pass the whole object through SerializeObject and DeserializeObject.
Imports System.IO
Imports System.IO.File
Imports System.IO.FileInfo
Imports RTM6.ModGlobals
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization

Public Class clsDocuments
    Public Property Name As String = ""

    Public Property DocumentData() As Object
        Get
            Return _DocumentData
        End Get

        Set(value As Object)
            SetData(value)
        End Set
    End Property

    Private _DocumentData As Object


    ''' <summary>
    ''' A string naming an existing file is replaced by that file's bytes, and the file name becomes
    ''' Name only while Name is blank; any other value is kept as is. Exceptions are caught and
    ''' reported through ConsWrite, and _DocumentData keeps its earlier value.
    ''' </summary>
    Private Sub SetData(value As Object)
        Try
            If TypeOf value Is String Then
                If File.Exists(GetRelativePath(value)) Then

                    Dim fInfo As New FileInfo(GetRelativePath(value))
                    If IsNothing(_Name) OrElse _Name.Trim = "" Then _Name = fInfo.Name

                    _DocumentData = ReadAllBytes(GetRelativePath(value)) 'read the data into bytes array if value is path of the file.
                Else
                    _DocumentData = value 'Value seems to be data, because file name doesnot exists.
                End If
            Else 'if it is not string, then it is directly byte array.
                _DocumentData = value
            End If
        Catch ex As Exception
            ConsWrite("Error serializing document object.", 0)
        End Try
    End Sub

    Public Sub New()
    End Sub

    'copy constructor
    Public Sub New(args As Object)
        If IsNothing(args) Then Exit Sub
        SetDocument(args)

    End Sub


    ''' <summary>
    ''' Nothing clears the object, another clsDocuments is copied field by field, and a string goes
    ''' to SetData.
    ''' </summary>
    Sub SetDocument(value As Object)
        If IsNothing(value) Then
            _Name = ""
            _DocumentData = Nothing
            Exit Sub
        End If

        If TypeOf value Is clsDocuments Then    'if the object is datatype clsDocuments
            _Name = DirectCast(value, clsDocuments).Name
            _DocumentData = DirectCast(value, clsDocuments).DocumentData
            Exit Sub
        End If

        ' Clearing first stops an earlier name from surviving, since SetData fills Name only when
        ' it is blank.
        _Name = ""
        _DocumentData = Nothing

        If TypeOf value Is String Then
            SetData(value)
            Exit Sub

        ElseIf Not IsNothing(value) Then
            ' One element is data only; with two or more, index 0 is the name and index 1 the
            ' data, and later elements are ignored. For example {"a.pdf", bytes} sets Name to
            ' "a.pdf" and stores bytes.
            If UBound(value) = 0 Then
                SetData(value(0))
            Else
                For i = 0 To UBound(value)
                    Select Case i
                        Case 0
                            _Name = value(0)
                        Case 1
                            SetData(value(1))
                    End Select
                Next
            End If
        End If
    End Sub

    Public Sub Intialize()
        _Name = ""
        _DocumentData = Nothing
    End Sub

    'Write the byte data of document into the file 
    Public Sub WriteDataToFile(ByVal FileName As String)
        Try
            ' Exceptions are printed to the console and not rethrown.
            File.WriteAllBytes(FileName, _DocumentData)
        Catch ex As Exception
            System.Console.WriteLine(ex.Message.ToString())
        End Try
    End Sub

    'Length of the byte array\document
    Public Function BytesLength() As Integer
        If IsNothing(_DocumentData) Then
            Return 0
        Else
            ' Data stored as a string (not a file path) counts its characters.
            If TypeOf _DocumentData Is String Then Return Len(_DocumentData)
            ' The upper bound is one less than the count, so a 10-byte array gives 9 + 1 = 10.
            Return UBound(DirectCast(_DocumentData, Byte())) + 1
        End If
    End Function

    Public Function ExportDataToXML(ByVal Filename As String) As Boolean
        Dim ret As Boolean = False
        Try
            ' Any failure is swallowed and reported only by returning False.
            System.IO.File.WriteAllText(Filename, SerializeObject(Me))
            ret = True
        Catch ex As Exception

        End Try
        Return ret
    End Function

    Public Function ImportDataFromXML(ByVal Filename As String) As Boolean
        Dim ret As Boolean = False
        Try
            Dim d As New clsDocuments
            ' Unlike the export, the path goes through GetRelativePath; Me changes only after
            ' deserialization succeeds.
            d = DeserializeObject(System.IO.File.ReadAllText(GetRelativePath(Filename)))
            Me._Name = d.Name
            Me._DocumentData = d.DocumentData
            ret = True
        Catch ex As Exception

        End Try
        Return ret
    End Function

End Class
