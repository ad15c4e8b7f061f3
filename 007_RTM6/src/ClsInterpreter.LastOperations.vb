' Appends each stored binding code to StrCode. Each menu's code is then inserted, followed by a
' line break, before every matching 'AddCode:name# marker, and a leading line break is added on
' each pass. The menu collections are emptied at the end.
Partial Public Class ClsInterpreter


    Public Sub LastOperations()
        Dim cnt As Integer = 0
        For Each x As Object In collBindingName
            cnt = cnt + 1
            StrCode = StrCode & collBindingCode.Item(cnt)
        Next

        cnt = 0

        For Each x As Object In collMenuName
            cnt = cnt + 1
            x = "'" & "AddCode:" & x & "#"
            StrCode = vbCrLf & Replace(StrCode, x, collMenu(cnt) & vbCrLf & x, 1)
        Next

        collMenu.Clear()
        collMenuName.Clear()

    End Sub

End Class
