''' <summary>
''' Holds a Font, a SolidBrush, an X/Y position and a string as plain read/write properties, with no
''' checks or drawing logic.
''' </summary>
Public Class ClsDrawString
    ''' <summary>
    ''' Font and brush start as Nothing and are kept by reference, so both must be assigned before
    ''' they can be used.
    ''' </summary>
    Private _DrawFont As Font
    Public Property DrawFont() As Font
        Get
            Return _DrawFont
        End Get
        Set(ByVal value As Font)
            _DrawFont = value
        End Set
    End Property
    Private _DrawBrush As SolidBrush
    Public Property DrawBrush() As SolidBrush
        Get
            Return _DrawBrush
        End Get
        Set(ByVal value As SolidBrush)
            _DrawBrush = value
        End Set
    End Property
    Private _X As Integer
    Public Property X() As Integer
        Get
            Return _X
        End Get
        Set(ByVal value As Integer)
            _X = value
        End Set
    End Property
    Private _Y As Integer
    Public Property Y() As Integer
        Get
            Return _Y
        End Get
        Set(ByVal value As Integer)
            _Y = value
        End Set
    End Property
    ''' <summary>
    ''' This field has no initialiser, so it starts as Nothing rather than an empty string.
    ''' </summary>
    Private _TextString As String
    Public Property TextString() As String
        Get
            Return _TextString
        End Get
        Set(ByVal value As String)
            _TextString = value
        End Set
    End Property
End Class
