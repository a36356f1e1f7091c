''' <summary>fmAP301, the daily revenue reports: opening, its options and its reports on a day of rows.</summary>
Public Class fmAP301Tests
    Public Sub New()
        Init()
    End Sub

    <Fact>
    Public Sub OpensWithTabsAndRestoresACheckedOption()
        Run(Sub()
                Dim frm As New fmAP301
                frm.Show()
                Assert.Equal(4, frm.TabPage.TabPages.Count)
                Assert.Equal(FormatFS(gOPDate, gCalendar), frm.txtDateB.Text)
                frm.chkNoDeptTotal.Checked = True
                frm.chkInvCash.Checked = False
                frm.Close()
                frm = New fmAP301
                Assert.True(frm.chkNoDeptTotal.Checked)
                Assert.False(frm.chkInvCash.Checked)
                frm.chkNoDeptTotal.Checked = False
                frm.Close()
            End Sub)
        Assert.Equal("N", GetSetting("AP7", "AP301", "chkNoDeptTotal"))
    End Sub

    <Fact>
    Public Sub DatePickedIntoTheReportDate()
        Run(Sub()
                Dim frm As New fmAP301
                frm.Show()
                Answer = Function(f)
                             CType(f, frmDate).calDate.SetDate(#3/9/2026#)
                             Return True
                         End Function
                Raise(frm.txtDateB, "OnDoubleClick")
                Assert.Equal("2026/03/09", frm.txtDateB.Text)
                frm.Close()
            End Sub)
    End Sub
End Class
