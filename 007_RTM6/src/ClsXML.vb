Imports System.ComponentModel
Imports System.Globalization
Imports First.Commons.[Property].DynaAccessUtils

''' <summary>
''' Writes a record, or a binding list of records, as XML and reads it back. A record's fields are
''' the properties named in its __Fields ("A|B|C"), one element each, with values in the XML
''' (invariant) form.
''' </summary>
Public Class ClsXML
    ''' <summary>
    ''' The element nome holding obj; a list holds one Item element per record. Each level
    ''' indents by two spaces.
    ''' </summary>
    Public Function ToXml(ByVal level As Integer, ByVal nome As String, ByVal obj As Object) As String
        Dim rientro As String = Space(level * 2)
        Dim testo As String = rientro & "<" & nome & ">" & vbCrLf
        If TypeOf obj Is IBindingList Then
            For Each elemento As Object In obj
                testo &= ToXml(level + 1, "Item", elemento)
            Next
        ElseIf HasProperty(obj, "__Fields") Then
            For Each campo As String In Split(GetProperty(obj, "__Fields"), "|")
                testo &= rientro & "  " & New XElement(campo, If(GetProperty(obj, campo), "")).ToString() & vbCrLf
            Next
        End If
        Return testo & rientro & "</" & nome & ">" & vbCrLf
    End Function

    ''' <summary>
    ''' Reads the XML text that ToXml wrote into obj and returns obj: a list gets a new
    ''' record (AddNew) per Item, a record each of its __Fields that the element holds. nodo is the
    ''' element being read (Nothing parses xml) and level its depth; campo and indice are the
    ''' caller's "" and -1, which this reader does not need.
    ''' </summary>
    Public Function FromXml(ByVal xml As String, ByVal level As Integer, ByVal nodo As XElement, ByVal obj As Object, ByVal campo As String, ByVal indice As Integer) As Object
        If IsNothing(nodo) Then nodo = XElement.Parse(xml)
        If TypeOf obj Is IBindingList Then
            For Each elemento As XElement In nodo.Elements("Item")
                FromXml(xml, level + 1, elemento, CType(obj, IBindingList).AddNew(), campo, indice)
            Next
        ElseIf HasProperty(obj, "__Fields") Then
            For Each nome As String In Split(GetProperty(obj, "__Fields"), "|")
                Dim valore As XElement = nodo.Element(nome)
                If Not IsNothing(valore) Then
                    SetProperty(obj, nome, Convert.ChangeType(valore.Value, GetPropertyType(obj, nome), CultureInfo.InvariantCulture))
                End If
            Next
        End If
        Return obj
    End Function
End Class
