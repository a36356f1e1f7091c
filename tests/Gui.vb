Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading

''' <summary>What a modal dialog showed before the test's timer closed it.</summary>
Public Class Shown
    Public Form As Form
    Public Texts As New List(Of String)
    ''' <summary>The preview's pages as text (frmVSPBlank and frmPrint).</summary>
    Public PageText As String = ""

    ''' <summary>The lines the report gave the preview's AddFGLine.</summary>
    Public ReadOnly Property Lines As List(Of String)
        Get
            Return CType(Form, frmVSPBlank).FGLines
        End Get
    End Property
End Class

''' <summary>
''' Runs WinForms work on one UI thread. While it runs, a WinForms timer answers each modal
''' dialog: it records what the dialog shows, lets the test's Answer act on it, and closes it.
''' </summary>
Public Module Gui
    Private mQueue As New BlockingCollection(Of Action)
    Private mThread As Thread
    Public Dialogs As New List(Of Shown)
    ''' <summary>Acts on a dialog before it is closed; True leaves it closed with OK.</summary>
    Public Answer As Func(Of Form, Boolean)

    Public Sub Run(ByVal pWork As Action)
        If mThread Is Nothing Then
            mThread = New Thread(Sub()
                                     For Each lWork In mQueue.GetConsumingEnumerable()
                                         lWork()
                                     Next
                                 End Sub)
            mThread.SetApartmentState(ApartmentState.STA)
            mThread.IsBackground = True
            mThread.Start()
        End If
        Dialogs.Clear()
        Dim lErr As Exception = Nothing
        Using lDone As New ManualResetEventSlim
            mQueue.Add(Sub()
                           Using lTimer As New System.Windows.Forms.Timer With {.Interval = 150}
                               AddHandler lTimer.Tick, AddressOf CloseDialogs
                               lTimer.Start()
                               Try
                                   pWork()
                               Catch ex As Exception
                                   lErr = ex
                               End Try
                               lTimer.Stop()
                           End Using
                           lDone.Set()
                       End Sub)
            lDone.Wait()
        End Using
        Answer = Nothing
        If lErr IsNot Nothing Then Throw New Exception("UI work failed", lErr)
    End Sub

    Private Sub CloseDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each lForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not lForm.Modal OrElse Dialogs.Any(Function(d) d.Form Is lForm) Then Continue For
            Dim lShown As New Shown With {.Form = lForm}
            CollectTexts(lForm, lShown.Texts)
            Dim lPreview As frmVSPBlank = TryCast(lForm, frmVSPBlank)
            If lPreview IsNot Nothing Then lShown.PageText = lPreview.vsp.DocText()
            Dialogs.Add(lShown)
            If Answer IsNot Nothing AndAlso Answer(lForm) Then
                lForm.DialogResult = DialogResult.OK
            Else
                lForm.Close()
            End If
        Next
    End Sub

    Private Sub CollectTexts(ByVal pCtl As Control, ByVal pList As List(Of String))
        For Each c As Control In pCtl.Controls
            If TypeOf c Is Label OrElse TypeOf c Is TextBox Then pList.Add(c.Text)
            CollectTexts(c, pList)
        Next
    End Sub

    ''' <summary>Raises a control's event as the user's action does (OnDoubleClick, OnClick ...).</summary>
    Public Sub Raise(ByVal pCtl As Control, ByVal psOnEvent As String)
        pCtl.GetType().GetMethod(psOnEvent, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(pCtl, {EventArgs.Empty})
    End Sub

    ''' <summary>The dialogs of type T the last Run showed.</summary>
    Public Function DialogsOf(Of T As Form)() As List(Of Shown)
        Return Dialogs.Where(Function(d) TypeOf d.Form Is T).ToList()
    End Function
End Module
