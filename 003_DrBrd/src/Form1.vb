''' <summary>
''' Hosts one project board and keeps the shared Objects list in step with this window. On load it
''' builds a MainBoard and registers a RifObject entry for the board itself. It then adds to the
''' board every object whose ContainerID is that board's ID. The move, resize, shown and closing
''' handlers write the window's position, size and open state into each entry whose BoardID matches
''' the board.
''' </summary>
Public Class Form1

    Public Main_Board As MainBoard
    Public ProjectRif As String

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing and showing both skip their update while InLoad is set or before a board exists;
        ' ResizeEnd below checks only that a board exists.
        If IsNothing(Main_Board) Or InLoad Then Exit Sub
        Dim obj As RifObject
        For Each obj In Objects
            If obj.BoardID = Main_Board.BoardID Then
                obj.WinIsOpen = False
            End If
        Next
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The board is built only while the shared MainBoardCounter is 0, so a later load after it
        ' has been set to 1 creates nothing.
        If MainBoardCounter = 0 Then
            Main_Board = New MainBoard
            Main_Board.ProjectRif = ProjectRif
            Me.Text = ProjectRif
            Main_Board.Dock = DockStyle.Fill
            MainBoardCounter = 1
            Main_Board.BoardID = MainBoardCounter
            Panel1.Controls.Add(Main_Board)
            Dim boardEntry As RifObject = New RifObject
            boardEntry.BoardID = MainBoardCounter
            Dim temp() As String
            ' ObjectName takes the last backslash-separated segment: "C:\proj\board" splits into
            ' three parts, and UBound 2 picks "board"; a path without backslashes yields the whole
            ' string.
            temp = Split(ProjectRif, "\")
            boardEntry.ObjectName = temp(UBound(temp))
            boardEntry.ProjectName = ProjectRif
            boardEntry.ObjectID = -1
            Objects.Add(boardEntry)
            AggiornaIcone(MainBoardCounter)
        End If
    End Sub

    Public Sub AggiornaIcone(lBoardID As Integer)
        Dim obj As RifObject
        For Each obj In Objects
            ' Matches on ContainerID, not BoardID, so it places the objects held by that board
            ' rather than entries for the board itself.
            If obj.ContainerID = lBoardID Then
                Main_Board.AddObject(obj)
            End If
        Next
    End Sub

    Private Sub Form1_Move(sender As Object, e As EventArgs) Handles Me.Move
        If IsNothing(Main_Board) Or InLoad Then Exit Sub
        Dim obj As RifObject
        For Each obj In Objects
            If obj.BoardID = Main_Board.BoardID Then
                obj.WinTop = Top
                obj.WinLeft = Left
            End If
        Next
    End Sub

    Private Sub Form1_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        If IsNothing(Main_Board) Then Exit Sub
        Dim obj As RifObject
        For Each obj In Objects
            If obj.BoardID = Main_Board.BoardID Then
                obj.WinWidth = Width
                obj.WinHeight = Height
            End If
        Next
    End Sub

    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If IsNothing(Main_Board) Or InLoad Then Exit Sub
        Dim obj As RifObject
        For Each obj In Objects
            If obj.BoardID = Main_Board.BoardID Then
                obj.WinIsOpen = True
            End If
        Next
    End Sub


End Class
