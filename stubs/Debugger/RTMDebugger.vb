' Stand-in for the debugger program that the runtime's SetDebugPos notifies: it serves
' ipc://IPCFromDBG/RemoteDBG, prints each DoCmd, and then lets the runtime go on by connecting to
' the port 127.0.0.1:50889 that the runtime waits on after the call.
Imports System.Net.Sockets
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports System.Threading
Imports SharedInterface

Module RTMDebugger

    Sub Main()
        ChannelServices.RegisterChannel(New IpcChannel("IPCFromDBG"), False)
        RemotingConfiguration.RegisterWellKnownServiceType(GetType(RemoteDBG), "RemoteDBG", WellKnownObjectMode.Singleton)
        Console.WriteLine("RTMDebugger: serving ipc://IPCFromDBG/RemoteDBG (Ctrl+C ends it)")
        Thread.Sleep(Timeout.Infinite)
    End Sub

End Module

Public Class RemoteDBG
    Inherits MarshalByRefObject
    Implements IRTM6IPCC

    Public Sub DoCmd(ByVal command As String, ByVal position As Integer, ByVal value As Integer, ByVal data As Object) Implements IRTM6IPCC.DoCmd
        Console.WriteLine("DoCmd command=""{0}"" position={1} value={2} data={3}", command, position, value, data)
        ' The runtime opens its port only after DoCmd returns, so the go-ahead is sent from another thread.
        Dim t As New Thread(AddressOf GoOn)
        t.IsBackground = True
        t.Start()
    End Sub

    ''' <summary>
    ''' Connects to the runtime's port as soon as it is open and sends one line, which the runtime
    ''' reads and then goes on.
    ''' </summary>
    Private Sub GoOn()
        Do
            Try
                Using client As New TcpClient("127.0.0.1", 50889)
                    Dim go As Byte() = Text.Encoding.ASCII.GetBytes("GO" & vbCrLf)
                    client.GetStream().Write(go, 0, go.Length)
                End Using
                Console.WriteLine("sent GO to 127.0.0.1:50889")
                Return
            Catch ex As SocketException
                Thread.Sleep(100)
            End Try
        Loop
    End Sub

End Class
