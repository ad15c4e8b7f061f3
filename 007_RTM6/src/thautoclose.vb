Imports System.Threading

''' <summary>
''' One database kept by DataBaseAutoClose: the connection, the thread that closes it when idle,
''' the countdown that use resets (timeout) and the interval it is reset to (savetime), in ms.
''' </summary>
Public Class thautoclose
    Public dbname As Object
    Public timeout As Integer = 0
    Public savetime As Integer = 0
    Public ThreadObject As Thread
End Class
