' Holds the designer-managed part of the form: the dispose logic, the control fields and the
' form-level fields. Option Compare Text makes the =, <, > and Like string comparisons in this
' file case-insensitive.
Option Compare Text

Imports System
Imports System.Data.SqlClient
Imports ADODB

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class fmAP301
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base Dispose still runs if disposing the component
        ' container throws.
        Try
            ' Owned components are released only on an explicit Dispose call, where disposing is
            ' True. The Nothing check covers a form whose designer never created a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Form then releases its window handle and its child controls.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these controls are declared WithEvents, Handles clauses can bind their events, and
    ''' the bindings follow when a field is reassigned.
    ''' </summary>
    Friend WithEvents chkRptSum01 As System.Windows.Forms.CheckBox
    Friend WithEvents chkNoDiscountDetail As System.Windows.Forms.CheckBox
    Friend WithEvents chkNoDeptTotal As System.Windows.Forms.CheckBox
    Friend WithEvents chkProdDeptTotal As System.Windows.Forms.CheckBox
    Friend WithEvents chkNoSumShift As System.Windows.Forms.CheckBox
    Friend WithEvents pag3 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents fgList As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents fgKPType As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents fgTblType As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents fgTmp As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents fgReport As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents fgSlip As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pag4 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents cmdPrintCustRpt As System.Windows.Forms.Button
    Friend WithEvents cmdSaveSetting As System.Windows.Forms.Button
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents fgCustRpt As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents fgCustRptSetting As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdSetAR01Key As System.Windows.Forms.Button
    Friend WithEvents cmdAVMPayCheck As System.Windows.Forms.Button
    Friend WithEvents fgSumKPTypeAmt As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents pnlNo As System.Windows.Forms.Panel
    Friend WithEvents cmdPrintD1 As Button
    Friend WithEvents cmdPrint_M As Button

    'Declare Strings

    '匯總記錄
    Dim muDaySum As udt_DaySum
    ''' <summary>
    ''' A Dim at class level declares a Private field, so this string is Nothing until something
    ''' assigns it.
    ''' </summary>
    Dim mvAR01Key As String
    Dim mvAR01SendBuf As String
    Dim mvDailyReportItemSum As String

    Dim mvBatchKey As String

    'temp
    Dim moPrintForm As frmVSPBlank
    Dim msDRCountS1 As String
    Dim msDRPrintTimeRpt As String
    Dim msDRPrintTblType As String
    Dim msDRNoDoItemDetail As String
    Dim msDRInvoiceSum As String
    Dim msDRPrintFreeAmtSum As String
    Dim msDRPrintCashCount As String
    Dim msDRTaxIsSales As String

End Class
