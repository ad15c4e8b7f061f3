' Stand-in for the TCPLib library, written from TCPControl's handlers: a TCP server that asks
' before taking each connection and passes on what its connections receive. Events come on the
' thread that made the listener (the form's, through its SynchronizationContext), or on the
' listener's own threads if it had none.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class clsListener

    ''' <summary>
    ''' Raised for each incoming connection; a handler that sets AllowConnection to False has it
    ''' closed.
    ''' </summary>
    Public Event ConnectionRequest(ByVal Requestor As TcpClient, ByRef AllowConnection As Boolean)
    Public Event DataReceived(ByVal Client As tcpConnection, ByVal msgTag As Byte, ByVal mStream As MemoryStream)
    Public Event Disconnect(ByVal Client As tcpConnection)
    ''' <summary>
    ''' A message (a tag with no payload) from a connection; message is the tag as text.
    ''' </summary>
    Public Event MessageReceived(ByVal Client As tcpConnection, ByVal message As String)
    Public Event StringReceived(ByVal Client As tcpConnection, ByVal msgTag As Byte, ByVal message As String)

    ''' <summary>
    ''' Folder that received files are saved under, ending with a separator: the folder the program
    ''' runs in unless set.
    ''' </summary>
    Public CurrentPath As String = Directory.GetCurrentDirectory() & Path.DirectorySeparatorChar

    Private ReadOnly listener As TcpListener
    Private ReadOnly bufferSize As Integer
    Private ReadOnly context As SynchronizationContext = SynchronizationContext.Current

    ''' <summary>
    ''' Listens on every local address at port; bufferSize is the chunk in which data is read.
    ''' </summary>
    Public Sub New(ByVal port As Integer, ByVal bufferSize As Integer)
        Me.bufferSize = bufferSize
        listener = New TcpListener(IPAddress.Any, port)
        listener.Start()
        Dim t As New Thread(AddressOf AcceptLoop)
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub AcceptLoop()
        Do
            Dim requestor As TcpClient = listener.AcceptTcpClient()
            Dim allow As Boolean = True
            If context Is Nothing Then
                RaiseEvent ConnectionRequest(requestor, allow)
            Else
                context.Send(Sub(state) RaiseEvent ConnectionRequest(requestor, allow), Nothing)
            End If
            If Not allow Then
                requestor.Close()
                Continue Do
            End If
            Dim connection As New tcpConnection(requestor, bufferSize, context)
            AddHandler connection.DataReceived, Sub(c, msgTag, mStream) RaiseEvent DataReceived(c, msgTag, mStream)
            AddHandler connection.Disconnect, Sub(c) RaiseEvent Disconnect(c)
            AddHandler connection.MessageReceived, Sub(c, msgTag) RaiseEvent MessageReceived(c, CStr(msgTag))
            AddHandler connection.StringReceived, Sub(c, msgTag, message) RaiseEvent StringReceived(c, msgTag, message)
            connection.Start()
        Loop
    End Sub

End Class
