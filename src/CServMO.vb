' Holds a TCP listener plus paired thread and client-handler arrays, and shuts them down: StopServ
' disposes each handler in the first miThreadCount slots, clears the matching thread slot, then
' stops the listener.
Option Compare Text
Imports System
Imports System.Net.Sockets
Imports System.Threading
Public Class CServMO

    ' Declare SockServer (ClientHandle 과 유사하게 만듬)
    '============================================================
    Private sockServer As TcpListener
    Private miPortNo As Integer
    Private msUTF8MODE As String
    Private msCntStr As String
    Private Const ENDCHAR As Byte = 3
    '============================================================

    ' Declare ThreadPool
    '============================================================
    Private Const MAX_THREAD As Integer = 20
    ''' <summary>
    ''' With MAX_THREAD at 20, VB declares indices 0 to 20, so there are 21 slots; tHandle(i) pairs
    ''' with oHandle(i).
    ''' </summary>
    Private tHandle(MAX_THREAD) As System.Threading.Thread
    Private oHandle(MAX_THREAD) As CClientHandle
    ''' <summary>
    ''' StopServ reads this as the number of filled slots from index 0; at zero its loop does
    ''' nothing.
    ''' </summary>
    Private miThreadCount As Integer
    '============================================================

    ' Declare client menu
    '============================================================
    Private msCntStrMenu As String
    '============================================================

    '============================================================
    ' Server 가동 중지
    ' Input:
    '    none
    ' Output:
    '    none
    '============================================================
    Public Sub StopServ()
        ' An exception in any step skips the remaining steps, including sockServer.Stop.
        Try

            Dim i As Integer
            For i = 0 To miThreadCount - 1
                oHandle(i).Dispose()
                tHandle(i) = Nothing
            Next i
            ' Stop Listening Port
            sockServer.Stop()

        Catch ex As Exception
            ErrorSave("StopServer", "")
        End Try
    End Sub
    '============================================================

End Class
