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
