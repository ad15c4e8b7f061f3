' An on/off switch control whose picture shows a boolean state, kept in step with a field reached
' through the parent chain by late-bound property access. A click toggles the state, writes it to
' the bound field, redraws, then calls an optional "_CLICK" hook on the parent. On load and
' refresh the state is read back from that field. Every redraw first calls an optional
' "_UPDATESTATE" hook.
Imports First.Commons

Public Class RTMSwitch
    Public SwitchState As Boolean = False
    Public IdObject As Integer = 0
    Public MyParent As Object
    Public Comment As String = ""
    ''' <summary>
    ''' Set while ChangeState runs, so a call back into ChangeState from a hook does nothing.
    ''' </summary>
    Public BttClick As Boolean = False
    Private Sub RTMSwitch_Load(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles Me.Load
        ' Late-bound: MyParent.MyParent must expose MyFillNameCollection and MyFillCollection,
        ' which the state methods use.
        MyParent = CObj(Me.ParentForm).MyParent
        Call UpdateState()
    End Sub

    Public Sub Initialize(ByVal myWidth As Integer, _
                          ByVal myHeight As Integer)
        Me.Width = myWidth
        Me.Height = myHeight
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        Call ChangeState()
    End Sub

    Private Sub BtnOnOff_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Call UpdateState()
        Call RefreshField()
    End Sub

    Public Sub ChangeState()
        If BttClick = False Then
            BttClick = True
            SwitchState = Not (SwitchState)
            ' METTO IL NUOVO VALORE IN MEMORIA
            If MyParent.MyParent.MyFillNameCollection.Contains(UCase(Me.PictureBox1.Name)) Then
                Call [Property].DynaAccessUtils.SetProperty(MyParent.MyParent.MyFillCollection(UCase(Me.PictureBox1.Name)), _
                                                          MyParent.MyParent.MyFillNameCollection(UCase(Me.PictureBox1.Name)), _
                                                          SwitchState)
            End If
            Call UpdateState()
            If [Property].DynaAccessUtils.HasProperty(MyParent, Me.PictureBox1.Name & "_CLICK") Then
                ' The hook receives a two-item array: this control and the new state.
                Call [Property].DynaAccessUtils.SetProperty(MyParent, Me.PictureBox1.Name & "_CLICK", New Object() {Me, SwitchState})
            End If
            BttClick = False
        End If
    End Sub

    Public Sub UpdateState()
        If [Property].DynaAccessUtils.HasProperty(MyParent, Me.PictureBox1.Name & "_UPDATESTATE") Then
            Call [Property].DynaAccessUtils.SetProperty(MyParent, Me.PictureBox1.Name & "_UPDATESTATE", New Object() {Me, SwitchState})
        End If
        If SwitchState Then
            PictureBox1.Image = InternalReflection.LoadImage(PATH_IMG & "\imgs\btnon.png")
        Else
            PictureBox1.Image = InternalReflection.LoadImage(PATH_IMG & "\imgs\btnoff.png")
        End If
    End Sub

    Public Sub RefreshField()
        ' MyParent is resolved again here, so this works without relying on the Load handler.
        MyParent = CObj(Me.ParentForm).MyParent
        Try


            If MyParent.MyParent.MyFillNameCollection.Contains(UCase(Me.PictureBox1.Name)) Then
                Dim IlValore As Object
                IlValore = [Property].DynaAccessUtils.GetProperty(MyParent.MyParent.myFillCollection(UCase(Me.PictureBox1.Name)), _
                                                               MyParent.MyParent.MyFillNameCollection(UCase(Me.PictureBox1.Name)))
                ' Only Boolean values are applied. Other types, and any exception (caught below),
                ' leave the state and picture unchanged.
                If TypeOf (IlValore) Is Boolean Then
                    SwitchState = CType(IlValore, Boolean)
                    Call UpdateState()
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
End Class
