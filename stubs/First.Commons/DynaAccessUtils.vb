' Stand-in for the First.Commons library, written from its callers in the runtime: reads and
' writes an object's public properties and public fields by name through reflection.
Imports System.Reflection
Imports Microsoft.VisualBasic.CompilerServices

Namespace First.Commons.[Property]

    Public Module DynaAccessUtils

        ''' <summary>
        ''' The public property (without index parameters) or public field of that exact name, or
        ''' Nothing. Names match case-sensitively: callers that accept any case search
        ''' GetPropertyNames themselves.
        ''' </summary>
        Private Function FindMember(ByVal obj As Object, ByVal name As String) As MemberInfo
            If obj Is Nothing OrElse name Is Nothing Then Return Nothing
            For Each p As PropertyInfo In obj.GetType().GetProperties()
                If p.Name = name AndAlso p.GetIndexParameters().Length = 0 Then Return p
            Next
            Return obj.GetType().GetField(name)
        End Function

        Private Function FindExisting(ByVal obj As Object, ByVal name As String) As MemberInfo
            Dim m As MemberInfo = FindMember(obj, name)
            If m Is Nothing Then Throw New MissingMemberException(If(obj Is Nothing, "Nothing", obj.GetType().FullName), name)
            Return m
        End Function

        Public Function HasProperty(ByVal obj As Object, ByVal name As String) As Boolean
            Return FindMember(obj, name) IsNot Nothing
        End Function

        Public Function GetProperty(ByVal obj As Object, ByVal name As String) As Object
            Dim m As MemberInfo = FindExisting(obj, name)
            If TypeOf m Is PropertyInfo Then Return DirectCast(m, PropertyInfo).GetValue(obj, Nothing)
            Return DirectCast(m, FieldInfo).GetValue(obj)
        End Function

        ''' <summary>
        ''' A value not of the member's type is converted the way Visual Basic converts it (e.g.
        ''' "12" to Integer); DBNull becomes Nothing, the type's default.
        ''' </summary>
        Public Sub SetProperty(ByVal obj As Object, ByVal name As String, ByVal value As Object)
            Dim m As MemberInfo = FindExisting(obj, name)
            Dim t As Type = GetPropertyType(obj, name)
            If TypeOf value Is DBNull Then value = Nothing
            If value IsNot Nothing AndAlso Not t.IsInstanceOfType(value) Then value = Conversions.ChangeType(value, t)
            If TypeOf m Is PropertyInfo Then
                DirectCast(m, PropertyInfo).SetValue(obj, value, Nothing)
            Else
                DirectCast(m, FieldInfo).SetValue(obj, value)
            End If
        End Sub

        Public Function GetPropertyType(ByVal obj As Object, ByVal name As String) As Type
            Dim m As MemberInfo = FindExisting(obj, name)
            If TypeOf m Is PropertyInfo Then Return DirectCast(m, PropertyInfo).PropertyType
            Return DirectCast(m, FieldInfo).FieldType
        End Function

        ''' <summary>
        ''' The names of the public properties (without index parameters), then of the public fields.
        ''' </summary>
        Public Function GetPropertyNames(ByVal obj As Object) As String()
            Dim names As New List(Of String)
            For Each p As PropertyInfo In obj.GetType().GetProperties()
                If p.GetIndexParameters().Length = 0 AndAlso Not names.Contains(p.Name) Then names.Add(p.Name)
            Next
            For Each f As FieldInfo In obj.GetType().GetFields()
                names.Add(f.Name)
            Next
            Return names.ToArray()
        End Function

    End Module

End Namespace
