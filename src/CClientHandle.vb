Imports System.Net.Sockets

''' <summary>One client connection of CServMO's socket server.</summary>
Public Class CClientHandle
    Implements IDisposable

    Private mClient As TcpClient

    Public Sub New(ByVal pClient As TcpClient)
        mClient = pClient
    End Sub

    ''' <summary>Closes the client's connection.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If mClient IsNot Nothing Then mClient.Close()
        mClient = Nothing
    End Sub
End Class
