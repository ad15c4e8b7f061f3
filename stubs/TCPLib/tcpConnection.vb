' Stand-in for the TCPLib library, written from TCPControl's handlers: one TCP connection that
' carries frames of a type byte, a tag byte and a payload. A message has no payload; a string is
' its length-prefixed UTF-8 text; data is an Int32 length and the bytes; a file is its folder and
' name as strings, then the data. Events come on the thread that made the connection (the form's,
' through its SynchronizationContext), or on the connection's own thread if it had none.
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

Public Class tcpConnection

    Private Const FrameMessage As Byte = 0, FrameString As Byte = 1, FrameData As Byte = 2, FrameFile As Byte = 3

    Public Event Connect(ByVal sender As tcpConnection)
    Public Event Disconnect(ByVal sender As tcpConnection)
    Public Event MessageReceived(ByVal sender As tcpConnection, ByVal msgTag As Byte)
    Public Event StringReceived(ByVal sender As tcpConnection, ByVal msgTag As Byte, ByVal message As String)
    Public Event DataReceived(ByVal sender As tcpConnection, ByVal msgTag As Byte, ByVal mStream As MemoryStream)
    ''' <summary>
    ''' Raised while data or a file comes in, with the share received so far (0 to 100).
    ''' </summary>
    Public Event TransferProgress(ByVal sender As tcpConnection, ByVal msgTag As Byte, ByVal Percentage As Single)

    ''' <summary>
    ''' Name and folder that the data being delivered came with; set before DataReceived, both
    ''' empty for plain data.
    ''' </summary>
    Public filename As String = ""
    Public MyPath As String = ""

    Private client As TcpClient
    Private writer As BinaryWriter
    Private ReadOnly bufferSize As Integer = 4096
    Private ReadOnly context As SynchronizationContext

    ''' <summary>
    ''' Connects in the background, then raises Connect (or Disconnect if the connection fails).
    ''' </summary>
    Public Sub New(ByVal ip As String, ByVal port As Integer)
        context = SynchronizationContext.Current
        StartThread(Sub()
                        Try
                            Dim c As New TcpClient()
                            c.Connect(ip, port)
                            Attach(c)
                        Catch ex As Exception
                            Raise(Sub() RaiseEvent Disconnect(Me))
                            Return
                        End Try
                        Raise(Sub() RaiseEvent Connect(Me))
                        ReadLoop()
                    End Sub)
    End Sub

    ''' <summary>
    ''' A connection accepted by a clsListener; it starts reading on Start.
    ''' </summary>
    Friend Sub New(ByVal accepted As TcpClient, ByVal bufferSize As Integer, ByVal context As SynchronizationContext)
        Me.bufferSize = bufferSize
        Me.context = context
        Attach(accepted)
    End Sub

    Friend Sub Start()
        StartThread(AddressOf ReadLoop)
    End Sub

    Public Sub SendMessage(ByVal msgTag As Byte)
        Send(FrameMessage, msgTag, Nothing)
    End Sub

    Public Sub SendString(ByVal msgTag As Byte, ByVal message As String)
        Send(FrameString, msgTag, Sub(w) w.Write(message))
    End Sub

    Public Sub SendData(ByVal msgTag As Byte, ByVal data As Byte())
        Send(FrameData, msgTag, Sub(w) WriteBytes(w, data))
    End Sub

    ''' <summary>
    ''' Sends the file under its own name; the receiver saves it in remotePath (end it with "\")
    ''' under its own folder.
    ''' </summary>
    Public Sub SendFile(ByVal msgTag As Byte, ByVal filePath As String, Optional ByVal remotePath As String = "")
        Dim data As Byte() = File.ReadAllBytes(filePath)
        Send(FrameFile, msgTag, Sub(w)
                                    w.Write(remotePath)
                                    w.Write(Path.GetFileName(filePath))
                                    WriteBytes(w, data)
                                End Sub)
    End Sub

    Private Sub Attach(ByVal c As TcpClient)
        client = c
        writer = New BinaryWriter(c.GetStream(), Text.Encoding.UTF8)
    End Sub

    Private Sub Send(ByVal kind As Byte, ByVal msgTag As Byte, ByVal payload As Action(Of BinaryWriter))
        SyncLock writer
            writer.Write(kind)
            writer.Write(msgTag)
            If payload IsNot Nothing Then payload(writer)
            writer.Flush()
        End SyncLock
    End Sub

    Private Shared Sub WriteBytes(ByVal w As BinaryWriter, ByVal data As Byte())
        w.Write(data.Length)
        w.Write(data)
    End Sub

    Private Sub ReadLoop()
        Try
            Dim reader As New BinaryReader(client.GetStream(), Text.Encoding.UTF8)
            Do
                Dim kind As Byte = reader.ReadByte()
                Dim msgTag As Byte = reader.ReadByte()
                Select Case kind
                    Case FrameMessage
                        Raise(Sub() RaiseEvent MessageReceived(Me, msgTag))
                    Case FrameString
                        Dim message As String = reader.ReadString()
                        Raise(Sub() RaiseEvent StringReceived(Me, msgTag, message))
                    Case FrameData, FrameFile
                        Dim folder As String = "", name As String = ""
                        If kind = FrameFile Then
                            folder = reader.ReadString()
                            name = reader.ReadString()
                        End If
                        Dim data As MemoryStream = ReadBytes(reader, msgTag)
                        Raise(Sub()
                                  filename = name
                                  MyPath = folder
                                  RaiseEvent DataReceived(Me, msgTag, data)
                              End Sub)
                    Case Else
                        Throw New InvalidDataException("Unknown frame type " & kind)
                End Select
            Loop
        Catch ex As Exception
            ' The other side closed or broke off the connection, sent something that is not a
            ' frame, or a handler failed: the connection ends either way.
        End Try
        client.Close()
        Raise(Sub() RaiseEvent Disconnect(Me))
    End Sub

    Private Function ReadBytes(ByVal reader As BinaryReader, ByVal msgTag As Byte) As MemoryStream
        Dim length As Integer = reader.ReadInt32()
        Dim data As New MemoryStream(length)
        Dim buffer(bufferSize - 1) As Byte
        Do While data.Length < length
            Dim n As Integer = reader.Read(buffer, 0, CInt(Math.Min(buffer.Length, length - data.Length)))
            If n = 0 Then Throw New EndOfStreamException()
            data.Write(buffer, 0, n)
            Dim percentage As Single = CSng(data.Length * 100 / length)
            Raise(Sub() RaiseEvent TransferProgress(Me, msgTag, percentage))
        Loop
        data.Position = 0
        Return data
    End Function

    Private Sub Raise(ByVal handler As Action)
        If context Is Nothing Then handler() Else context.Send(Sub(state) handler(), Nothing)
    End Sub

    Private Shared Sub StartThread(ByVal work As ThreadStart)
        Dim t As New Thread(work)
        t.IsBackground = True
        t.Start()
    End Sub

End Class
