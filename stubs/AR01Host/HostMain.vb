' Stand-in for the head-office (AR01) host, a licence (warranty) server outside this program.
' It always refuses: every request, a message ending with the byte 3, is answered with its
' first 12 characters followed by "99" (warranty over) and the byte 3. It grants nothing.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module HostMain
    ''' <summary>Listens on 127.0.0.1 at the port given as the first argument (3600 when none).</summary>
    Public Sub Main(ByVal psArgs() As String)
        Dim liPort As Integer = If(psArgs.Length > 0, CInt(psArgs(0)), 3600)
        Dim lListener As New TcpListener(IPAddress.Loopback, liPort)
        lListener.Start()
        Console.WriteLine("AR01 host stand-in on 127.0.0.1:" & liPort)
        Do
            Dim lClient As TcpClient = lListener.AcceptTcpClient()
            Dim lThread As New Thread(Sub() Serve(lClient)) With {.IsBackground = True}
            lThread.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal pClient As TcpClient)
        Using pClient
            Dim lStream As NetworkStream = pClient.GetStream()
            Do
                Dim lRequest As New MemoryStream
                Dim li As Integer = lStream.ReadByte()
                Do While li >= 0 AndAlso li <> 3
                    lRequest.WriteByte(CByte(li))
                    li = lStream.ReadByte()
                Loop
                If li < 0 Then Exit Do
                Dim lb() As Byte = lRequest.ToArray()
                Dim lReply As New MemoryStream
                lReply.Write(lb, 0, Math.Min(12, lb.Length))
                lReply.Write({AscW("9"c), AscW("9"c), 3}, 0, 3)
                lStream.Write(lReply.ToArray(), 0, CInt(lReply.Length))
            Loop
        End Using
    End Sub
End Module
