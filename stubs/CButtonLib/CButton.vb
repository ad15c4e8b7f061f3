' Stand-in for the CButtonLib library, written from RTMButton's calls: a button drawn as a
' rounded rectangle filled with a vertical colour blend, with a border, a scaled image and a
' shadowed text.
Imports System.Drawing.Drawing2D

Public Class CButton
    Inherits Button

    Private _colorFillBlend As New cBlendItems({Color.White, Color.LightGray}, {0.0F, 1.0F})
    Private _borderColor As Color = Color.DimGray
    Private _textShadow As Color = Color.Transparent
    Private _imageSize As Size = Size.Empty

    ''' <summary>
    ''' Radius of each corner in pixels; 0 is a square corner. Read on every paint.
    ''' </summary>
    Public Property Corners As New CornersProperty

    ''' <summary>
    ''' Kept for the designer code that sets them; they mark the centre and focus of a radial
    ''' fill, which this button does not draw (its fill is the vertical blend).
    ''' </summary>
    Public Property CenterPtTracker As New DesignerRectTracker
    Public Property FocusPtTracker As New DesignerRectTracker

    ''' <summary>
    ''' Colours and positions (0 to 1, top to bottom) of the fill.
    ''' </summary>
    Public Property ColorFillBlend As cBlendItems
        Get
            Return _colorFillBlend
        End Get
        Set(ByVal value As cBlendItems)
            _colorFillBlend = value
            Invalidate()
        End Set
    End Property

    Public Property BorderColor As Color
        Get
            Return _borderColor
        End Get
        Set(ByVal value As Color)
            _borderColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Colour of the text's shadow, drawn one pixel down and right; Transparent draws none.
    ''' </summary>
    Public Property TextShadow As Color
        Get
            Return _textShadow
        End Get
        Set(ByVal value As Color)
            _textShadow = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Size the image is drawn at; Empty draws it at its own size.
    ''' </summary>
    Public Property ImageSize As Size
        Get
            Return _imageSize
        End Get
        Set(ByVal value As Size)
            _imageSize = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' The base paint raises the Paint event; everything it draws is covered below.
        MyBase.OnPaint(e)
        If Width < 2 OrElse Height < 2 Then Return
        Dim g As Graphics = e.Graphics
        Using back As New SolidBrush(If(Parent Is Nothing, BackColor, Parent.BackColor))
            g.FillRectangle(back, ClientRectangle)
        End Using
        g.SmoothingMode = SmoothingMode.AntiAlias
        Using outline As GraphicsPath = RoundedRectangle(New Rectangle(0, 0, Width - 1, Height - 1)),
              fill As New LinearGradientBrush(ClientRectangle, Color.White, Color.White, LinearGradientMode.Vertical),
              border As New Pen(BorderColor)
            fill.InterpolationColors = New ColorBlend With {.Colors = ColorFillBlend.iColor, .Positions = ColorFillBlend.iPoint}
            g.FillPath(fill, outline)
            g.DrawPath(border, outline)
        End Using
        If Image IsNot Nothing Then
            Dim sz As Size = If(ImageSize.IsEmpty, Image.Size, ImageSize)
            g.DrawImage(Image, New Rectangle(Aligned(ImageAlign, sz), sz))
        End If
        Dim flags As TextFormatFlags = TextFlags(TextAlign)
        If TextShadow.A > 0 Then
            Dim shadow As Rectangle = ClientRectangle
            shadow.Offset(1, 1)
            TextRenderer.DrawText(g, Text, Font, shadow, TextShadow, flags)
        End If
        TextRenderer.DrawText(g, Text, Font, ClientRectangle, If(Enabled, ForeColor, SystemColors.GrayText), flags)
    End Sub

    Private Function RoundedRectangle(ByVal r As Rectangle) As GraphicsPath
        Dim path As New GraphicsPath
        AddCorner(path, r.Left, r.Top, Corners.UpperLeft, 180)
        AddCorner(path, r.Right - Corners.UpperRight * 2, r.Top, Corners.UpperRight, 270)
        AddCorner(path, r.Right - Corners.LowerRight * 2, r.Bottom - Corners.LowerRight * 2, Corners.LowerRight, 0)
        AddCorner(path, r.Left, r.Bottom - Corners.LowerLeft * 2, Corners.LowerLeft, 90)
        path.CloseFigure()
        Return path
    End Function

    Private Shared Sub AddCorner(ByVal path As GraphicsPath, ByVal x As Integer, ByVal y As Integer, ByVal radius As Integer, ByVal startAngle As Single)
        If radius > 0 Then
            path.AddArc(x, y, radius * 2, radius * 2, startAngle, 90)
        Else
            path.AddLine(x, y, x, y)
        End If
    End Sub

    Private Function Aligned(ByVal align As ContentAlignment, ByVal sz As Size) As Point
        Dim x As Integer = (Width - sz.Width) \ 2
        Dim y As Integer = (Height - sz.Height) \ 2
        If (align And (ContentAlignment.TopLeft Or ContentAlignment.MiddleLeft Or ContentAlignment.BottomLeft)) <> 0 Then x = 2
        If (align And (ContentAlignment.TopRight Or ContentAlignment.MiddleRight Or ContentAlignment.BottomRight)) <> 0 Then x = Width - sz.Width - 2
        If (align And (ContentAlignment.TopLeft Or ContentAlignment.TopCenter Or ContentAlignment.TopRight)) <> 0 Then y = 2
        If (align And (ContentAlignment.BottomLeft Or ContentAlignment.BottomCenter Or ContentAlignment.BottomRight)) <> 0 Then y = Height - sz.Height - 2
        Return New Point(x, y)
    End Function

    Private Shared Function TextFlags(ByVal align As ContentAlignment) As TextFormatFlags
        Dim flags As TextFormatFlags = TextFormatFlags.WordBreak Or TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter
        If (align And (ContentAlignment.TopLeft Or ContentAlignment.MiddleLeft Or ContentAlignment.BottomLeft)) <> 0 Then flags = flags And Not TextFormatFlags.HorizontalCenter
        If (align And (ContentAlignment.TopRight Or ContentAlignment.MiddleRight Or ContentAlignment.BottomRight)) <> 0 Then flags = (flags And Not TextFormatFlags.HorizontalCenter) Or TextFormatFlags.Right
        If (align And (ContentAlignment.TopLeft Or ContentAlignment.TopCenter Or ContentAlignment.TopRight)) <> 0 Then flags = flags And Not TextFormatFlags.VerticalCenter
        If (align And (ContentAlignment.BottomLeft Or ContentAlignment.BottomCenter Or ContentAlignment.BottomRight)) <> 0 Then flags = (flags And Not TextFormatFlags.VerticalCenter) Or TextFormatFlags.Bottom
        Return flags
    End Function

End Class

''' <summary>
''' Corner radii of a CButton, in pixels.
''' </summary>
Public Class CornersProperty
    Public Property UpperLeft As Integer
    Public Property UpperRight As Integer
    Public Property LowerLeft As Integer
    Public Property LowerRight As Integer
End Class
