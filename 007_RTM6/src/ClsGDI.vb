''' <summary>
''' Converts an image loaded from a path into an Icon through a bitmap's icon handle; on failure it
''' records the message in StrLastError and returns Nothing.
''' </summary>
Public Class ClsGDI
    Public StrLastError As String = ""
    Public Function GetIconFromImage(ImagePath As String) As Icon
        Dim res As Icon = Nothing
        Try
            res = Icon.FromHandle(New Bitmap(InternalReflection.LoadImage(ImagePath)).GetHicon)
        Catch ex As Exception
            StrLastError = "In GetIconFromImage: " + ex.Message.ToString
        End Try
        Return res
    End Function
End Class
