Imports First.Commons.[Property].DynaAccessUtils

''' <summary>
''' The LED field: a round light in PictureBox1, lit in ForeColor while its bound Boolean value is
''' True and dark otherwise. AutoRefreshText makes the form's refresh call RefreshField.
''' </summary>
Public Class RTMLed
    Public IdObject As Integer = 0
    Public MyParent As Object
    Public Comment As String = ""
    Public AutoRefreshText As Boolean = True
    Private LedState As Boolean = False

    Public Sub Initialize(ByVal myWidth As Integer, ByVal myHeight As Integer)
        Me.Width = myWidth
        Me.Height = myHeight
    End Sub

    Private Sub RTMLed_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        RefreshField()
    End Sub

    ''' <summary>
    ''' A bound value that is not Boolean leaves the light as it is.
    ''' </summary>
    Public Sub RefreshField()
        MyParent = CObj(Me.ParentForm).MyParent
        Try
            If MyParent.MyParent.MyFillNameCollection.Contains(UCase(PictureBox1.Name)) Then
                Dim valore As Object = GetProperty(MyParent.MyParent.MyFillCollection(UCase(PictureBox1.Name)), MyParent.MyParent.MyFillNameCollection(UCase(PictureBox1.Name)))
                If TypeOf valore Is Boolean Then LedState = CBool(valore)
            End If
        Catch ex As Exception
        End Try
        PictureBox1.Invalidate()
    End Sub

    ''' <summary>
    ''' The light is the largest circle that fits, centred.
    ''' </summary>
    Private Sub PictureBox1_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim lato As Integer = Math.Min(PictureBox1.Width, PictureBox1.Height) - 2
        If lato < 1 Then Exit Sub
        Dim cerchio As New Rectangle((PictureBox1.Width - lato) \ 2, (PictureBox1.Height - lato) \ 2, lato, lato)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Using pennello As New SolidBrush(If(LedState, Me.ForeColor, ControlPaint.Dark(Me.ForeColor)))
            e.Graphics.FillEllipse(pennello, cerchio)
        End Using
        e.Graphics.DrawEllipse(Pens.DimGray, cerchio)
    End Sub
End Class
