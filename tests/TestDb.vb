Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: the program's globals and database as Sub Main sets them, SQL run on it, and
''' WinForms work run on one UI thread where modal dialogs are answered from a timer.
''' </summary>
Public Module TestDb
    Private mbInit As Boolean

    ''' <summary>Sets the globals and opens goFC from App.config, as the start does; the saved AP7 settings start empty.</summary>
    Public Sub Init()
        If mbInit Then Exit Sub
        If GetAllSettings("AP7", "AP301") IsNot Nothing OrElse GetAllSettings("AP7", "AP303") IsNot Nothing OrElse
           GetAllSettings("AP7", "KP") IsNot Nothing Then DeleteSetting("AP7")
        Assert.True(bmMain.InitGlobals(), "database not open: " & gCntStr)
        mbInit = True
    End Sub

    ''' <summary>Runs statements on the sales database; Assert fails on any error.</summary>
    Public Sub Exec(ParamArray psSQL() As String)
        Init()
        For Each ls As String In psSQL
            Dim li As Integer
            goFC.Execute(ls, li)
            Assert.True(li >= 0, "failed: " & ls)
        Next
    End Sub

    ''' <summary>Empties the tables the tests fill.</summary>
    Public Sub Clear(ParamArray psTables() As String)
        For Each ls As String In psTables
            Exec("delete from " & ls)
        Next
    End Sub
End Module
