Partial Class ExcelResxRibbon
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        InitializeComponent()

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.tabResxSupport = Me.Factory.CreateRibbonTab
        Me.groupResxFile = Me.Factory.CreateRibbonGroup
        Me.Label1 = Me.Factory.CreateRibbonLabel
        Me.btOpenResxFile = Me.Factory.CreateRibbonButton
        Me.btSaveResxFile = Me.Factory.CreateRibbonButton
        Me.Separator1 = Me.Factory.CreateRibbonSeparator
        Me.Label2 = Me.Factory.CreateRibbonLabel
        Me.btOpenResFile = Me.Factory.CreateRibbonButton
        Me.btSaveResFile = Me.Factory.CreateRibbonButton
        Me.Separator2 = Me.Factory.CreateRibbonSeparator
        Me.Label3 = Me.Factory.CreateRibbonLabel
        Me.btOpenRcFile = Me.Factory.CreateRibbonButton
        Me.btSaveRcFile = Me.Factory.CreateRibbonButton
        Me.Separator3 = Me.Factory.CreateRibbonSeparator
        Me.btHelp = Me.Factory.CreateRibbonButton
        Me.tabResxSupport.SuspendLayout()
        Me.groupResxFile.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabResxSupport
        '
        Me.tabResxSupport.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.tabResxSupport.Groups.Add(Me.groupResxFile)
        Me.tabResxSupport.Label = "TabAddIns"
        Me.tabResxSupport.Name = "tabResxSupport"
        '
        'groupResxFile
        '
        Me.groupResxFile.Items.Add(Me.Label1)
        Me.groupResxFile.Items.Add(Me.btOpenResxFile)
        Me.groupResxFile.Items.Add(Me.btSaveResxFile)
        Me.groupResxFile.Items.Add(Me.Separator1)
        Me.groupResxFile.Items.Add(Me.Label2)
        Me.groupResxFile.Items.Add(Me.btOpenResFile)
        Me.groupResxFile.Items.Add(Me.btSaveResFile)
        Me.groupResxFile.Items.Add(Me.Separator2)
        Me.groupResxFile.Items.Add(Me.Label3)
        Me.groupResxFile.Items.Add(Me.btOpenRcFile)
        Me.groupResxFile.Items.Add(Me.btSaveRcFile)
        Me.groupResxFile.Items.Add(Me.Separator3)
        Me.groupResxFile.Items.Add(Me.btHelp)
        Me.groupResxFile.Label = "Resource files"
        Me.groupResxFile.Name = "groupResxFile"
        '
        'Label1
        '
        Me.Label1.Label = ".RESX"
        Me.Label1.Name = "Label1"
        '
        'btOpenResxFile
        '
        Me.btOpenResxFile.Image = My.Resources.ResourceResx
        Me.btOpenResxFile.Label = "Read"
        Me.btOpenResxFile.Name = "btOpenResxFile"
        Me.btOpenResxFile.ScreenTip = "Read .NET resource file in .resx format"
        Me.btOpenResxFile.ShowImage = True
        '
        'btSaveResxFile
        '
        Me.btSaveResxFile.Image = My.Resources.Save
        Me.btSaveResxFile.Label = "Save"
        Me.btSaveResxFile.Name = "btSaveResxFile"
        Me.btSaveResxFile.ScreenTip = "Save .NET resource file in .resx format"
        Me.btSaveResxFile.ShowImage = True
        '
        'Separator1
        '
        Me.Separator1.Name = "Separator1"
        '
        'Label2
        '
        Me.Label2.Label = ".RES"
        Me.Label2.Name = "Label2"
        '
        'btOpenResFile
        '
        Me.btOpenResFile.Image = My.Resources.Resource
        Me.btOpenResFile.Label = "Read"
        Me.btOpenResFile.Name = "btOpenResFile"
        Me.btOpenResFile.ScreenTip = "Read binary resource file in .res format"
        Me.btOpenResFile.ShowImage = True
        '
        'btSaveResFile
        '
        Me.btSaveResFile.Image = My.Resources.Save
        Me.btSaveResFile.Label = "Save"
        Me.btSaveResFile.Name = "btSaveResFile"
        Me.btSaveResFile.ScreenTip = "Save binary resource file in .res format"
        Me.btSaveResFile.ShowImage = True
        '
        'Separator2
        '
        Me.Separator2.Name = "Separator2"
        '
        'Label3
        '
        Me.Label3.Label = ".RC"
        Me.Label3.Name = "Label3"
        '
        'btOpenRcFile
        '
        Me.btOpenRcFile.Image = My.Resources.RcFileImport
        Me.btOpenRcFile.Label = "Read"
        Me.btOpenRcFile.Name = "btOpenRcFile"
        Me.btOpenRcFile.ScreenTip = "Read resource script in .rc format"
        Me.btOpenRcFile.ShowImage = True
        '
        'btSaveRcFile
        '
        Me.btSaveRcFile.Image = My.Resources.RcFileExport
        Me.btSaveRcFile.Label = "Update"
        Me.btSaveRcFile.Name = "btSaveRcFile"
        Me.btSaveRcFile.ScreenTip = "Update existing resource script in .rc format"
        Me.btSaveRcFile.ShowImage = True
        '
        'Separator3
        '
        Me.Separator3.Name = "Separator3"
        '
        'btHelp
        '
        Me.btHelp.Image = My.Resources.Help
        Me.btHelp.Label = "Help"
        Me.btHelp.Name = "btHelp"
        Me.btHelp.ShowImage = True
        '
        'ExcelResxRibbon
        '
        Me.Name = "ExcelResxRibbon"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.tabResxSupport)
        Me.tabResxSupport.ResumeLayout(False)
        Me.tabResxSupport.PerformLayout()
        Me.groupResxFile.ResumeLayout(False)
        Me.groupResxFile.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tabResxSupport As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents groupResxFile As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btOpenResxFile As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btSaveResxFile As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btOpenResFile As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btSaveResFile As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btOpenRcFile As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btSaveRcFile As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Label1 As Microsoft.Office.Tools.Ribbon.RibbonLabel
    Friend WithEvents Separator1 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
    Friend WithEvents Label2 As Microsoft.Office.Tools.Ribbon.RibbonLabel
    Friend WithEvents Separator2 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
    Friend WithEvents Label3 As Microsoft.Office.Tools.Ribbon.RibbonLabel
    Friend WithEvents Separator3 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
    Friend WithEvents btHelp As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class
