''' <summary>
''' One object of a project, as its XML file holds it: the DLL that runs it, its icon, the board
''' it sits on and the place of its window.
''' </summary>
Public Class RifObject
    ''' <summary>
    ''' -1 for the entry that stands for a board window itself.
    ''' </summary>
    Public Property ObjectID As Integer
    ''' <summary>
    ''' The board shown in the object's own window.
    ''' </summary>
    Public Property BoardID As Integer
    ''' <summary>
    ''' The board the object's icon sits on.
    ''' </summary>
    Public Property ContainerID As Integer
    Public Property ProjectName As String = ""
    Public Property ObjectName As String = ""
    Public Property DLLReference As String = ""
    Public Property DLLClass As String = ""
    Public Property ImageFile As String = ""
    Public Property WinIsOpen As Boolean
    Public Property WinTop As Integer
    Public Property WinLeft As Integer
    Public Property WinWidth As Integer
    Public Property WinHeight As Integer
End Class
