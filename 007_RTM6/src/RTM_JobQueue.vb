Imports First.Commons.[Property].DynaAccessUtils

''' <summary>
''' The JOBQUEUE field: DataGridView1 lists the jobs of its bound value (a DataSet shows its first
''' table), and ProgressBar1 below it is a running bar shown while the queue works.
''' AutoRefreshText makes the form's refresh call RefreshField.
''' </summary>
Public Class RTM_JobQueue
    Public IdObject As Integer = 0
    Public MyParent As Object
    Public Comment As String = ""
    Public AutoRefreshText As Boolean = True

    Public Sub Initialize(ByVal myWidth As Integer, ByVal myHeight As Integer)
        Me.Width = myWidth
        Me.Height = myHeight
    End Sub

    Public Sub SetBarVisible(ByVal sino As Boolean)
        ProgressBar1.Visible = sino
    End Sub

    Private Sub RTM_JobQueue_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        RefreshField()
    End Sub

    Public Sub RefreshField()
        MyParent = CObj(Me.ParentForm).MyParent
        Try
            If MyParent.MyParent.MyFillNameCollection.Contains(UCase(DataGridView1.Name)) Then
                Dim valore As Object = GetProperty(MyParent.MyParent.MyFillCollection(UCase(DataGridView1.Name)), MyParent.MyParent.MyFillNameCollection(UCase(DataGridView1.Name)))
                If TypeOf valore Is DataSet Then valore = CType(valore, DataSet).Tables(0)
                DataGridView1.DataSource = valore
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
