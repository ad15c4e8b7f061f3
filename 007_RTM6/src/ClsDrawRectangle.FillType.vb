Partial Public Class ClsDrawRectangle
    ''' <summary>
    ''' The values of Fill: No draws the outline with DrawPen, Yes fills with DrawBrush.
    ''' </summary>
    Public Enum FillType
        No = 0
        Yes = 1
    End Enum
End Class
