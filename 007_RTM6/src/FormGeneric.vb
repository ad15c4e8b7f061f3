''' <summary>
''' FormGeneric holds a numeric form ID and status codes for load and close events. At load, a Load
''' status of EventTrap moves to EventStarted, and any other value is left as it is.
''' </summary>
Public Class FormGeneric

    Public FormID As Integer = 0

    Public EventNone As Integer = 0
    Public EventTrap As Integer = 1
    Public EventStarted As Integer = 2
    Public EventProcessed As Integer = 4

    Public __FormLoad As Integer = EventNone
    Public __FormClosing As Integer = EventNone
    Public __FormClosed As Integer = EventNone


    Private Sub FormGeneric_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If __FormLoad = EventTrap Then
            __FormLoad = EventStarted
        End If
    End Sub

End Class
