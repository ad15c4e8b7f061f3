Imports System.ComponentModel

Public Module ModPrototype

    Public CollPrototypes As New BindingList(Of clsPrototype)

    Public Class clsPrototype

        Public Name As String = ""
        Public StrCode As String = ""
        Public CollVars As New Collection
        Public CollValues As New Collection

    End Class

End Module
