' Batch-exports the active top-level assembly and the qualifying parts and subassemblies it
' references. Parts get STEP files and, for matching sheet metal parts, DXF flat patterns. Any
' model with a drawing of the same base name gets a PDF. Button1 runs PExport and then closes the
' form, so the checkbox states at that moment are the export options. PExport reads settings
' through the SettingsManager field, builds a filtered document list with the top assembly last,
' and writes each export beside the model file. It can also copy each export into PDF and STP
' subfolders of a publish folder.
Imports Inventor
Public Class ProjExp
    ''' <summary>
    ''' PubFolder and FPini are read from this only after ReadIni has run, which is why PExport
    ''' calls ReadIni before using either.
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
    ''' The form closes even when PExport exits early on an unsupported document, so message boxes
    ''' are the only feedback.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        PExport()
        Me.Close()
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged

    End Sub


    Public Sub PExport()
        Dim oDoc As Document, oSMDef As SheetMetalComponentDefinition, oFPdef As FlatPattern, ActDoc As Document, oDrawDoc As Document
        Dim oDataMed As DataMedium, oOptions As NameValueMap
        Dim Fullname As String, BaseFile As String, ExpFile As String, xcount As Integer, LastIdx As Integer, epos As Integer, SName As String, spos As Integer, FPno As String
        Dim oContext As TranslationContext, oSMTrans As TranslatorAddIn, DXFini As String, DXFauto As Boolean
        Dim ppn As String
        Dim PubFolder As String
        Dim CopySTP As Boolean
        Dim myDocs As List(Of Document)

        SeMa.ReadIni()

        PubFolder = SeMa.PubFolder
        DXFini = SeMa.FPini

        ' A PubFolder of "-" turns off every copy to the publish folder and unticks CheckBox4 so
        ' the form reflects that.
        CopySTP = CheckBox4.Checked
        If PubFolder = "-" Then
            CopySTP = False
            CheckBox4.Checked = False
        End If

        ' A DXF ini of "-" unticks CheckBox3, and flat pattern export requires CheckBox3 to be
        ' checked, so no DXF is written.
        DXFauto = True
        If DXFini = "-" Then
            DXFauto = False
            CheckBox3.Checked = False
        End If

        ' Create PDF and STP folders if not exists 
        ' None are made when "-" says there is no export folder.
        If PubFolder <> "-" Then
            Try
                My.Computer.FileSystem.CreateDirectory(PubFolder & "\PDF")
                My.Computer.FileSystem.CreateDirectory(PubFolder & "\STP")
            Catch ex As Exception
                MsgBox("Can't create Export folders")
            End Try
        End If

        ActDoc = StandardAddInServer.InvApp.ActiveDocument

        ' Any error while reading the name is handled like an unsaved document, because every
        ' export name is derived from the document's path.
        Try

            If ActDoc.FullDocumentName Is Nothing Or ActDoc.FullDocumentName = "" Then
                MsgBox("Non saved document not supported")
                Exit Sub
            End If

        Catch ex As Exception
            MsgBox("Non saved document not supported")
            Exit Sub
        End Try


        If Not TypeOf (ActDoc) Is AssemblyDocument Then
            MsgBox("Please open a top-level assembly document before running this command.")
            Exit Sub
        End If

        xcount = ActDoc.AllReferencedDocuments.Count

        ' Set up Translator for SM Parts
        oSMTrans = StandardAddInServer.InvApp.ApplicationAddIns.ItemById("{C24E3AC4-122E-11D5-8E91-0010B541CD80}")
        oContext = StandardAddInServer.InvApp.TransientObjects.CreateTranslationContext

        oContext.Type = IOMechanismEnum.kFileBrowseIOMechanism

        ' Create a NameValueMap object
        oOptions = StandardAddInServer.InvApp.TransientObjects.CreateNameValueMap

        ' Create a DataMedium object
        oDataMed = StandardAddInServer.InvApp.TransientObjects.CreateDataMedium


        myDocs = New List(Of Document)

        ' AllReferencedDocuments is indexed from 1. Only plain models are kept: BOM structure
        ' normal or purchased, not an iAssembly factory or member, not a model state factory or
        ' member, and exactly one model state.
        For i = 1 To xcount
            oDoc = ActDoc.AllReferencedDocuments.Item(i)

            ' if assembly no variant
            ' if part no variant

            If TypeOf (oDoc) Is AssemblyDocument Then
                If (oDoc.ComponentDefinition.BOMStructure = BOMStructureEnum.kNormalBOMStructure Or oDoc.ComponentDefinition.BOMStructure = BOMStructureEnum.kPurchasedBOMStructure) _
                            And oDoc.ComponentDefinition.IsiAssemblyFactory = False _
                            And oDoc.ComponentDefinition.IsiAssemblyMember = False _
                            And oDoc.ComponentDefinition.IsModelStateFactory = False _
                            And oDoc.ComponentDefinition.IsModelStateMember = False _
                            And oDoc.ComponentDefinition.ModelStates.count = 1 Then
                    myDocs.Add(oDoc)
                End If
            End If

            ' Parts pass the same tests, with iPart in place of iAssembly, and also must not be
            ' content members.
            If TypeOf (oDoc) Is PartDocument Then
                If (oDoc.ComponentDefinition.BOMStructure = BOMStructureEnum.kNormalBOMStructure Or oDoc.ComponentDefinition.BOMStructure = BOMStructureEnum.kPurchasedBOMStructure) _
                    And oDoc.ComponentDefinition.isContentMember = False _
                    And oDoc.ComponentDefinition.IsiPartFactory = False _
                    And oDoc.ComponentDefinition.IsiPartMember = False _
                    And oDoc.ComponentDefinition.IsModelStateFactory = False _
                    And oDoc.ComponentDefinition.IsModelStateMember = False _
                    And oDoc.ComponentDefinition.ModelStates.count = 1 Then
                    myDocs.Add(oDoc)
                End If

            End If

        Next
        ' The top assembly goes last, so it is exported after its components and, as the final
        ' index, is never closed.
        myDocs.Add(ActDoc)


        ' loop on every object
        LastIdx = myDocs.Count - 1
        For i = 0 To LastIdx
            oDoc = myDocs(i)
            ' The last four characters of the path are dropped, which assumes a three-letter
            ' extension. For Parts\Bracket.ipt, BaseFile is Parts\Bracket and SName is Bracket.
            Fullname = oDoc.FullDocumentName
            epos = Fullname.Length
            BaseFile = Fullname.Remove(epos - 4, 4)
            spos = BaseFile.LastIndexOf("\")
            SName = BaseFile.Remove(0, spos + 1)

            FPno = oDoc.PropertySets.Item("{F29F85E0-4FF9-1068-AB91-08002B27B3D9}").ItemByPropId(9).Value

            ' The property value is given an underscore and padded to at least two characters:
            ' empty gives _00, 3 gives _03 and 12 gives _12. With 3, Bracket exports as
            ' Parts\Bracket_03.stp.
            Select Case FPno.Length
                Case 0
                    ppn = "_00"
                Case 1
                    ppn = "_0" & FPno
                Case Else
                    ppn = "_" & FPno
            End Select

            ExpFile = BaseFile & ppn

            ' Progress shows one-based positions, for example 3 / 10 for the third of ten
            ' documents.
            TextBox1.Text = i + 1 & " / " & LastIdx + 1
            If i <= LastIdx Then
                oDrawDoc = StandardAddInServer.InvApp.Documents.Open(Fullname, True)
                oDoc.Activate()
                ' Export option do Parts
                ' Step
                ' Flatpattern DXF
                If TypeOf (oDoc) Is PartDocument Then
                    If CheckBox2.Checked Then
                        Try
                            ' The STEP file is written into the model's folder first, and only
                            ' then copied to the publish STP folder, overwriting any earlier copy.
                            oDoc.SaveAs(ExpFile & ".stp", True)
                            If CopySTP Then
                                My.Computer.FileSystem.CopyFile(ExpFile & ".stp", PubFolder & "\STP\" & SName & ppn & ".stp", True)
                            End If
                        Catch ex As Exception
                            MsgBox("Can't export " & ExpFile & ".stp")
                        End Try
                    End If
                    ' A DXF is written only with the matching subtype, CheckBox3 checked, an
                    ' existing flat pattern and DeferUpdate off.
                    If oDoc.SubType = "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}" And CheckBox3.Checked Then
                        oSMDef = oDoc.ComponentDefinition
                        If oSMDef.FlatPattern IsNot Nothing And oDoc.FlatPatternSettings.DeferUpdate = False Then
                            oFPdef = oSMDef.FlatPattern

                            oDataMed.FileName = ExpFile & ".dxf"

                            ' The ini option is set only when the translator offers options and a
                            ' DXF ini is configured. oOptions is shared across the loop, so the
                            ' value stays for later parts.
                            If oSMTrans.HasSaveCopyAsOptions(oFPdef, oContext, oOptions) And DXFauto Then oOptions.Value("Export_Acad_IniFile") = DXFini
                            ' Export runs only when the ini path exists as a file. The DXF copy
                            ' goes into the STP subfolder next to the STEP files.
                            If My.Computer.FileSystem.FileExists(DXFini) Then
                                Try
                                    oSMTrans.SaveCopyAs(oFPdef, oContext, oOptions, oDataMed)
                                    If CopySTP Then
                                        My.Computer.FileSystem.CopyFile(ExpFile & ".dxf", PubFolder & "\STP\" & SName & ppn & ".dxf", True)
                                    End If
                                Catch ex As Exception
                                    MsgBox("Can't export " & ExpFile & ".dxf")
                                End Try
                            End If
                        End If
                    End If
                End If

                ' export option do Drawing
                ' PDF
                If My.Computer.FileSystem.FileExists(BaseFile & ".idw") And CheckBox1.Checked Then
                    oDrawDoc = StandardAddInServer.InvApp.Documents.Open(BaseFile & ".idw", True)
                    oDrawDoc.Activate()

                    Try
                        If oDrawDoc.DrawingSettings.DeferUpdates = False Then
                            ' Update2 brings the drawing current before the PDF is written from
                            ' it.
                            oDrawDoc.Update2(True)
                            oDrawDoc.SaveAs(ExpFile & ".pdf", True)
                            If CopySTP Then
                                My.Computer.FileSystem.CopyFile(ExpFile & ".pdf", PubFolder & "\PDF\" & SName & ppn & ".pdf", True)
                            End If
                        End If

                    Catch ex As Exception
                        MsgBox("Can't export " & ExpFile & ".pdf")
                    End Try
                    ' Close sits outside the Try, so the drawing is closed whether or not the PDF
                    ' export succeeded.
                    oDrawDoc.Close(True)
                ElseIf My.Computer.FileSystem.FileExists(BaseFile & ".dwg") And CheckBox1.Checked Then
                    oDrawDoc = StandardAddInServer.InvApp.Documents.Open(BaseFile & ".dwg", True)
                    oDrawDoc.Activate()

                    Try
                        ' A .dwg is exported only when it is an Inventor DWG. Its inner Try
                        ' reports a failed save separately from errors in the checks or the
                        ' update.
                        If oDrawDoc.DrawingSettings.DeferUpdates = False And oDrawDoc.IsInventorDWG Then
                            oDrawDoc.Update2(True)
                            Try
                                oDrawDoc.SaveAs(ExpFile & ".pdf", True)
                                If CopySTP Then
                                    My.Computer.FileSystem.CopyFile(ExpFile & ".pdf", PubFolder & "\PDF\" & SName & ppn & ".pdf", True)
                                End If
                            Catch ex As Exception
                                MsgBox("Can't export " & ExpFile & ".pdf")
                            End Try
                        End If

                    Catch ex As Exception
                        MsgBox("Can't export " & ExpFile & ".pdf")
                    End Try
                    oDrawDoc.Close(True)
                End If
                ' Each component is closed after its exports. The top assembly at the last index
                ' stays open.
                If i < LastIdx Then
                    oDoc.Close(True)
                End If

            End If
        Next

    End Sub


End Class
