' Wraps TreeView1 in a control that the host sizes and fills with nodes. On Load it copies
' MyParent from the parent form. A node double-click is handed to a parent property named after
' MenuName through the DynaAccessUtils HasProperty and SetProperty helpers. AutoIcon walks the
' nodes recursively to decide whether the image list is kept.
Imports First.Commons.[Property].DynaAccessUtils

Public Class RTMTreeView
    Public IdObject As Integer = 0
    Public MyParent As Object
    Public Comment As String = ""
    Public ImageFile As String = ""
    Public MenuName As String = ""
    Public Sub Initialize(ByVal myWidth As Integer, myHeight As Integer)
        ' The tree is placed at 0,0 with the same size as the control, so it fills the control
        ' exactly.
        TreeView1.Top = 0
        TreeView1.Left = 0
        TreeView1.Width = myWidth
        TreeView1.Height = myHeight
        Me.Width = myWidth
        Me.Height = myHeight
    End Sub
    Private Sub RTMTreeView_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        MyParent = CObj(Me.ParentForm).MyParent
    End Sub
    Private Sub TreeView1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TreeView1.KeyDown
    End Sub

    Private Sub TreeView1_NodeMouseClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseClick
    End Sub
    Public Sub AddNode(ByVal nodo As TreeNode)
        Me.TreeView1.Nodes.Add(nodo)
    End Sub
    Public Sub ClearNodes()
        Me.TreeView1.Nodes.Clear()
    End Sub

    Private Sub TreeView1_NodeMouseDoubleClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseDoubleClick
        ' If MenuName is "main", the property "Menu_MAIN" receives an array of sender and e. If
        ' the parent has no such property, the double-click is ignored.
        If HasProperty(MyParent, "Menu_" & UCase(MenuName)) Then SetProperty(MyParent, "Menu_" & UCase(MenuName), New Object() {sender, e})
    End Sub

    Public Sub ImgList(ByVal images As System.Windows.Forms.ImageList)
        Me.TreeView1.ImageList = images
    End Sub
    ''' <summary>
    ''' Passing Nothing starts from the root nodes. Returns True as soon as a node with an image
    ''' index is found. When none is found in the whole tree, the image list is removed.
    ''' </summary>
    Public Function AutoIcon(ByVal nodi As System.Windows.Forms.TreeNodeCollection) As Boolean
        Dim retval As Boolean = False
        If IsNothing(nodi) Then nodi = Me.TreeView1.Nodes
        For Each nodo As System.Windows.Forms.TreeNode In nodi
            ' An ImageIndex of -1 means the node has no image of its own.
            If nodo.ImageIndex > -1 Then
                retval = True
                Exit For
            Else
                ' AndAlso skips the recursive call for leaf nodes. A True result from a subtree
                ' ends the loop at this level too.
                If nodo.Nodes.Count > 0 AndAlso AutoIcon(nodo.Nodes) Then retval = True : Exit For
            End If
        Next
        ' Only the call that works on the root collection can clear the image list. Recursive
        ' calls on child collections only report back, so one image-bearing node anywhere keeps
        ' the list.
        If retval = False And nodi Is Me.TreeView1.Nodes Then Me.TreeView1.ImageList = Nothing
        Return retval
    End Function
End Class
