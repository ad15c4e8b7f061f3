' Hosts a PictureBox that shows an image bound to a property of an object held by the grandparent.
' It lets the user import, export or drop image files, and it layers queued shapes onto the
' picture. RefreshField reads the image through DynaAccessUtils, and ImportImage writes a new one
' back, both using the upper-cased box name as the key. Callers add ClsGenDraw items to CollDrawer
' and trigger a repaint; Paint draws each unwritten item into a fresh bitmap that becomes the new
' image, then DrawDispose prunes the written items. When Player is set, Paint draws its FFT graph
' instead, repainted by Timer1 between StartSpectrum and StopSpectrum, and nearly every PictureBox
' event is forwarded to MyParent by name through ExecuteEvent.
Imports System.Drawing.Drawing2D, System.Drawing, System.Drawing.Imaging, System.Windows.Forms, First.Commons.Property, System.IO, System.Threading
Public Class RTMImage
    Public IdObject As Integer = 0
    ''' <summary>
    ''' Late-bound and reassigned in Load and in RefreshField from the parent form's own MyParent,
    ''' so a value set before loading is overwritten. Its MyParent holds the fill collections used
    ''' for image binding, and it is the target of the forwarded events.
    ''' </summary>
    Public MyParent
    Public Comment As String = ""
    Public ImageFile As String = ""
    ''' <summary>
    ''' Read only in Load. True attaches ContextMenuStrip2 and disables dropping; False attaches
    ''' ContextMenuStrip1 and enables dropping. Neither applies when Player is set.
    ''' </summary>
    Public OnlyRead As Boolean = False
    ''' <summary>
    ''' When not Nothing, Paint draws the FFT graph of Player.Player and skips the drawer queue, and
    ''' Load leaves the menu and drop settings untouched.
    ''' </summary>
    Public Player = Nothing
    ''' <summary>
    ''' Queue of ClsGenDraw items, each with an ObjectType tag, an ObjectClass payload and a Written
    ''' flag. Paint draws and marks items, and DrawDispose removes the marked ones. The collection
    ''' itself is the SyncLock object used during pruning.
    ''' </summary>
    Public CollDrawer As New Collection
    Public DrawFont As New Font("Arial", 12)
    Public DrawBrush As New SolidBrush(Color.Black)
    Public DrawPen As New Pen(Brushes.Black)
    ''' <summary>
    ''' True only while DrawDispose runs; WaitForDrawDispose polls it so that Paint does not walk
    ''' the queue while entries are being removed.
    ''' </summary>
    Public InDrawDispose As Boolean = False
    ''' <summary>
    ''' Places the box at the control's origin and gives the box and the control the same size, so
    ''' the picture covers the whole control. SizeMode is not changed here; Stretch sets it.
    ''' </summary>
    Public Sub Initialize(ByVal myWidth As Integer, ByVal myHeight As Integer)
        PictureBox1.Top = 0
        PictureBox1.Left = 0
        PictureBox1.Width = myWidth
        PictureBox1.Height = myHeight
        Me.Width = myWidth
        Me.Height = myHeight
    End Sub
    Private Sub RTMImage_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' ParentForm is used late-bound, so the hosting form must expose a MyParent member for
        ' this lookup to succeed.
        MyParent = CType(ParentForm, Object).MyParent
        ' Pulls the bound image from the data object as soon as the control loads, before the
        ' menus are chosen.
        RefreshField()
        If IsNothing(Player) Then
            If OnlyRead Then
                PictureBox1.ContextMenuStrip = ContextMenuStrip2
                PictureBox1.AllowDrop = False
            Else
                PictureBox1.ContextMenuStrip = ContextMenuStrip1
                PictureBox1.AllowDrop = True
            End If
        End If

    End Sub
    Public Sub SetImage(ByVal filename As String)
        ' Shows a file without writing it back to the bound property, unlike ImportImage.
        PictureBox1.Image = InternalReflection.LoadImage(filename)
    End Sub
    Public Sub Stretch()
        ' Scales the image to the box size, which distorts the picture when the aspect ratios
        ' differ.
        PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
    End Sub
    Public Sub IntRefresh()
        ' Refresh invalidates the box and repaints it at once, so Paint, including any queued
        ' drawers, runs before this returns.
        PictureBox1.Refresh()
    End Sub
    Public Sub RefreshField()

        ' The binding key is the upper-cased box name. MyFillNameCollection maps the key to a
        ' property name, and myFillCollection maps it to the object that owns that property. For a
        ' box named "Photo" the key is "PHOTO"; if the name map gives "Picture", the image becomes
        ' the Picture property of myFillCollection("PHOTO").
        MyParent = CType(ParentForm, Object).MyParent
        Try
            ' When the key is absent, nothing is read and the current image stays as it is.
            If MyParent.MyParent.MyFillNameCollection.Contains(UCase(PictureBox1.Name)) Then
                PictureBox1.Image = DynaAccessUtils.GetProperty(MyParent.MyParent.myFillCollection(UCase(PictureBox1.Name)), MyParent.MyParent.MyFillNameCollection(UCase(PictureBox1.Name)))
            End If

        Catch ex As Exception
            ' Errors from the late-bound chain or the property read are shown with the box name,
            ' so the failing binding can be identified; the image is left unchanged.
            MsgBox(PictureBox1.Name & vbCrLf & ex.Message.ToString, vbCritical)
        End Try
    End Sub
    Private Sub ImportImageToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ImportImageToolStripMenuItem.Click
        ImportImage()
    End Sub

    Private Sub ExportImageToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportImageToolStripMenuItem.Click
        ExportImage()
    End Sub

    Private Sub ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem2.Click
        Me.ExportImage()
    End Sub
    Public Sub ImportImage()
        Dim myfiles As New IFiles
        ' An empty FileFolderName is treated as a cancelled dialog, and nothing changes.
        myfiles.OpenDialog(IFiles.DialogFileTypes.OpenFile, "", "", "Bitmap|*.Bmp|JPeg|*.Jpg|Png|*.Png")
        If myfiles.FileFolderName <> "" Then
            Try
                ' The image is displayed before it is written back. If the key is missing from the
                ' fill collections, the box shows the new file while the bound property keeps its
                ' old value, and the error appears in a message box.
                PictureBox1.Image = InternalReflection.LoadImage(myfiles.FileFolderName)
                DynaAccessUtils.SetProperty(MyParent.MyParent.myFillCollection(UCase(PictureBox1.Name)), MyParent.MyParent.MyFillNameCollection(UCase(PictureBox1.Name)), PictureBox1.Image)
            Catch ex As Exception
                MsgBox(ex.Message.ToString)
            End Try
        End If
    End Sub
    Public Sub ExportImage()
        Dim myfiles As New IFiles
        myfiles.OpenDialog(IFiles.DialogFileTypes.SaveFile, "", "", "Bitmap|*.Bmp|JPeg|*.Jpg|Png|*.Png")
        If myfiles.FileFolderName <> "" Then
            Try
                ' If no image is shown, the resulting exception is caught and reported like any
                ' other save error.
                PictureBox1.Image.Save(myfiles.FileFolderName)

            Catch ex As Exception
                MsgBox(ex.Message.ToString)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns an empty string on success or the exception message on failure, so callers test the
    ''' result instead of catching; no dialog is shown.
    ''' </summary>
    Public Function SaveAs(ByVal nomefile As String) As String
        SaveAs = ""
        Try
            PictureBox1.Image.Save(nomefile)
        Catch ex As Exception
            SaveAs = ex.Message.ToString
        End Try

    End Function
    Private Sub PictureBox1_BackColorChanged(sender As Object, e As EventArgs) Handles PictureBox1.BackColorChanged
        ' Each forwarding handler builds a handler name from the box name, an underscore and the
        ' event name in upper case, then passes sender and args as an array. For example, a Click
        ' on a box named "Photo" calls "Photo_CLICK" on MyParent. How a missing handler is treated
        ' is left to ExecuteEvent.
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("BackColorChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_BackgroundImageChanged(sender As Object, e As EventArgs) Handles PictureBox1.BackgroundImageChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("BackgroundImageChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_BackgroundImageLayoutChanged(sender As Object, e As EventArgs) Handles PictureBox1.BackgroundImageLayoutChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("BackgroundImageLayoutChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_BindingContextChanged(sender As Object, e As EventArgs) Handles PictureBox1.BindingContextChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("BindingContextChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_ChangeUICues(sender As Object, e As UICuesEventArgs) Handles PictureBox1.ChangeUICues
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("ChangeUICues"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("Click"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_ClientSizeChanged(sender As Object, e As EventArgs) Handles PictureBox1.ClientSizeChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("ClientSizeChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_ContextMenuChanged(sender As Object, e As EventArgs) Handles PictureBox1.ContextMenuChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("ContextMenuChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_ContextMenuStripChanged(sender As Object, e As EventArgs) Handles PictureBox1.ContextMenuStripChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("ContextMenuStripChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_ControlAdded(sender As Object, e As ControlEventArgs) Handles PictureBox1.ControlAdded
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("ControlAdded"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_ControlRemoved(sender As Object, e As ControlEventArgs) Handles PictureBox1.ControlRemoved
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("ControlRemoved"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_CursorChanged(sender As Object, e As EventArgs) Handles PictureBox1.CursorChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("CursorChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_Disposed(sender As Object, e As EventArgs) Handles PictureBox1.Disposed
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("Disposed"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_DockChanged(sender As Object, e As EventArgs) Handles PictureBox1.DockChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("DockChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_DoubleClick(sender As Object, e As EventArgs) Handles PictureBox1.DoubleClick
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("DoubleClick"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_DragDrop(sender As Object, e As DragEventArgs) Handles PictureBox1.DragDrop
        ' Dropped files are loaded in order, and each one replaces the previous image, so after
        ' dropping three files only the last remains; DoEvents lets each intermediate image
        ' appear. Dropped images are not written back to the bound property. Non-file data skips
        ' loading, but the event is still forwarded.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim myFiles() As String
            myFiles = e.Data.GetData(DataFormats.FileDrop)
            Dim i As Integer
            For i = 0 To myFiles.Length - 1
                PictureBox1.Image = InternalReflection.LoadImage(myFiles(i))
                Application.DoEvents()
            Next
        End If
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("DragDrop"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_DragEnter(sender As Object, e As DragEventArgs) Handles PictureBox1.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Only file lists get an effect here, so other data is not accepted for dropping
            ' unless the forwarded handler on MyParent sets an effect itself.
            e.Effect = DragDropEffects.All
        End If
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("DragEnter"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_DragLeave(sender As Object, e As EventArgs) Handles PictureBox1.DragLeave
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("DragLeave"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_DragOver(sender As Object, e As DragEventArgs) Handles PictureBox1.DragOver
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("DragOver"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_EnabledChanged(sender As Object, e As EventArgs) Handles PictureBox1.EnabledChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("EnabledChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_GiveFeedback(sender As Object, e As GiveFeedbackEventArgs) Handles PictureBox1.GiveFeedback
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("GiveFeedback"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_GotFocus(sender As Object, e As EventArgs) Handles PictureBox1.GotFocus
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("GotFocus"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_HandleCreated(sender As Object, e As EventArgs) Handles PictureBox1.HandleCreated
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("HandleCreated"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_HandleDestroyed(sender As Object, e As EventArgs) Handles PictureBox1.HandleDestroyed
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("HandleDestroyed"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles PictureBox1.HelpRequested
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("HelpRequested"), New Object() {sender, hlpevent})
    End Sub

    Private Sub PictureBox1_Invalidated(sender As Object, e As InvalidateEventArgs) Handles PictureBox1.Invalidated
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("Invalidated"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_Layout(sender As Object, e As LayoutEventArgs) Handles PictureBox1.Layout
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("Layout"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_LoadCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles PictureBox1.LoadCompleted
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("LoadCompleted"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_LoadProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles PictureBox1.LoadProgressChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("LoadProgressChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_LocationChanged(sender As Object, e As EventArgs) Handles PictureBox1.LocationChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("LocationChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_LostFocus(sender As Object, e As EventArgs) Handles PictureBox1.LostFocus
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("LostFocus"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_MarginChanged(sender As Object, e As EventArgs) Handles PictureBox1.MarginChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("MarginChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_MouseCaptureChanged(sender As Object, e As EventArgs) Handles PictureBox1.MouseCaptureChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("MouseCaptureChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("MouseClick"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseDoubleClick
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("MouseDoubleClick"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseDown
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("MouseDown"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_MouseEnter(sender As Object, e As EventArgs) Handles PictureBox1.MouseEnter
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("MouseEnter"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_MouseHover(sender As Object, e As EventArgs) Handles PictureBox1.MouseHover
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("MouseHover"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_MouseLeave(sender As Object, e As EventArgs) Handles PictureBox1.MouseLeave
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("MouseLeave"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_MouseMove(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseMove
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("MouseMove"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_MouseUp(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseUp
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("MouseUp"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_MouseWheel(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseWheel
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("MouseWheel"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_Move(sender As Object, e As EventArgs) Handles PictureBox1.Move
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("Move"), New Object() {sender, e})
    End Sub
    Private Sub PictureBox1_PaddingChanged(sender As Object, e As EventArgs) Handles PictureBox1.PaddingChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("PaddingChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_Paint(sender As Object, e As PaintEventArgs) Handles PictureBox1.Paint
        ' Draws straight onto the device context of the paint Graphics, and the HDC is released
        ' before the method leaves. If the player call throws, the empty Catch swallows the error
        ' and painting falls through to the drawer queue.
        If Not IsNothing(Player) Then
            Try
                Dim hdc As IntPtr = e.Graphics.GetHdc
                Player.Player.DrawFFTGraphOnHDC(hdc, 0, 0, PictureBox1.Width, PictureBox1.Height)
                e.Graphics.ReleaseHdc(hdc)
                ' Leaving here also skips the forwarded Paint event whenever the graph was drawn.
                Exit Sub
            Catch
            End Try
        End If
        WaitForDrawDispose()
        For Each MyDrawer As ClsGenDraw In CollDrawer
            ' The item is marked before it is drawn, so an item whose drawing throws is still not
            ' drawn again on a later paint.
            If Not MyDrawer.Written Then
                MyDrawer.Written = True
                Dim bmSource As Bitmap
                ' Each item draws on a new copy of the current image, or on a blank bitmap the
                ' size of the box when there is no image, and that copy replaces the image; later
                ' items in the same pass therefore build on earlier ones.
                If IsNothing(PictureBox1.Image) Then
                    bmSource = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                Else
                    bmSource = New Bitmap(PictureBox1.Image)
                End If
                Dim TheGraphic As Graphics = Graphics.FromImage(bmSource)
                Dim MyStringDrawer As ClsDrawString
                Dim MyLineDrawer As ClsDrawLine
                Dim MyEllipseDrawer As ClsDrawEllipse
                Dim MyRectangleDrawer As ClsDrawRectangle
                Dim MyPieDrawer As ClsDrawPie
                Dim MyImageDrawer As ClsDrawImage
                ' ObjectType is matched exactly against upper-case tags. Any other value draws
                ' nothing, but it still marks the item and replaces the image with an unchanged
                ' copy.
                Select Case MyDrawer.ObjectType
                    Case "STRING"
                        MyStringDrawer = MyDrawer.ObjectClass
                        TheGraphic.DrawString(MyStringDrawer.TextString, MyStringDrawer.DrawFont, MyStringDrawer.DrawBrush, New PointF(MyStringDrawer.X, MyStringDrawer.Y))
                    Case "LINE"
                        MyLineDrawer = MyDrawer.ObjectClass
                        ' A line uses X1 and Y1 as its end point, unlike the other shapes.
                        TheGraphic.DrawLine(MyLineDrawer.DrawPen, MyLineDrawer.X, MyLineDrawer.Y, MyLineDrawer.X1, MyLineDrawer.Y1)
                    Case "ELLIPSE"
                        ' Ellipse, rectangle, pie and image all pass X1 and Y1 as width and
                        ' height, not as a corner. For example, X=10, Y=20, X1=30, Y1=40 covers
                        ' the area from (10,20) to (40,60).
                        MyEllipseDrawer = MyDrawer.ObjectClass
                        ' Only a Fill value of No draws an outline with the pen; every other value
                        ' fills with the brush. The rectangle and pie cases follow the same rule.
                        If MyEllipseDrawer.Fill = ClsDrawEllipse.FillType.No Then
                            TheGraphic.DrawEllipse(MyEllipseDrawer.DrawPen, MyEllipseDrawer.X, MyEllipseDrawer.Y, MyEllipseDrawer.X1, MyEllipseDrawer.Y1)
                        Else
                            TheGraphic.FillEllipse(MyEllipseDrawer.DrawBrush, MyEllipseDrawer.X, MyEllipseDrawer.Y, MyEllipseDrawer.X1, MyEllipseDrawer.Y1)
                        End If
                    Case "RECTANGLE"
                        MyRectangleDrawer = MyDrawer.ObjectClass
                        If MyRectangleDrawer.Fill = ClsDrawRectangle.FillType.No Then
                            TheGraphic.DrawRectangle(MyRectangleDrawer.DrawPen, MyRectangleDrawer.X, MyRectangleDrawer.Y, MyRectangleDrawer.X1, MyRectangleDrawer.Y1)
                        Else
                            TheGraphic.FillRectangle(MyRectangleDrawer.DrawBrush, MyRectangleDrawer.X, MyRectangleDrawer.Y, MyRectangleDrawer.X1, MyRectangleDrawer.Y1)
                        End If
                    Case "PIE"
                        MyPieDrawer = MyDrawer.ObjectClass
                        If MyPieDrawer.Fill = ClsDrawPie.FillType.No Then
                            ' StartAngle and SweepAngle are in degrees, measured clockwise from
                            ' the x-axis, as GDI+ expects.
                            TheGraphic.DrawPie(MyPieDrawer.DrawPen, MyPieDrawer.X, MyPieDrawer.Y, MyPieDrawer.X1, MyPieDrawer.Y1, MyPieDrawer.StartAngle, MyPieDrawer.SweepAngle)
                        Else
                            TheGraphic.FillPie(MyPieDrawer.DrawBrush, MyPieDrawer.X, MyPieDrawer.Y, MyPieDrawer.X1, MyPieDrawer.Y1, MyPieDrawer.StartAngle, MyPieDrawer.SweepAngle)
                        End If

                    Case "IMAGE"
                        MyImageDrawer = MyDrawer.ObjectClass
                        ' The source image is scaled into the X1 by Y1 box at X, Y.
                        TheGraphic.DrawImage(MyImageDrawer.Image, MyImageDrawer.X, MyImageDrawer.Y, MyImageDrawer.X1, MyImageDrawer.Y1)

                End Select
                ' Assigning a new Image also lets go of the box's reference to the previous
                ' bitmap.
                PictureBox1.Image = bmSource
            End If
        Next
        ' Runs once per paint after the queue walk, pruning the items marked in this pass.
        DrawDispose()
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("Paint"), New Object() {sender, e})
    End Sub
    Public Sub DrawDispose()
        ' Walks the 1-based Collection from the high end down, so that removing an item does not
        ' shift the indices still to be visited.
        InDrawDispose = True
        SyncLock CollDrawer
            For i As Integer = CollDrawer.Count - 1 To 1 Step -1
                If CType(CollDrawer(i), ClsGenDraw).Written Then
                    CollDrawer.Remove(i)
                End If
            Next
        End SyncLock
        InDrawDispose = False
    End Sub
    Public Sub WaitForDrawDispose()
        ' Polls every 500 ms until DrawDispose clears the flag; returns at once when no pruning is
        ' under way.
        If InDrawDispose Then Do While InDrawDispose : Thread.Sleep(500) : Loop
    End Sub

    Private Sub PictureBox1_ParentChanged(sender As Object, e As EventArgs) Handles PictureBox1.ParentChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("ParentRChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles PictureBox1.PreviewKeyDown
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("PreviewKeyDown"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_QueryAccessibilityHelp(sender As Object, e As QueryAccessibilityHelpEventArgs) Handles PictureBox1.QueryAccessibilityHelp
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("QueryAccessibilityHelp"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_QueryContinueDrag(sender As Object, e As QueryContinueDragEventArgs) Handles PictureBox1.QueryContinueDrag
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("QueryContinueDrag"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_RegionChanged(sender As Object, e As EventArgs) Handles PictureBox1.RegionChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("RegionChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_Resize(sender As Object, e As EventArgs) Handles PictureBox1.Resize
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("Resize"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_SizeChanged(sender As Object, e As EventArgs) Handles PictureBox1.SizeChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("SizeChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_SizeModeChanged(sender As Object, e As EventArgs) Handles PictureBox1.SizeModeChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("SizeModeChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_StyleChanged(sender As Object, e As EventArgs) Handles PictureBox1.StyleChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("StyleChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_SystemColorsChanged(sender As Object, e As EventArgs) Handles PictureBox1.SystemColorsChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("SystemColorsChanged"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_Validated(sender As Object, e As EventArgs) Handles PictureBox1.Validated
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("Validated"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles PictureBox1.Validating
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("Validating"), New Object() {sender, e})
    End Sub

    Private Sub PictureBox1_VisibleChanged(sender As Object, e As EventArgs) Handles PictureBox1.VisibleChanged
        ExecuteEvent(MyParent, PictureBox1.Name & "_" & UCase("VisibleChanged"), New Object() {sender, e})
    End Sub
    Sub StartSpectrum(ByVal delay As Integer)
        ' The delay is the timer interval in milliseconds. Each tick repaints, and when Player is
        ' set the repaint draws the current FFT graph. A delay of zero or less makes the Interval
        ' assignment throw.
        Timer1.Interval = delay
        Timer1.Enabled = True

    End Sub
    Sub StopSpectrum()
        ' Stops the periodic repaints; the last graph drawn stays visible until the next paint.
        Timer1.Stop()
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick


        ' The Windows Forms timer ticks on the UI thread, so this synchronous repaint runs Paint
        ' directly on that thread.
        PictureBox1.Refresh()

    End Sub
End Class
