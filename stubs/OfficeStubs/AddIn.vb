' Stand-in for the Office add-in runtime's AddInBase and Excel ApplicationFactory: what the
' add-in's ThisAddIn and the stand-in host call, and no more.
Namespace Microsoft.Office.Tools.Excel
    Public Class ApplicationFactory
        Private ReadOnly mRibbonFactory As New Microsoft.Office.Tools.Ribbon.RibbonFactory

        Public Function GetRibbonFactory() As Microsoft.Office.Tools.Ribbon.RibbonFactory
            Return mRibbonFactory
        End Function
    End Class
End Namespace

Namespace Microsoft.Office.Tools
    Public MustInherit Class AddInBase
        Private ReadOnly mServiceProvider As IServiceProvider

        Protected Sub New(ByVal factory As Microsoft.Office.Tools.Excel.ApplicationFactory, ByVal serviceProvider As IServiceProvider, ByVal primaryCookie As String, ByVal identifier As String)
            mServiceProvider = serviceProvider
        End Sub

        Protected Overridable Sub Initialize()
        End Sub

        ''' <summary>
        ''' The host hands its objects, such as the Excel Application, through the service provider.
        ''' </summary>
        Protected Function GetHostItem(Of T)(ByVal type As Type, ByVal primaryCookie As String) As T
            Return CType(mServiceProvider.GetService(type), T)
        End Function

        Protected Overridable Function CreateRibbonObjects() As Microsoft.Office.Tools.Ribbon.RibbonBase()
            Return New Microsoft.Office.Tools.Ribbon.RibbonBase() {}
        End Function

        ''' <summary>
        ''' What the host calls once it has created the add-in: initializes it and returns the
        ''' ribbons to show.
        ''' </summary>
        Public Function Start() As Microsoft.Office.Tools.Ribbon.RibbonBase()
            Initialize()
            Return CreateRibbonObjects()
        End Function
    End Class
End Namespace
