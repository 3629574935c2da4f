' Stand-in for the Office add-in runtime's ribbon classes (Microsoft.Office.Tools.Ribbon): only the
' members that the add-in and the stand-in host call. The host shows the controls and raises Click.
Namespace Microsoft.Office.Tools.Ribbon

    Public Enum RibbonControlIdType
        Custom
        Office
    End Enum

    Public Class RibbonControlId
        Public Property ControlIdType As RibbonControlIdType
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonComponent
        Public Property Name As String
        Public Property Label As String

        ''' <summary>
        ''' SuspendLayout, ResumeLayout and PerformLayout have empty bodies in this stub and the
        ''' RibbonBase stub, so they change nothing, unlike the runtime's, which suspend and resume
        ''' the component's layout logic.
        ''' </summary>
        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(ByVal performLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub
    End Class

    Public Class RibbonTab
        Inherits RibbonComponent
        Public ReadOnly Property ControlId As New RibbonControlId
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class

    Public Class RibbonGroup
        Inherits RibbonComponent
        Public ReadOnly Property Items As New List(Of RibbonComponent)
    End Class

    Public Class RibbonLabel
        Inherits RibbonComponent
    End Class

    Public Class RibbonSeparator
        Inherits RibbonComponent
    End Class

    Public Class RibbonButton
        Inherits RibbonComponent
        Public Property Image As System.Drawing.Image
        Public Property ScreenTip As String
        Public Property ShowImage As Boolean
        Public Event Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs)

        ''' <summary>
        ''' What the host does when the user clicks the button.
        ''' </summary>
        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs)
        End Sub
    End Class

    Public Class RibbonFactory
        ' The ribbons made with this factory, for RibbonCollectionBase.GetRibbon.
        Friend ReadOnly Ribbons As New List(Of RibbonBase)

        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab
        End Function

        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup
        End Function

        Public Function CreateRibbonLabel() As RibbonLabel
            Return New RibbonLabel
        End Function

        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton
        End Function

        Public Function CreateRibbonSeparator() As RibbonSeparator
            Return New RibbonSeparator
        End Function
    End Class

    Public Class RibbonBase
        Inherits System.ComponentModel.Component

        Public ReadOnly Property Factory As RibbonFactory
        Public Property Name As String
        Public Property RibbonType As String
        Public ReadOnly Property Tabs As New List(Of RibbonTab)

        Public Sub New(ByVal factory As RibbonFactory)
            Me.Factory = factory
            factory.Ribbons.Add(Me)
        End Sub

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(ByVal performLayout As Boolean)
        End Sub
    End Class

    Public Class RibbonCollectionBase
        Private ReadOnly mFactory As RibbonFactory

        Public Sub New(ByVal factory As RibbonFactory)
            mFactory = factory
        End Sub

        Public Function GetRibbon(Of T As RibbonBase)() As T
            Return mFactory.Ribbons.OfType(Of T).FirstOrDefault()
        End Function
    End Class

End Namespace
