''' <summary>
''' The board docked into a board window: the icon and name of each object on it.
''' </summary>
Public Class MainBoard

    Public ProjectRif As String
    Public BoardID As Integer

    ''' <summary>
    ''' Shows the object under its name, with the icon of its image file (none if that cannot be
    ''' read); the item's key is "O" &amp; ObjectID.
    ''' </summary>
    Public Sub AddObject(ByVal obj As RifObject)
        Dim ico As Icon = GetIcon(obj.ImageFile)
        If Not IsNothing(ico) Then ImageList1.Images.Add("O" & obj.ObjectID, ico)
        ListView1.Items.Add("O" & obj.ObjectID, obj.ObjectName, "O" & obj.ObjectID)
    End Sub

End Class
