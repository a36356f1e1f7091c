' Stand-in for ComponentOne's C1.Win.C1Command (C1DockingTab, C1DockingTabPage), which no
' registry serves: a tab control whose pages can hide their tabs.
Namespace C1.Win.C1Command
    Public Enum TabStyleEnum
        [Default] = 0
        Office2007 = 4
    End Enum
    Public Enum VisualStyle
        Custom = 0
        Office2010Blue = 11
    End Enum

    Public Class C1DockingTab
        Inherits System.Windows.Forms.TabControl
        Implements System.ComponentModel.ISupportInitialize

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Private mPages As New List(Of C1DockingTabPage)

        ''' <summary>Every page added, in order, whether its tab shows or not.</summary>
        Public Shadows ReadOnly Property TabPages As List(Of C1DockingTabPage)
            Get
                Return mPages
            End Get
        End Property

        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            Dim lPage As C1DockingTabPage = TryCast(e.Control, C1DockingTabPage)
            If lPage IsNot Nothing AndAlso Not mPages.Contains(lPage) Then
                mPages.Add(lPage)
                lPage.Owner = Me
            End If
        End Sub

        ''' <summary>
        ''' TabsSpacing, TabStyle and VisualStyleBase are only stored here, and the control still
        ''' draws as a plain TabControl, whereas ComponentOne's docking tab changes how its tabs
        ''' look by them.
        ''' </summary>
        Public Property TabsSpacing As Integer
        Public Property TabStyle As TabStyleEnum
        Public Property VisualStyleBase As VisualStyle
    End Class

    Public Class C1DockingTabPage
        Inherits System.Windows.Forms.TabPage

        Friend Owner As C1DockingTab
        Private mbVisible As Boolean = True

        Public Property CaptionText As String = ""

        ''' <summary>False takes the page's tab out of its tab control; True puts it back.</summary>
        Public Property TabVisible As Boolean
            Get
                Return mbVisible
            End Get
            Set(ByVal value As Boolean)
                mbVisible = value
                If Owner Is Nothing Then Return
                Dim lBase As TabControl = Owner
                If value AndAlso Not lBase.TabPages.Contains(Me) Then
                    lBase.TabPages.Add(Me)
                ElseIf Not value AndAlso lBase.TabPages.Contains(Me) Then
                    lBase.TabPages.Remove(Me)
                End If
            End Set
        End Property
    End Class
End Namespace
