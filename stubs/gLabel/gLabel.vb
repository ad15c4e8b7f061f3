' Stand-in for the gLabel library, written from RTMLabel's calls: a Label that, while GlowState
' is on, draws a halo of GlowColor around its text, and with Pulse on lets the halo fade in and
' out at PulseSpeed.
Imports System.Drawing.Drawing2D

Public Class gLabel
    Inherits Label

    Private _glowColor As Color = Color.White
    Private _glowState As Boolean
    Private glowAlpha As Integer = 255
    Private pulseStep As Integer = -1
    Private WithEvents PulseTimer As New Timer With {.Interval = 50}

    Public Property GlowColor As Color
        Get
            Return _glowColor
        End Get
        Set(ByVal value As Color)
            _glowColor = value
            Invalidate()
        End Set
    End Property

    Public Property GlowState As Boolean
        Get
            Return _glowState
        End Get
        Set(ByVal value As Boolean)
            _glowState = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' While on, the halo's strength moves between faint and full and back.
    ''' </summary>
    Public Property Pulse As Boolean
        Get
            Return PulseTimer.Enabled
        End Get
        Set(ByVal value As Boolean)
            PulseTimer.Enabled = value
            If Not value Then glowAlpha = 255 : Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' How much the halo's strength (0 to 255) changes every 50 ms while pulsing.
    ''' </summary>
    Public Property PulseSpeed As Integer = 10

    Private Sub PulseTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles PulseTimer.Tick
        glowAlpha += pulseStep * PulseSpeed
        If glowAlpha <= 40 OrElse glowAlpha >= 255 Then
            glowAlpha = Math.Max(40, Math.Min(255, glowAlpha))
            pulseStep = -pulseStep
        End If
        If GlowState Then Invalidate()
    End Sub

    ''' <summary>
    ''' The halo goes on the background, so the Label then draws its text over it as usual.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        MyBase.OnPaintBackground(e)
        If Not GlowState OrElse Text = "" Then Return
        Using outline As New GraphicsPath, format As New StringFormat
            format.Alignment = Placement(TextAlign, ContentAlignment.TopCenter Or ContentAlignment.MiddleCenter Or ContentAlignment.BottomCenter,
                                         ContentAlignment.TopRight Or ContentAlignment.MiddleRight Or ContentAlignment.BottomRight)
            format.LineAlignment = Placement(TextAlign, ContentAlignment.MiddleLeft Or ContentAlignment.MiddleCenter Or ContentAlignment.MiddleRight,
                                             ContentAlignment.BottomLeft Or ContentAlignment.BottomCenter Or ContentAlignment.BottomRight)
            outline.AddString(Text, Font.FontFamily, CInt(Font.Style), e.Graphics.DpiY * Font.SizeInPoints / 72, ClientRectangle, format)
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
            ' Wide faint strokes under narrower ones add up to a halo that is strongest at the text.
            For width As Integer = 12 To 2 Step -2
                Using pen As New Pen(Color.FromArgb(glowAlpha \ 6, GlowColor), width) With {.LineJoin = LineJoin.Round}
                    e.Graphics.DrawPath(pen, outline)
                End Using
            Next
        End Using
    End Sub

    Private Shared Function Placement(ByVal align As ContentAlignment, ByVal center As ContentAlignment, ByVal far As ContentAlignment) As StringAlignment
        If (align And center) <> 0 Then Return StringAlignment.Center
        If (align And far) <> 0 Then Return StringAlignment.Far
        Return StringAlignment.Near
    End Function

End Class
