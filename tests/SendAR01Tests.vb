Imports System.Threading

''' <summary>fmAP301.SendAR01 against the head-office host's stand-in, which always refuses.</summary>
Public Class SendAR01Tests
    ''' <summary>
    ''' The in-process host listens on this port; the other test uses 39362, where nothing listens.
    ''' </summary>
    Private Const Port As Integer = 39361
    ''' <summary>
    ''' The thread is Shared because xUnit builds a new instance for each test, and the host must
    ''' start only once per run.
    ''' </summary>
    Private Shared mHost As Thread

    Public Sub New()
        Init()
        Clear("xxParam", "xxAPLog", "M_Check")
        Exec("insert into M_Check (OPDate, OrderAmt) values ('2026-11-03', 1000), ('2026-10-20', 700)")
    End Sub

    Private Function Send() As Boolean
        Dim lbOK As Boolean = True
        Run(Sub()
                Dim frm As New fmAP301
                ' SendAR01 returns False when the send fails; the frmMsg it shows modally is
                ' recorded and closed by Run's timer.
                lbOK = frm.SendAR01("2026/11/20")
                frm.Close()
            End Sub)
        Return lbOK
    End Function

    <Fact>
    Public Sub RefusedByTheHostAsPastWarranty()
        If mHost Is Nothing Then
            mHost = New Thread(Sub() AR01Host.HostMain.Main({Port.ToString})) With {.IsBackground = True}
            mHost.Start()
            ' The pause gives the host time to start listening before the first send.
            Thread.Sleep(500)
        End If
        Exec("insert into xxParam (ParamName, ParamValue) values ('AR01HostIP', '127.0.0.1'), ('AR01Port', '" & Port & "')")
        Assert.False(Send())
        Assert.Equal("本店己超過保固期了,無法再傳送業績報告", DialogsOf(Of frmMsg)()(0).Texts(0))
        Dim rs As FitsRS = goFC.Execute("select LogMsg from xxAPLog order by RNo")
        ' The first log row names the POS and an empty AR01Key; the last holds the host's refusal
        ' text.
        Assert.Equal("POS:" & gPOSID & ", AR01Key=", rs("LogMsg"))
        rs.MoveLast()
        Assert.Equal("本店己超過保固期了,無法再傳送業績報告", rs("LogMsg"))
    End Sub

    <Fact>
    Public Sub NoHostListeningSaysConnectionError()
        Exec("insert into xxParam (ParamName, ParamValue) values ('AR01HostIP', '127.0.0.1'), ('AR01Port', '39362')")
        Assert.False(Send())
        ' With no listener on the port, the message starts with the connection-error prefix.
        Assert.StartsWith("連線錯誤:", DialogsOf(Of frmMsg)()(0).Texts(0))
    End Sub
End Class
