' Runs a batch export from the active top-level Inventor assembly. The form's check boxes choose
' the outputs, and PExport does the work when the button is pressed. PExport reads the settings
' through SeMa and gathers the qualifying referenced parts and subassemblies, plus the assembly
' itself. It then opens each one in turn and writes STEP, flat-pattern DXF and drawing PDF files
' beside the model. Every output is named from the model path plus a revision suffix, and can also
' be copied into subfolders of the publish folder.
Imports Inventor

Public Class ProjExp

    ''' <summary>
    ''' Settings source. ReadIni must run before PubFolder and FPini are read, which PExport does
    ''' first.
    ''' </summary>
    Dim SeMa As New SettingsManager

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged

    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged

    End Sub

    Private Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox3.CheckedChanged

    End Sub

    Private Sub CheckBox4_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox4.CheckedChanged

    End Sub

    ''' <summary>
    ''' Runs the whole export synchronously and then closes the form, so the check box states are
    ''' read only once, at click time.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        PExport()
        Me.Close()
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged

    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Lets the form receive KeyDown before the focused control, so Escape closes it from any
        ' field.
        Me.KeyPreview = True
    End Sub

    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' CheckBox1 drives drawing PDFs, CheckBox2 part STEP files, CheckBox3 flat-pattern DXF and
    ''' CheckBox4 copying to the publish folder. The method may untick 3 and 4 when their settings
    ''' are unusable.
    ''' </summary>
    Public Sub PExport()

        SeMa.ReadIni()
        Dim pubFolder As String = SeMa.PubFolder
        Dim fpIni As String = SeMa.FPini


        Dim copyToPub As Boolean = True
        ' A PubFolder of "-" means no publish folder is set, so copying is turned off and the box
        ' is unticked to show it. If creating the subfolders fails, only a message is shown and
        ' copyToPub stays True.
        If CheckBox4.Checked = False Or pubFolder = "-" Then
            copyToPub = False
            CheckBox4.Checked = False
        Else
            Try
                My.Computer.FileSystem.CreateDirectory(pubFolder & "\PDF")
                My.Computer.FileSystem.CreateDirectory(pubFolder & "\STP")
            Catch ex As Exception
                MessageBox.Show("Can't create publish folders", "BelneLor")
            End Try
        End If

        Dim fpIniValid As Boolean = True
        ' A missing or "-" ini file while DXF export is requested aborts the whole export before
        ' any document is opened, not just the DXF step.
        If CheckBox3.Checked = True And (fpIni = "-" Or My.Computer.FileSystem.FileExists(fpIni) = False) Then
            fpIniValid = False
            CheckBox3.Checked = False
            MessageBox.Show("FlatPattern ini file not set in settings, or found", "BelneLor")
            Return
        End If

        Dim maindoc As Document
        Dim newdoc As Document

        'API-Check
        maindoc = StandardAddInServer.InvApp.ActiveDocument

        'Check if the current document is saved
        Try
            ' The Try also catches the case where no document is active and reading the name
            ' throws, giving the same message.
            If maindoc.FullDocumentName Is Nothing = True Or maindoc.FullDocumentName = "" Then
                MessageBox.Show("Non saved document not supported", "BelneLor")
                Return
            End If
        Catch ex As Exception
            MessageBox.Show("Non saved document not supported", "BelneLor")
            Return
        End Try

        'Check if the current document is an assembly
        If TypeOf maindoc IsNot Inventor.AssemblyDocument Then
            MessageBox.Show("Please open a top-level assembly document before running this command.", "BelneLor")
            Exit Sub
        End If

        'Fetch references
        Dim refcount As Integer = maindoc.AllReferencedDocuments.Count

        'Translation Prep
        Dim oAddIn As TranslatorAddIn
        Dim oContext As TranslationContext
        Dim oOptions As NameValueMap
        Dim oMedium As DataMedium

        'Prep dxf export (of flatpattern)
        oAddIn = StandardAddInServer.InvApp.ApplicationAddIns.ItemById("{C24E3AC4-122E-11D5-8E91-0010B541CD80}")
        oContext = StandardAddInServer.InvApp.TransientObjects.CreateTranslationContext()
        oContext.Type = IOMechanismEnum.kFileBrowseIOMechanism
        oOptions = StandardAddInServer.InvApp.TransientObjects.CreateNameValueMap()
        oMedium = StandardAddInServer.InvApp.TransientObjects.CreateDataMedium()


        '=====================================

        'Welches Dokument enthält flatpattern?
        'Fetch docs containing flatpattern
        Dim exportDoc As Document
        Dim FlatDocs As New List(Of Document)
        ' AllReferencedDocuments is 1-based, hence 1 To refcount. Only documents with normal or
        ' inseparable BOM structure, exactly one model state and no factory or member role are
        ' kept, and parts that are content members are skipped too.
        For i = 1 To refcount

            exportDoc = maindoc.AllReferencedDocuments.Item(i)

            If TypeOf exportDoc Is Inventor.AssemblyDocument Then 'Nur Assemblies

                If (exportDoc.ComponentDefinition.BOMStructure = BOMStructureEnum.kNormalBOMStructure Or exportDoc.ComponentDefinition.BOMStructure = BOMStructureEnum.kInseparableBOMStructure) And
                    exportDoc.ComponentDefinition.IsiAssemblyFactory = False And
                    exportDoc.ComponentDefinition.IsiAssemblyMember = False And
                    exportDoc.ComponentDefinition.IsModelStateFactory = False And
                    exportDoc.ComponentDefinition.IsModelStateMember = False And
                    exportDoc.ComponentDefinition.ModelStates.count = 1 Then

                    FlatDocs.Add(exportDoc)
                End If

            End If

            If TypeOf exportDoc Is Inventor.PartDocument Then 'Nur Parts

                If (exportDoc.ComponentDefinition.BOMStructure = BOMStructureEnum.kNormalBOMStructure Or exportDoc.ComponentDefinition.BOMStructure = BOMStructureEnum.kInseparableBOMStructure) And
                    exportDoc.ComponentDefinition.isContentMember = False And
                    exportDoc.ComponentDefinition.IsiPartFactory = False And
                    exportDoc.ComponentDefinition.IsiPartMember = False And
                    exportDoc.ComponentDefinition.IsModelStateFactory = False And
                    exportDoc.ComponentDefinition.IsModelStateMember = False And
                    exportDoc.ComponentDefinition.ModelStates.count = 1 Then

                    FlatDocs.Add(exportDoc)
                End If

            End If

        Next

        'Self added
        FlatDocs.Add(maindoc)

        '=====================================

        Dim lastIndex As Integer = FlatDocs.Count - 1

        ' The assembly was added last, so FlatDocs holds at least one entry and the top assembly
        ' is processed last, which the close at the loop end relies on to leave it open.
        For i = 0 To lastIndex

            'Fetch doc
            exportDoc = FlatDocs(i)

            'Namens-Array components for Pub-Export
            Dim fullName As String = exportDoc.FullDocumentName
            ' Strips a dot plus a three-letter extension, e.g. C:\Proj\Bracket.ipt gives
            ' C:\Proj\Bracket, and fileName below becomes Bracket.
            Dim pathNoExt As String = fullName.Remove(fullName.Length - 4, 4)

            Dim k As Integer = pathNoExt.LastIndexOf("\")
            Dim fileName As String = pathNoExt.Remove(0, k + 1) 'File without full path
            ' The revision comes from property id 9 of the property set with this id.
            Dim revision As String = exportDoc.PropertySets.Item("{F29F85E0-4FF9-1068-AB91-08002B27B3D9}").ItemByPropId(9).Value

            Dim revSuffix As String
            ' Any non-digit keeps the revision as is (A gives _A). All-digit values are padded to
            ' two digits, so empty gives _00, 3 gives _03 and 12 gives _12.
            If System.Text.RegularExpressions.Regex.IsMatch(revision, "[^0-9]") Then
                revSuffix = "_" & revision
            Else
                Select Case revision.Length
                    Case 0
                        revSuffix = "_00"
                    Case 1
                        revSuffix = "_0" & revision
                    Case Else
                        revSuffix = "_" & revision
                End Select
            End If

            ' Every output sits next to the model under this base, e.g. C:\Proj\Bracket_03.stp,
            ' while publish copies use fileName plus the same suffix.
            Dim exportBase As String = pathNoExt & revSuffix


            ' Progress is shown as current over total, e.g. 2 / 7.
            TextBox1.Text = (i + 1).ToString & " / " & (lastIndex + 1).ToString
            If i <= lastIndex Then
                'Open the next document
                newdoc = StandardAddInServer.InvApp.Documents.Open(fullName, True)

                'Activate the new document.
                exportDoc.Activate()

                'Step export if part
                If (TypeOf exportDoc Is Inventor.PartDocument) Then

                    If CheckBox2.Checked = True Then
                        Try 'Get to publish STEP part folder
                            ' SaveAs with True writes a copy, so the open part keeps its own file
                            ' name.
                            exportDoc.SaveAs(exportBase & ".stp", True)
                            If copyToPub Then My.Computer.FileSystem.CopyFile(exportBase & ".stp", pubFolder & "\STP\" & fileName & revSuffix & ".stp", True)
                        Catch ex As Exception
                            MessageBox.Show("Can't export " & exportBase & ".stp", "BelneLor")
                        End Try
                    End If
                    'PartExport
                    If (exportDoc.SubType = "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}") And CheckBox3.Checked = True Then

                        Dim sheetMetalDef As Inventor.SheetMetalComponentDefinition

                        sheetMetalDef = exportDoc.ComponentDefinition

                        If sheetMetalDef.FlatPattern IsNot Nothing And exportDoc.FlatPatternSettings.DeferUpdate = False Then

                            'Get FP Sketch
                            Dim oFlatPattern As FlatPattern = sheetMetalDef.FlatPattern

                            'Export FP
                            oMedium.FileName = exportBase & ".dxf"

                            ' The ini path is passed to the translator only when it offers options
                            ' for this flat pattern. The export itself is skipped without a
                            ' message if the ini file no longer exists.
                            If oAddIn.HasSaveCopyAsOptions(oFlatPattern, oContext, oOptions) And fpIniValid Then
                                oOptions.Value("Export_Acad_IniFile") = fpIni
                            End If
                            If My.Computer.FileSystem.FileExists(fpIni) Then
                                Try
                                    oAddIn.SaveCopyAs(oFlatPattern, oContext, oOptions, oMedium)
                                    ' The DXF copy goes into the STP subfolder of the publish
                                    ' folder.
                                    If copyToPub Then My.Computer.FileSystem.CopyFile(exportBase & ".dxf", pubFolder & "\STP\" & fileName & revSuffix & ".dxf", True)
                                Catch ex As Exception
                                    MessageBox.Show("Can't export " & exportBase & ".dxf", "BelneLor")
                                End Try
                            End If

                        End If

                    End If

                End If


                'if exist in same folder, export pdf
                If My.Computer.FileSystem.FileExists(pathNoExt & ".idw") And CheckBox1.Checked Then

                    ' A drawing is looked up by the model's own base name in the same folder. An
                    ' .idw is preferred over a .dwg, so at most one PDF is made per model.
                    newdoc = StandardAddInServer.InvApp.Documents.Open(pathNoExt & ".idw", True)
                    newdoc.Activate()

                    Try
                        ' Drawings with deferred updates are skipped without a message; otherwise
                        ' Update2 refreshes them before the PDF copy is written.
                        If newdoc.DrawingSettings.DeferUpdates = False Then

                            newdoc.Update2(True)

                            newdoc.SaveAs(exportBase & ".pdf", True)
                            If copyToPub Then My.Computer.FileSystem.CopyFile(exportBase & ".pdf", pubFolder & "\PDF\" & fileName & revSuffix & ".pdf", True)

                        End If
                    Catch ex As Exception
                        MessageBox.Show("Can't export " & exportBase & ".pdf", "BelneLor")
                    End Try

                    ' Closed with True, so changes made by the update are not saved back to the
                    ' drawing.
                    newdoc.Close(True)

                ElseIf My.Computer.FileSystem.FileExists(pathNoExt & ".dwg") And CheckBox1.Checked Then

                    newdoc = StandardAddInServer.InvApp.Documents.Open(pathNoExt & ".dwg", True)
                    newdoc.Activate()

                    Try
                        ' Only a DWG that IsInventorDWG reports as an Inventor drawing is
                        ' exported; any other DWG is opened and closed without output.
                        If newdoc.DrawingSettings.DeferUpdates = False And newdoc.IsInventorDWG Then

                            newdoc.Update2(True)
                            Try
                                newdoc.SaveAs(exportBase & ".pdf", True)
                                If copyToPub Then My.Computer.FileSystem.CopyFile(exportBase & ".pdf", pubFolder & "\PDF\" & fileName & revSuffix & ".pdf", True)
                            Catch ex As Exception
                                MessageBox.Show("Can't export " & exportBase & ".pdf", "BelneLor")
                            End Try
                        End If
                    Catch ex As Exception
                        MessageBox.Show("Can't export " & exportBase & ".pdf", "BelneLor")
                    End Try

                    newdoc.Close(True)

                End If

                ' Each model is closed after its outputs except the last one, the top-level
                ' assembly, which stays open.
                If i < lastIndex Then exportDoc.Close(True)
            End If
        Next


    End Sub

End Class
