Imports First.Commons.[Property].DynaAccessUtils

''' <summary>
''' The PROGRESSBAR field: ProgressBar1 (0 to 100) shows its bound number, kept within the bar's
''' range. AutoRefreshText makes the form's refresh call RefreshField.
''' </summary>
Public Class RTMProgressbar
    Public IdObject As Integer = 0
    Public MyParent As Object
    Public Comment As String = ""
    Public AutoRefreshText As Boolean = True

    Public Sub Initialize(ByVal myWidth As Integer, ByVal myHeight As Integer)
        ProgressBar1.Top = 0
        ProgressBar1.Left = 0
        ProgressBar1.Width = myWidth
        ProgressBar1.Height = myHeight
        Me.Width = myWidth
        Me.Height = myHeight
    End Sub

    Private Sub RTMProgressbar_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        RefreshField()
    End Sub

    ''' <summary>
    ''' A bound value that is not a number leaves the bar as it is.
    ''' </summary>
    Public Sub RefreshField()
        MyParent = CObj(Me.ParentForm).MyParent
        Try
            If MyParent.MyParent.MyFillNameCollection.Contains(UCase(ProgressBar1.Name)) Then
                Dim valore As Object = GetProperty(MyParent.MyParent.MyFillCollection(UCase(ProgressBar1.Name)), MyParent.MyParent.MyFillNameCollection(UCase(ProgressBar1.Name)))
                If IsNumeric(valore) Then ProgressBar1.Value = Math.Max(ProgressBar1.Minimum, Math.Min(ProgressBar1.Maximum, CInt(valore)))
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
