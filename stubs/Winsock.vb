' Stand-in for two event-argument types of the Winsock component library that the chat client
' was written against; no package registry serves that library. Only what runCS uses is here.

Public Class WinsockConnectedEventArgs
    Inherits EventArgs
    Public ReadOnly RemoteHost As String, RemotePort As String

    Public Sub New(host As String, port As String)
        RemoteHost = host
        RemotePort = port
    End Sub
End Class

Public Class WinsockCollectionCountChangedEventArgs
    Inherits EventArgs
End Class
