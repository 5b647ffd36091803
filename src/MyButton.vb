Imports Inventor

Partial Public Class MyButton
    ' -------------------------------------------------------------
    ' MyButton
    '
    ' Purpose:
    '   Creates and manages the CCTB toolbar button inside Inventor.
    '
    ' Structure:
    '   _inventor              - Reference to the Inventor application
    '   _panelButton           - Buttondefinition object for the button that opens the panel
    '   _mainForm              - Reference to the main form, ensures only one instance starts
    '   MyButton()             - Startup: setup buttons + add to ribbon
    '   SetupButtonDefinition - Creates the button definition
    '   AddButtonDefinitionToRibbon - Adds the button to the Assembly tab
    '   MyButton_OnExecute     - Runs when the button is clicked, shows the main form
    ' -------------------------------------------------------------

    Private ReadOnly _inventor As Application
    Private _panelButton As ButtonDefinition
    ''' <summary>
    ''' Shared, so the single-window check holds across all MyButton instances.
    ''' </summary>
    Private Shared _mainForm As CC_Form01 = Nothing


    ''' <summary>
    ''' The button definition must exist before it can be added to the ribbon, so this order is
    ''' required.
    ''' </summary>
    Public Sub New(ByVal inventor As Application)
        _inventor = inventor
        SetupButtonDefinition()

        AddButtonDefinitionToRibbon()
    End Sub

    Private Sub SetupButtonDefinition()

        ' The client id is the add-in's own GUID, so Inventor knows which add-in owns the command.
        Dim clientId As String = "{" & GetType(StandardAddInServer).GUID.ToString().ToUpper() & "}"
        _panelButton = _inventor.CommandManager.ControlDefinitions.AddButtonDefinition("BelneLor", "id_BelneLor_MainPanel", CommandTypesEnum.kNonShapeEditCmdType, clientId, "Opens the BelneLor panel", "BelneLor")
        AddHandler _panelButton.OnExecute, AddressOf MyButton_OnExecute

    End Sub

    Private Sub AddButtonDefinitionToRibbon()

        ' Ribbon, tab and panel are found by internal name; if a name is absent, the lookup throws
        ' and the constructor fails.
        Dim assemblyRibbon As Ribbon = _inventor.UserInterfaceManager.Ribbons("Assembly")
        Dim assemblymanageTab As RibbonTab = assemblyRibbon.RibbonTabs("id_TabAssemble")
        Dim assemblymanagePanel As RibbonPanel = assemblymanageTab.RibbonPanels("id_PanelA_AssembleManage")

        ' Small icon, with text shown.
        assemblymanagePanel.CommandControls.AddButton(_panelButton, False, True)

    End Sub

    Private Sub MyButton_OnExecute(ByVal Context As NameValueMap)
        Try

            ' Check Inventor version
            If _inventor.SoftwareVersion.Major > 31 Or _inventor.SoftwareVersion.Major < 29 Then
                MsgBox("Non supported Inventor release")
                Exit Sub
            End If

            'Make sure only one instance of Config Form starts
            If _mainForm Is Nothing OrElse _mainForm.IsDisposed Then
                _mainForm = New CC_Form01
                ' Clearing the reference on close makes the next click create a new form instead
                ' of using a disposed one.
                AddHandler _mainForm.FormClosed, Sub() _mainForm = Nothing
                _mainForm.Show()
            Else

                'Bring to front
                If _mainForm.WindowState = FormWindowState.Minimized Then
                    _mainForm.WindowState = FormWindowState.Normal
                End If
                If _mainForm.Visible = False Then _mainForm.Show()

                ' Toggling TopMost raises the window above others without leaving it pinned on
                ' top.
                _mainForm.TopMost = True
                _mainForm.TopMost = False
                _mainForm.BringToFront()
                _mainForm.Activate()
                _mainForm.Focus()
            End If

        Catch ex As Exception
            MsgBox("Something went wrong! Message: " & ex.Message)
            Exit Sub
        End Try

    End Sub

End Class
