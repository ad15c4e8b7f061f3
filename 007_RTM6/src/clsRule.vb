''' <summary>
''' Holds the state of one named rule: its detail entries, which ClsReflection.InsRuleD keys by
''' upper-case name, plus errors and warnings with matching ID collections and an untyped
''' Repository. clsRuleD describes one check within a rule: its type, parameters, check code and
''' error message.
''' </summary>
Public Class clsRule

    Public ErrorsID As New Collection
    Public Errors As New Collection
    Public CollRules As New Collection
    Public WarningsID As New Collection
    Public Warnings As New Collection
    Public Repository As Object = Nothing
    '-----------------------------------------
    Public Sub InitRule()
        ' Clears every collection and Repository so the same instance can be filled again.
        Errors.Clear() : ErrorsID.Clear() : CollRules.Clear()
        WarningsID.Clear() : Warnings.Clear()
        Repository = Nothing
    End Sub

    Public ReadOnly Property StringErrors() As String
        Get
            Dim myresult As String = ""
            For Each k In Errors
                ' The separator goes only between entries, so there is no trailing line break, and
                ' no entries give an empty string.
                If myresult <> "" Then
                    myresult &= vbCrLf
                End If
                myresult &= k
            Next
            Return myresult
        End Get
    End Property

    Public ReadOnly Property StringWarnings() As String
        Get
            Dim myresult As String = ""
            ' Joins Warnings the same way StringErrors joins Errors.
            For Each k In Warnings
                If myresult <> "" Then
                    myresult &= vbCrLf
                End If
                myresult &= k
            Next
            Return myresult
        End Get
    End Property

End Class
Public Class clsRuleD
    '-----------------------------------------
    Public RuleType As String
    Public Params As New Collection
    Public CheckCode As String
    Public ErrorString As String
    '-----------------------------------------


End Class
