' Part of form fmAP301: the constructor builds the designer controls, then calls initForm; string
' comparisons in this file ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math
Imports ADODB
Partial Public Class fmAP301
    Inherits System.Windows.Forms.Form
#Region " Multi-Language Setting "
    Private msVER_ID As String = "U.210303"
#End Region

#Region "Global Variable"
    Private mvWithKPTypeK As String = "", mvShiftReportByPOSID As String = ""
    Private mvShiftReportItemSum As String = ""
#End Region

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent, so the designer's controls already exist when initForm
        ' is called.
        initForm()
    End Sub

End Class
