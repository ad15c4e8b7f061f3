' Helpers for a class that works with loosely typed data: scanning Collections with late-bound
' comparison, loading delimited text lines into a bindable list of records, filling an object from
' a matching DataSet row, finding the parent process through WMI, and guessing what kind of
' content a value holds. Records and objects are reached by property name through DynaAccessUtils,
' so field names drive every mapping. GetContentType builds on IsContentType and checks IMAGE and
' BOOLEAN before the string tests. AddPath, SubZero and CounterPath only write shared class state
' (collPaths, SqlCount, FolderCounters).
Imports System.CodeDom.Compiler
Imports System.Reflection
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Management
Imports First.Commons

Partial Public Class ClsReflection
    ''' <summary>
    ''' Keeps the first element, then replaces it whenever a later element compares greater with
    ''' late-bound &gt;, so {3, 9, 4} gives 9; an empty collection gives Nothing.
    ''' </summary>
    Function GetHighest(collezione As Collection) As Object

        GetHighest = Nothing

        For Each el In collezione
            If IsNothing(GetHighest) Then
                GetHighest = el
            Else
                If el > GetHighest Then GetHighest = el
            End If
        Next

    End Function
    ''' <summary>
    ''' Mirror of GetHighest using &lt;, so {3, 9, 4} gives 3; an empty collection gives Nothing.
    ''' </summary>
    Function GetLowest(collezione As Collection) As Object

        GetLowest = Nothing

        For Each el In collezione
            If IsNothing(GetLowest) Then
                GetLowest = el
            Else
                If el < GetLowest Then GetLowest = el
            End If
        Next

    End Function
    ''' <summary>
    ''' Late-bound = against each element, stopping at the first match; an empty collection gives
    ''' False.
    ''' </summary>
    Function Contains(collezione As Collection, valore As Object) As Boolean

        Contains = False

        For Each el In collezione
            If el = valore Then
                Contains = True
                Exit For
            End If
        Next

    End Function
    ''' <summary>
    ''' GetBytes never writes the byte-order mark that the True argument enables, so the bytes
    ''' decode straight back to the same text.
    ''' </summary>
    Public Function EncodeUTF8(ByVal str As String) As String

        Dim bytesUTF = New System.Text.UTF8Encoding(True).GetBytes(str)

        Dim utfstr As String = New System.Text.UTF8Encoding(True).GetString(bytesUTF)


        Return utfstr



    End Function
    Public Function DecodeUTF8(ByVal str As String) As String

        ' Like EncodeUTF8, a UTF-8 round trip, so "è" comes back as "è".
        Dim bytesUTF = New System.Text.UTF8Encoding().GetBytes(str)

        Dim utfstr As String = New System.Text.UTF8Encoding().GetString(bytesUTF)

        Return utfstr

    End Function
    ''' <summary>
    ''' Returns 0 when recdest is not an IBindingList, the final record count on success, and minus
    ''' the current count if a property cannot be set. Each line becomes one record, and its cells
    ''' go by position to the pipe-separated names in that record's __Fields.
    ''' </summary>
    Function ReflectFileIntoRecordBinding(nomefile As String, recdest As Object, ByVal ignoreemptyrows As Boolean, Optional fieldsep As String = ";", Optional rowrep As String = vbCrLf) As Integer


        ReflectFileIntoRecordBinding = 0

        If TypeOf recdest Is IBindingList Then


            recdest.clear()


            Dim nrfielderror As Integer = 0

            Dim allrows = System.IO.File.ReadAllLines(GetRelativePath(nomefile))

            For Each rigalett In allrows


                ' Blank lines are skipped before AddNew, so they never leave an empty record
                ' behind.
                If ignoreemptyrows = True Then If Trim(rigalett) = "" Then Continue For


                CType(recdest, IBindingList).AddNew()

                Dim recfields() As Object = Split(rigalett, fieldsep).Cast(Of Object).ToArray
                Dim keyindex As Integer = -1

                For Each campo In Split(recdest(recdest.count - 1).__Fields, "|")

                    keyindex += 1

                    ' A line with fewer cells than fields leaves the remaining properties as
                    ' AddNew made them; cells beyond the field count are ignored.
                    If keyindex > UBound(recfields) Then Continue For

                    ' A cell wrapped in double quotes loses the outer pair and doubled quotes
                    ' collapse, so "a""b" becomes a"b.
                    If TypeOf recfields(keyindex) Is String AndAlso
                       Len(recfields(keyindex)) > 0 AndAlso
                       (Mid(recfields(keyindex), 1, 1) = Chr(34) And Mid(recfields(keyindex), Len(recfields(keyindex)), 1) = Chr(34)) Then
                        recfields(keyindex) = Mid(recfields(keyindex), 2, Len(recfields(keyindex)) - 2)
                        recfields(keyindex) = Replace(recfields(keyindex), Chr(34) & Chr(34), Chr(34))
                    End If

                    ' The header check applies only while the list holds one record. A first line
                    ' that repeats field names skips those cells, and its record is removed at the
                    ' end.
                    If TypeOf recfields(keyindex) Is String AndAlso
                        (UCase(recfields(keyindex).trim) = UCase(campo.trim) And
                        recdest.count = 1) Then nrfielderror = 1 : Continue For


                    ' The conversion applied to the cell depends on the declared property type of
                    ' the target field.
                    Select Case UCase(First.Commons.Property.DynaAccessUtils.GetPropertyType(recdest(recdest.count - 1), campo).Name)

                        Case UCase("DATETIME")

                            ' An empty date cell becomes DEFAULT_DATE before going through
                            ' verify_date.
                            If recfields(keyindex) = "" Then recfields(keyindex) = DEFAULT_DATE
                            recfields(keyindex) = verify_date(recfields(keyindex), 0, "")

                        ' String cells are passed on as read; VB cases do not fall through into
                        ' IMAGE.
                        Case UCase("STRING")
                        Case UCase("IMAGE")


                            ' An image cell is taken as a file path and replaced by the loaded
                            ' image only if that file exists; load errors are swallowed and the
                            ' cell text is kept.
                            Try
                                If IO.File.Exists(GetRelativePath(recfields(keyindex))) Then
                                    recfields(keyindex) = LoadImage(recfields(keyindex))
                                End If
                            Catch
                            End Try

                        Case Else
                            ' For every other type an empty cell becomes 0.
                            If recfields(keyindex) = "" Then recfields(keyindex) = 0

                    End Select

                    Try
                        Call First.Commons.Property.DynaAccessUtils.SetProperty(recdest(recdest.count - 1),
                                                         campo,
                                                         recfields(keyindex))
                    Catch
                        ' For example, a failure while filling the fourth record returns -4, and
                        ' the records added so far stay in the list.
                        ReflectFileIntoRecordBinding = recdest.count * -1
                        Exit Function

                    End Try

                Next

            Next

            ' For example, a header plus three data lines leaves three records and returns 3.
            If nrfielderror = 1 Then recdest.RemoveAt(0)
            Return recdest.count

        End If

    End Function
    ''' <summary>
    ''' Collection.Add without a key, so the same path can be stored more than once.
    ''' </summary>
    Sub AddPath(percorso As String)
        collPaths.Add(percorso)
    End Sub
    ''' <summary>
    ''' Picks as match keys the properties of Cosa that are columns of the first table and hold a
    ''' set value. It then copies every shared column from the first row equal on all keys into
    ''' Cosa. With no keys, the first row matches.
    ''' </summary>
    Sub FillUsing(ByRef Cosa As Object, ConCosa As DataSet)

        Dim UseBy As New Collection

        For Each campo In First.Commons.Property.DynaAccessUtils.GetPropertyNames(Cosa)

            If ConCosa.Tables(0).Columns.Contains(campo) Then

                ' Images never act as keys, and the date 1/1/1800 and empty strings count as
                ' unset.
                If TypeOf First.Commons.Property.DynaAccessUtils.GetProperty(Cosa, campo) Is Image Then Continue For
                If TypeOf First.Commons.Property.DynaAccessUtils.GetProperty(Cosa, campo) Is Date Then If First.Commons.Property.DynaAccessUtils.GetProperty(Cosa, campo) = #1/1/1800# Then Continue For
                If TypeOf First.Commons.Property.DynaAccessUtils.GetProperty(Cosa, campo) Is String Then If First.Commons.Property.DynaAccessUtils.GetProperty(Cosa, campo) = "" Then Continue For
                Try
                    ' Values other than strings whose Val is 0 are dropped as keys; a non-empty
                    ' string is kept, e.g. a code "AB12". If Val throws, the field is kept as a key.
                    If Not TypeOf First.Commons.Property.DynaAccessUtils.GetProperty(Cosa, campo) Is String AndAlso Val(First.Commons.Property.DynaAccessUtils.GetProperty(Cosa, campo)) = 0 Then Continue For
                Catch
                End Try
                UseBy.Add(campo)
            End If

        Next

        For Each rigadt As DataRow In ConCosa.Tables(0).Rows
            Dim MatchCounter As Integer = 0
            For Each campo In UseBy

                ' String keys compare after trimming both sides, so "AB12 " matches "AB12"; other
                ' keys use late-bound =.
                If TypeOf First.Commons.Property.DynaAccessUtils.GetProperty(Cosa, campo) Is String Then
                    Dim myvalue As String = Trim(First.Commons.Property.DynaAccessUtils.GetProperty(Cosa, campo))

                    If myvalue = Trim(rigadt.Item(campo)) Then
                        MatchCounter += 1
                    End If

                Else
                    If First.Commons.Property.DynaAccessUtils.GetProperty(Cosa, campo) = rigadt.Item(campo) Then
                        MatchCounter += 1
                    End If

                End If

            Next

            ' A row matches only when every key matched, e.g. three keys need MatchCounter = 3.
            If MatchCounter = UseBy.Count Then

                'Allinea il prodotto con la riga (e tutti i relativi campi)

                For Each campo In First.Commons.Property.DynaAccessUtils.GetPropertyNames(Cosa)
                    If ConCosa.Tables(0).Columns.Contains(campo) Then
                        ' All shared columns are copied, not only the keys, and no later rows are
                        ' examined.
                        Call First.Commons.Property.DynaAccessUtils.SetProperty(Cosa, campo, rigadt.Item(campo))
                    End If
                Next

                Exit For

            End If

        Next

    End Sub
    Public Function GetParentProcessID() As Integer
        GetParentProcessID = -1
        Dim CurProcID As Integer = Process.GetCurrentProcess.Id
        ' WMI Win32_Process instances are keyed by Handle, which holds the process ID as text.
        Dim MyWmiObject As New ManagementObject("Win32_Process.Handle='" & CurProcID & "'")
        GetParentProcessID = MyWmiObject("ParentProcessID").ToString
    End Function

    ''' <summary>
    ''' Returns the parent's process name, or "" when the ID is -1. GetProcessById raises an
    ''' ArgumentException if no process has that ID, for example after the parent has exited.
    ''' </summary>
    Function GetParentProcess() As String

        GetParentProcess = ""

        If GetParentProcessID() <> -1 Then

            GetParentProcess = Process.GetProcessById(GetParentProcessID()).ProcessName

        End If

    End Function
    ''' <summary>
    ''' The type name is trimmed and case-insensitive; an unknown name gives False.
    ''' </summary>
    Function IsContentType(valore As Object, tipo As String) As Boolean

        IsContentType = False

        Select Case UCase(tipo.Trim)

            Case UCase("IMAGE")

                If TypeOf valore Is Image Then IsContentType = True : Exit Function
                ' Nothing, single bytes, byte arrays and strings starting with "0x" such as "0x1F"
                ' all count as image content.
                If IsNothing(valore) Then IsContentType = True : Exit Function
                If TypeOf valore Is Byte Then IsContentType = True : Exit Function
                If TypeOf valore Is Byte() Then IsContentType = True : Exit Function
                If TypeOf valore Is String AndAlso Len(valore) > 1 AndAlso Mid(valore, 1, 2) = "0x" Then IsContentType = True : Exit Function

            Case UCase("DATE")

                If TypeOf valore Is DateTime Then IsContentType = True : Exit Function
                If IsNothing(valore) Then IsContentType = False : Exit Function

                If TypeOf valore Is String Then

                    If Trim(valore) = "" Then IsContentType = False : Exit Function

                    Dim nondatefound As Boolean = False

                    ' Only digits, "/", "-", "." and spaces pass, so "12/05/2020" goes on to
                    ' verify_date while "May 5" fails at "M".
                    For cntchar = 1 To Len(valore)
                        Select Case Mid(valore, cntchar, 1)
                            Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "0", "/", "-", ".", " "
                            Case Else
                                IsContentType = False : Exit Function
                        End Select

                    Next

                    If nondatefound Then Exit Function

                    verify_date(valore, 0, "")

                    IsContentType = True

                End If


            Case UCase("BOOLEAN")

                If TypeOf valore Is Boolean Then IsContentType = True : Exit Function
                If IsNothing(valore) Then IsContentType = False : Exit Function

                If TypeOf valore Is String Then
                    ' Only the words TRUE or FALSE, in any case and with spaces trimmed, count;
                    ' "1" does not.
                    Select Case UCase(Trim("" & valore))
                        Case UCase("TRUE"), UCase("FALSE")
                            IsContentType = True : Exit Function
                    End Select

                End If

            Case UCase("STRING")

                ' Any string counts, even "123"; a value that is not a string counts only when it
                ' is not numeric.
                If TypeOf valore Is String Then IsContentType = True : Exit Function
                If IsNothing(valore) Then IsContentType = False : Exit Function
                If IsNumeric(valore) = True Then IsContentType = False : Exit Function

                IsContentType = True

            Case UCase("NUMBER")

                IsContentType = IsNumeric(valore)

        End Select


    End Function
    ''' <summary>
    ''' Values that are not strings still reach the character scan when IsContentType calls them
    ''' STRING, but a numeric non-string such as 42 fails that test and keeps the default "STRING".
    ''' </summary>
    Function GetContentType(valore As Object) As String

        GetContentType = "STRING"

        If IsContentType(valore, "IMAGE") Then GetContentType = "IMAGE" : Exit Function
        If IsContentType(valore, "BOOLEAN") Then GetContentType = "BOOLEAN" : Exit Function

        If IsContentType(valore, "STRING") Then

            ' Unlike the DATE check, a comma is allowed here, so "12,5" passes the scan and
            ' becomes NUMBER through IsNumeric, while "12/05/2020" fails IsNumeric and becomes
            ' DATE.
            For cntchar = 1 To Len(valore)
                Select Case Mid(valore, cntchar, 1)
                    Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "0", "/", "-", ".", ",", " "
                    Case Else
                        GetContentType = "STRING" : Exit Function
                End Select
            Next

            If IsNumeric(valore) Then
                GetContentType = "NUMBER"
            Else
                GetContentType = "DATE"
            End If

        End If

    End Function
    ''' <summary>
    ''' Resets the shared SqlCount counter to zero.
    ''' </summary>
    Public Sub SubZero()

        SqlCount = 0

    End Sub
    Public Sub CounterPath(mycpath As String)

        ' Stores the path in the shared FolderCounters field.
        FolderCounters = mycpath

    End Sub
End Class
