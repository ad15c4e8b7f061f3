' Stand-in for the SharedInterface library, written from the runtime's SetDebugPos: what the
' debugger serves over .NET Remoting IPC and the runtime calls.
Public Interface IRTM6IPCC
    ''' <summary>
    ''' SetDebugPos sends ("", the debug position, 0, Nothing) and uses no result.
    ''' </summary>
    Sub DoCmd(ByVal command As String, ByVal position As Integer, ByVal value As Integer, ByVal data As Object)
End Interface
