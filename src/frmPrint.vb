''' <summary>The report preview under the name fmAP303's A4 reports use; it is frmVSPBlank.</summary>
Public Class frmPrint
    Inherits frmVSPBlank
End Class
