' Stand-in for ComponentOne's C1.Win.C1Sizer (C1SizerLight), which no registry serves: it takes
' its settings and leaves the layout as it is.
Namespace C1.Win.C1Sizer
    Public Class C1SizerLight
        Inherits System.ComponentModel.Component
        Implements System.ComponentModel.ISupportInitialize

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Private mAutoResize As New Dictionary(Of Control, Boolean)

        Public Sub New()
        End Sub
        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        Public Property Enabled As Boolean = True
        Public Property ResizeFonts As Boolean = True

        Public Sub SetAutoResize(ByVal pControl As Control, ByVal pbValue As Boolean)
            mAutoResize(pControl) = pbValue
        End Sub
    End Class
End Namespace
