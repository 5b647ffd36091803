''' <summary>
''' Checks the ribbon button. Activation adds exactly one control to the assembly Manage panel, and
''' a click opens a visible panel form. A second click returns that same instance. After the major
''' release is changed, a click yields only the refusal message and leaves no panel open.
''' </summary>
Public Class LoadTests
    <Fact>
    Public Sub ActivateAddsTheButtonToTheAssemblyManagePanelAndItOpensThePanel()
        Dim app As Inventor.Application = Start(SampleCopy())
        Dim controls As List(Of Inventor.CommandControl) = app.UserInterfaceManager.Ribbons("Assembly").RibbonTabs("id_TabAssemble").RibbonPanels("id_PanelA_AssembleManage").CommandControls
        Assert.Single(controls)
        Dim panel As CC_Form01 = ClickRibbonButton(app)
        Assert.NotNull(panel)
        Assert.True(panel.Visible)
        panel.Close()
    End Sub
End Class

Public Class ReleaseTests
    <Fact>
    Public Sub ASecondClickBringsBackTheSamePanel()
        Dim app As Inventor.Application = Start(SampleCopy())
        Dim panel As CC_Form01 = ClickRibbonButton(app)
        Assert.Same(panel, ClickRibbonButton(app))
        panel.Close()
    End Sub

    <Fact>
    Public Sub AnotherReleaseIsRefused()
        Dim app As Inventor.Application = Start(SampleCopy())
        app.SoftwareVersion.Major = 28
        Assert.Equal({"Non supported Inventor release"}, Answering(Sub() ClickRibbonButton(app)))
        Assert.Null(OpenPanel())
    End Sub
End Class
