Partial Public Class TCPControl
    ''' <summary>
    ''' Late-bound object taken from the parent form's own MyParent; every event is forwarded to
    ''' properties on it whose names are the control's Name plus a suffix such as "_DATARECEIVED".
    ''' </summary>
    Public MyParent
    ''' <summary>
    ''' When True, Load calls Initialize2, so myport, myipaddress and wAutoRun must already be set
    ''' by then.
    ''' </summary>
    Public AutoRun As Boolean = False
    Public WithEvents Server As clsListener
    Public WithEvents Client As tcpConnection
    Public myipaddress As String = ""
    Public myport As Integer = 0
    ''' <summary>
    ''' Read case-insensitively by Initialize2: "SERVER" starts a listener on myport and "CLIENT"
    ''' connects to myipaddress:myport; any other value starts neither.
    ''' </summary>
    Public wAutoRun As String = ""


    ''' <summary>
    ''' Uses late binding on ParentForm, so the control has to sit on a form that exposes MyParent.
    ''' </summary>
    Private Sub TCPControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        MyParent = CObj(Me.ParentForm).MyParent
        If AutoRun Then Initialize2()
    End Sub

    ''' <summary>
    ''' Only resolves MyParent; it opens no listener or connection.
    ''' </summary>
    Public Sub Initialize()
        MyParent = CObj(Me.ParentForm).MyParent
    End Sub

    ''' <summary>
    ''' Assigning the WithEvents fields here is what attaches the Handles methods below.
    ''' </summary>
    Public Sub Initialize2()
        MyParent = CObj(Me.ParentForm).MyParent
        Select Case UCase(wAutoRun)
            Case "SERVER"
                Server = New clsListener(myport, 4096)
            Case "CLIENT"
                Client = New tcpConnection(myipaddress, myport)
        End Select
    End Sub

    ''' <summary>
    ''' Hands the parent the requestor and the current AllowConnection value, then reads the same
    ''' property back into the ByRef flag, which the listener sees after this returns. Without that
    ''' property on the parent, the flag stays as the listener passed it.
    ''' </summary>
    Private Sub Server_ConnectionRequest(ByVal Requestor As System.Net.Sockets.TcpClient, ByRef AllowConnection As Boolean) Handles Server.ConnectionRequest
        Dim args() As Object
        ReDim args(1)
        args(0) = Requestor
        args(1) = AllowConnection
        If First.Commons.[Property].DynaAccessUtils.HasProperty(MyParent, Me.Name & "_CONNECTIONREQUEST") Then
            First.Commons.[Property].DynaAccessUtils.SetProperty(MyParent, Me.Name & "_CONNECTIONREQUEST", args)
            If First.Commons.[Property].DynaAccessUtils.HasProperty(MyParent, Me.Name & "_CONNECTIONREQUEST") Then
                AllowConnection = First.Commons.[Property].DynaAccessUtils.GetProperty(MyParent, Me.Name & "_CONNECTIONREQUEST")
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the connection carries a filename, the stream is saved under the server's CurrentPath
    ''' plus the connection's MyPath. For example, CurrentPath "C:\in\" with MyPath "sub\" and
    ''' filename "a.bin" gives "C:\in\sub\a.bin". No separator is added between the two parts.
    ''' </summary>
    Private Sub Server_DataReceived(ByVal Client As tcpConnection, ByVal msgTag As Byte, ByVal mStream As IO.MemoryStream) Handles Server.DataReceived
        If Client.filename <> "" Then
            Dim newPath As String = ""
            If Client.MyPath = "" Then
                newPath = Server.CurrentPath
            Else
                newPath = Server.CurrentPath & Client.MyPath
            End If
            ' The file is written only if the resolved path lies below CurrentPath; otherwise it
            ' is skipped silently and the parent is still notified.
            If IsInsideFolder(Server.CurrentPath, newPath & Client.filename) Then
                ' FileMode.Create overwrites any file already at that path.
                Using stream As New IO.FileStream(newPath & Client.filename, IO.FileMode.Create, IO.FileAccess.Write)
                    mStream.WriteTo(stream)
                End Using
            End If
        End If
        Dim args() As Object
        ReDim args(2)
        args(0) = Client
        args(1) = msgTag
        args(2) = mStream
        If First.Commons.[Property].DynaAccessUtils.HasProperty(MyParent, Me.Name & "_DATARECEIVED") Then
            First.Commons.[Property].DynaAccessUtils.SetProperty(MyParent, Me.Name & "_DATARECEIVED", args)

        End If
        ' Cleared after the parent is notified, so a later data block without a new filename is
        ' not written over this file.
        Client.filename = ""
        Client.MyPath = ""
    End Sub

    Private Sub Server_Disconnect(ByVal client As tcpConnection) Handles Server.Disconnect
        Dim args() As tcpConnection
        ReDim args(0)
        args(0) = client
        If First.Commons.[Property].DynaAccessUtils.HasProperty(MyParent, Me.Name & "_DISCONNECT") Then
            First.Commons.[Property].DynaAccessUtils.SetProperty(MyParent, Me.Name & "_DISCONNECT", args)
        End If
    End Sub

    Private Sub Server_MessageReceived(ByVal Client As tcpConnection, ByVal message As String) Handles Server.MessageReceived
        Dim args() As Object
        ReDim args(1)
        args(0) = Client
        args(1) = message
        If First.Commons.[Property].DynaAccessUtils.HasProperty(MyParent, Me.Name & "_MESSAGERECEIVED") Then
            First.Commons.[Property].DynaAccessUtils.SetProperty(MyParent, Me.Name & "_MESSAGERECEIVED", args)

        End If
    End Sub

    Private Sub Server_StringReceived(ByVal Client As tcpConnection, ByVal msgTag As Byte, ByVal message As String) Handles Server.StringReceived
        Dim args() As Object
        ReDim args(2)
        args(0) = Client
        args(1) = msgTag
        args(2) = message
        If First.Commons.[Property].DynaAccessUtils.HasProperty(MyParent, Me.Name & "_STRINGRECEIVED") Then
            First.Commons.[Property].DynaAccessUtils.SetProperty(MyParent, Me.Name & "_STRINGRECEIVED", args)

        End If
    End Sub

    ''' <summary>
    ''' Each handler packs its arguments into an array and sets it as the parent property. If the
    ''' parent lacks that property, the event is dropped.
    ''' </summary>
    Private Sub Client_Connect(sender As tcpConnection) Handles Client.Connect
        Dim args() As tcpConnection
        ReDim args(0)
        args(0) = sender
        If First.Commons.[Property].DynaAccessUtils.HasProperty(MyParent, Me.Name & "_CONNECT") Then
            First.Commons.[Property].DynaAccessUtils.SetProperty(MyParent, Me.Name & "_CONNECT", args)
        End If
    End Sub

    Private Sub Client_DataReceived(ByVal sender As tcpConnection, ByVal msgTag As Byte, ByVal mstream As IO.MemoryStream) Handles Client.DataReceived
        ' The check uses the Client field rather than sender; the two are the same object only
        ' while this control owns a single connection.
        If Client.filename <> "" Then
            Dim newPath As String = ""
            If Client.MyPath = "" Then
                ' An empty MyPath means the file goes to the process's working directory, which
                ' IsInsideFolder also uses as its root.
                newPath = ""
            Else
                newPath = Client.MyPath
            End If
            If newPath <> "" Then
                ' Adds a trailing separator so that concatenating the filename forms a path inside
                ' the folder, e.g. "D:\out" plus "x.txt" becomes "D:\out\x.txt".
                If Not newPath.EndsWith("\") Then
                    newPath = newPath & "\"
                End If
            End If
            If IsInsideFolder(newPath, newPath & Client.filename) Then
                Using stream As New IO.FileStream(newPath & Client.filename, IO.FileMode.Create, IO.FileAccess.Write)
                    mstream.WriteTo(stream)
                End Using
            End If
        End If
        Dim args() As Object
        ReDim args(2)
        args(0) = Client
        args(1) = msgTag
        args(2) = mstream
        If First.Commons.[Property].DynaAccessUtils.HasProperty(MyParent, Me.Name & "_DATARECEIVED") Then
            First.Commons.[Property].DynaAccessUtils.SetProperty(MyParent, Me.Name & "_DATARECEIVED", args)

        End If
    End Sub

    ''' <summary>
    ''' Uses the same "_DISCONNECT" property as the server handler, so the parent receives both
    ''' through one property.
    ''' </summary>
    Private Sub Client_Disconnect(sender As tcpConnection) Handles Client.Disconnect
        Dim args() As tcpConnection
        ReDim args(0)
        args(0) = sender
        If First.Commons.[Property].DynaAccessUtils.HasProperty(MyParent, Me.Name & "_DISCONNECT") Then
            First.Commons.[Property].DynaAccessUtils.SetProperty(MyParent, Me.Name & "_DISCONNECT", args)
        End If
    End Sub

    Private Sub Client_MessageReceived(sender As tcpConnection, ByVal msgTag As Byte) Handles Client.MessageReceived
        Dim args() As Object
        ReDim args(1)
        args(0) = Client
        args(1) = msgTag
        If First.Commons.[Property].DynaAccessUtils.HasProperty(MyParent, Me.Name & "_MESSAGERECEIVED") Then
            First.Commons.[Property].DynaAccessUtils.SetProperty(MyParent, Me.Name & "_MESSAGERECEIVED", args)

        End If
    End Sub

    Private Sub Client_StringReceived(ByVal sender As tcpConnection, ByVal msgTag As Byte, ByVal message As String) Handles Client.StringReceived
        Dim args() As Object
        ReDim args(2)
        args(0) = Client
        args(1) = msgTag
        args(2) = message
        If First.Commons.[Property].DynaAccessUtils.HasProperty(MyParent, Me.Name & "_STRINGRECEIVED") Then
            First.Commons.[Property].DynaAccessUtils.SetProperty(MyParent, Me.Name & "_STRINGRECEIVED", args)

        End If
    End Sub

    Private Sub Client_TransferProgress(ByVal Sender As tcpConnection, ByVal msgTag As Byte, ByVal Percentage As Single) Handles Client.TransferProgress
        Dim args() As Object
        ReDim args(2)
        args(0) = Client
        args(1) = msgTag
        args(2) = Percentage
        If First.Commons.[Property].DynaAccessUtils.HasProperty(MyParent, Me.Name & "_TRANSFERPROGRESS") Then
            First.Commons.[Property].DynaAccessUtils.SetProperty(MyParent, Me.Name & "_TRANSFERPROGRESS", args)
        End If
    End Sub

    ''' <summary>
    ''' Resolves both paths to absolute form and requires the target to be strictly longer than the
    ''' root and to start with it, ignoring case. With an empty base and working directory
    ''' "C:\app\", target "f.txt" gives "C:\app\f.txt" (True), while "..\f.txt" gives "C:\f.txt"
    ''' (False).
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseFolder As String, ByVal target As String) As Boolean
        Dim root As String
        If String.IsNullOrEmpty(baseFolder) Then
            root = IO.Path.GetFullPath(".")
            ' The separator is added so that a sibling such as "C:\app2\f.txt" does not match the
            ' prefix "C:\app".
            If Not root.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then
                root = root & IO.Path.DirectorySeparatorChar
            End If
        Else
            ' Backslashes are mapped to the platform separator before resolving, so Windows-style
            ' relative paths from the connection also resolve on other systems.
            root = IO.Path.GetFullPath(baseFolder.Replace("\", IO.Path.DirectorySeparatorChar))
        End If
        Dim full As String = IO.Path.GetFullPath(target.Replace("\", IO.Path.DirectorySeparatorChar))
        ' A target equal to the root itself fails the length test, so the folder can never be
        ' opened as a file.
        Return full.Length > root.Length AndAlso full.StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function



End Class
