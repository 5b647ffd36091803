' Adds assembly tools to the active Inventor document, each started from a button on this form.
' The tools are: setting part numbers from file names, grounding or ungrounding occurrences at
' every level by degrees of freedom, copying a top-level occurrence together with its constraints,
' and listing files in a folder tree that lack a companion file. Every tool reads the active
' document through StandardAddInServer.InvApp. The fields cnt and DOFTresh are shared between a
' button handler and the methods it calls, and TextBox1 shows progress. The constraint copy
' follows a fixed chain: CopyWC calls GetExternalConstraints once, then calls
' CopyConstraintsForOccurrence for each copy, and that method calls MapEntityForConstraintSide to
' rebuild both sides of each constraint.
Imports Inventor
Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.VisualBasic.Devices
Friend Class CC_Form01

    ''' <summary>
    ''' Counts the items the current command has changed and is shown in TextBox1 after each change.
    ''' Button2_Click and File2Pnum reset it to zero before they start.
    ''' </summary>
    Dim cnt As Integer = 0
    ''' <summary>
    ''' Filled by Button2_Click and read by every recursive GroundOccurrence call; 0 to 6 is a
    ''' grounding threshold and 7 switches the walk to ungrounding.
    ''' </summary>
    Dim DOFTresh As Integer

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' File2Pnum reports its own problems with message boxes and returns early, so the form
        ' closes whether or not anything was renumbered.
        Call File2Pnum()
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            ' The check sits in a Try because reading ActiveDocument can throw; any exception gets
            ' the same message and closes the form.
            If Not StandardAddInServer.InvApp.ActiveDocument.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                MsgBox("The active document is not an assembly.")
                Return
            End If
        Catch ex As Exception
            MsgBox("Non saved document not supported")
            Me.Close()
            Return
        End Try

        Dim asmDoc As Document = StandardAddInServer.InvApp.ActiveDocument
        Dim asmDef As ComponentDefinition = asmDoc.ComponentDefinition

        Dim occurrence As ComponentOccurrence
        cnt = 0
        ' Cancel in InputBox returns an empty string, which fails TryParse and ends the command
        ' here; values above 7 are stopped by the range check that follows.
        If Not Integer.TryParse(InputBox("Enter the smallest DOF amount for nested component grounding (0-6), 7 for nested un-grounding, >7 for cancel:", "BRILENIX Degrees Of Freedom treshold", "6"), DOFTresh) Then
            MsgBox("Invalid value entered.")
            Return
        End If
        ' The translational plus rotational counts can reach at most 6, so with 7 no occurrence
        ' meets the threshold and every one goes to the ungrounding branch.
        If DOFTresh < 0 Or DOFTresh > 7 Then
            MsgBox("Please enter a number between 0 and 7.")
            Return
        End If
        ' Only top-level occurrences are passed in; GroundOccurrence goes down into subassemblies
        ' by itself.
        For Each occurrence In asmDef.Occurrences
            GroundOccurrence(occurrence)
        Next
        Me.Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' The dialog is modal with this form as owner, and Using disposes it before this form
        ' closes.
        Using form3 As New Overkill()
            form3.ShowDialog(Me)
        End Using
        Me.Close()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Using form4 As New ProjExp()
            form4.ShowDialog(Me)
        End Using
        Me.Close()
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        ' Close does not end this handler, so CopyWC still runs afterwards and reports through its
        ' own message boxes.
        Me.Close()
        Call CopyWC()
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        ' Unlike the other buttons, this one leaves the form open after the settings dialog
        ' returns.
        Using form6 As New Settings()
            form6.ShowDialog(Me)
        End Using
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        ' NonVaulted shows its folder dialog and finishes the whole scan before the form closes.
        NonVaulted()
        Me.Close()
    End Sub

    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        Dim guidePath As String = System.IO.Path.Combine(
            System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData),
            "Autodesk",
            "Inventor Addins",
            "BelneLor",
            "BRILENIX_Guide.html")
        Me.Close()
        Try
            If System.IO.File.Exists(guidePath) Then
                ' UseShellExecute True lets the shell open the HTML file with its associated
                ' program instead of trying to run it as an executable.
                Process.Start(New ProcessStartInfo() With {
                    .FileName = guidePath,
                    .UseShellExecute = True
                })
            Else
                MessageBox.Show("Guide file not found:")
            End If
        Catch ex As Exception
            MessageBox.Show("Could not open guide:")
        End Try
    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click

    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged

    End Sub

    Private Sub CC_Form01_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' Applies the DOFTresh rule to one occurrence, then repeats it for every sub-occurrence of an
    ''' assembly occurrence, so a single top-level call covers the whole subtree.
    ''' </summary>
    Private Sub GroundOccurrence(ByVal occurrence As ComponentOccurrence)
        Dim i As Long, j As Long
        Dim points As ObjectsEnumerator
        Dim lines As ObjectsEnumerator
        Dim centerPoint As Point

        ' Occurrences with a missing reference and pattern elements are not grounded or
        ' ungrounded, but the second block below still descends into them if they are assemblies.
        If occurrence.ReferencedDocumentDescriptor IsNot Nothing Then
            If occurrence.ReferencedDocumentDescriptor.ReferenceMissing = False And occurrence.IsPatternElement = False Then

                ' i receives the translational and j the rotational degree count; the point, line
                ' and center outputs are not used.
                occurrence.GetDegreesOfFreedom(i, points, j, lines, centerPoint)
                ' Example with threshold 6: an occurrence with 3 + 3 free degrees is grounded,
                ' while one with 2 + 1 = 3 is left alone; threshold 0 grounds everything.
                If CInt(i + j) >= DOFTresh Then
                    ' A refused change is swallowed so the walk goes on; cnt rises only after the
                    ' assignment succeeds.
                    Try
                        occurrence.Grounded = (True)
                        cnt += 1
                        TextBox1.Text = (cnt)
                    Catch ex As Exception
                    End Try
                Else
                    ' For thresholds 0 to 6, occurrences below the threshold keep whatever
                    ' grounding they already had.
                    If DOFTresh = 7 Then
                        Try
                            occurrence.Grounded = (False)
                            cnt += 1
                            TextBox1.Text = (cnt)
                        Catch ex As Exception
                        End Try
                    End If
                End If

            End If
        End If

        If occurrence.ReferencedDocumentDescriptor IsNot Nothing Then
            If occurrence.ReferencedDocumentDescriptor.ReferenceMissing = False And occurrence.DefinitionDocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                ' Each sub-occurrence goes through the same two blocks, so assemblies nested at
                ' any depth are reached.
                If occurrence.SubOccurrences.Count > 0 Then
                    Dim subOcc As ComponentOccurrence

                    For Each subOcc In occurrence.SubOccurrences
                        GroundOccurrence(subOcc)
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the part number of each eligible referenced document, and of the assembly itself, to
    ''' its file name without the extension. It also sets each document's display name to the file
    ''' name.
    ''' </summary>
    Private Sub File2Pnum()

        Try
            If Not StandardAddInServer.InvApp.ActiveDocument.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                MsgBox("The active document is not an assembly.")
                Return
            End If
        Catch ex As Exception
            MsgBox("Non saved document not supported")
            Return
        End Try

        Dim asmDoc As Document = StandardAddInServer.InvApp.ActiveDocument

        Try
            ' A part number is built from the file name, so an unsaved document with an empty name
            ' is refused.
            If asmDoc.FullDocumentName Is Nothing Or asmDoc.FullDocumentName = "" Then
                MsgBox("Non saved document not supported")
                Return
            End If
        Catch ex As Exception
            MsgBox("Non saved document not supported")
            Return
        End Try

        Dim asmDef As ComponentDefinition = asmDoc.ComponentDefinition
        Dim refDoc As Document
        ' AllReferencedDocuments is indexed from 1 and covers documents referenced at every level,
        ' not only the direct children.
        Dim numRefDocs As Integer = asmDoc.AllReferencedDocuments.Count
        cnt = 0

        Dim files As New List(Of Document)

        For i = 1 To numRefDocs
            refDoc = asmDoc.AllReferencedDocuments.Item(i)

            ' Assemblies are kept only if they are not iAssembly or model-state factories or
            ' members and have exactly one model state; parts must also not be Content Center or
            ' iPart members or factories.
            If TypeOf refDoc Is AssemblyDocument AndAlso (refDoc.ComponentDefinition.IsiAssemblyFactory = False And refDoc.ComponentDefinition.IsiAssemblyMember = False And refDoc.ComponentDefinition.IsModelStateFactory = False And refDoc.ComponentDefinition.IsModelStateMember = False And refDoc.ComponentDefinition.ModelStates.count = 1) Then
                files.Add(refDoc)
            End If

            If TypeOf refDoc Is PartDocument AndAlso (refDoc.ComponentDefinition.isContentMember = False And refDoc.ComponentDefinition.IsiPartFactory = False And refDoc.ComponentDefinition.IsiPartMember = False And refDoc.ComponentDefinition.IsModelStateFactory = False And refDoc.ComponentDefinition.IsModelStateMember = False And refDoc.ComponentDefinition.ModelStates.count = 1) Then
                files.Add(refDoc)
            End If
        Next
        ' The top assembly is added last and without the filters, so it is renamed even when it
        ' has several model states.
        files.Add(asmDoc)

        For i = 0 To files.Count - 1
            refDoc = files(i)

            Dim sDocFullFileName As String = refDoc.FullDocumentName
            ' Example: for C:\Work\Bracket.ipt the name after the last backslash is Bracket.ipt
            ' (11 characters), and dropping the last four gives Bracket. With no backslash,
            ' LastIndexOf gives -1 and the whole path is kept.
            Dim lastSlash As Integer = sDocFullFileName.LastIndexOf("\")
            Dim sDocFileName As String = sDocFullFileName.Remove(0, lastSlash + 1)
            Dim sDocFileNameLength As Integer = sDocFileName.Length
            Dim sPartNumber As String = sDocFileName.Remove(sDocFileNameLength - 4, 4)

            Dim propSet As PropertySet
            Dim prop As Inventor.Property

            'part number
            Try
                ' Any failure in this block skips only the current document and leaves cnt
                ' unchanged.
                propSet = refDoc.PropertySets.Item("{32853F0F-3444-11d1-9E93-0060B03C1CA6}")
                prop = propSet.ItemByPropId(5)
                prop.Value = sPartNumber
                ' The display name keeps the extension, so the browser shows the file name.
                refDoc.DisplayName = sDocFileName
                cnt += 1
                TextBox1.Text = (cnt)
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Inserts 1 to 99 copies of one selected top-level occurrence, each placed at the original's
    ''' position and given copies of its mate, flush, angle and tangent constraints. All copies are
    ''' made in one transaction, so on failure they are undone together.
    ''' </summary>
    Sub CopyWC()
        Dim oApp As Application = StandardAddInServer.InvApp
        Dim oDoc As Document = oApp.ActiveDocument

        ' Ensure active document is an assembly
        If Not TypeOf oDoc Is AssemblyDocument Then
            MsgBox("Please open a top-level assembly document before running this command.")
            Exit Sub
        End If

        Dim oAsmDoc As AssemblyDocument = CType(oDoc, AssemblyDocument)
        Dim oAsmDef As AssemblyComponentDefinition = oAsmDoc.ComponentDefinition

        ' One, and only one, object must be selected
        Dim oSelected As SelectSet = oDoc.SelectSet

        ' Both zero and several selected objects are refused, because the copy works on exactly
        ' one source.
        If oSelected.Count <> 1 Then
            MsgBox("Please select exactly one component at the top level of the assembly before running this command.")
            Exit Sub
        End If

        Dim oSelectedObj As Object = oSelected.Item(1)
        If Not (TypeOf oSelectedObj Is ComponentOccurrence) Then
            MsgBox("The selected object is not a valid component occurrence.")
            Exit Sub
        End If

        ' The selection is still typed as Object here, so this property is read late-bound.
        If oSelectedObj.ReferencedDocumentDescriptor.ReferenceMissing = True Then
            MsgBox("The selected object is un-resolved.")
            Exit Sub
        End If

        ' Verify object is a top level object
        Dim origOcc As ComponentOccurrence = CType(oSelectedObj, ComponentOccurrence)
        ' Copies are added to the top-level occurrence collection, so the source must also sit at
        ' the top level (ParentOccurrence Nothing).
        If origOcc.ParentOccurrence IsNot Nothing Then
            MsgBox("Please select a top-level component occurrence.")
            Exit Sub
        End If

        ' Get number of occurrences to create
        Dim numNew As Integer
        ' An empty or non-numeric entry, including Cancel, fails TryParse; the range check then
        ' limits the count to 1 to 99.
        If Not Integer.TryParse(InputBox("Enter the number of new instances to insert (max 99):", "BRILENIX Copy instance with constraints", "1"), numNew) Then
            MsgBox("Invalid value entered.")
            Exit Sub
        End If
        If numNew < 1 Or numNew > 99 Then
            MsgBox("Please enter a number between 1 and 99.")
            Exit Sub
        End If

        Dim oAsmCompDef As AssemblyComponentDefinition = oDoc.ComponentDefinition

        ' Determine model state and flexible options for new occurrences
        Dim oRefDoc As Document = origOcc.Definition.Document
        ' The model state name of the definition document is applied to every copy so that copies
        ' show the same state as the source.
        Dim sModelState As String = oRefDoc.ModelStateName
        Dim bFlexible As Boolean = False
        ' bFlexible keeps the source's own setting so that both the success path and the failure
        ' path can put it back.
        If origOcc.DefinitionDocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
            bFlexible = origOcc.Flexible
            ' Flexible is switched off on the source while copying. It is restored after the
            ' copies, or after a failure.
            origOcc.Flexible = False
        End If

        ' Collect mate/flush/angle/tangent constraints that link to the original occurrence
        Dim externalConstraints As List(Of AssemblyConstraint) = GetExternalConstraints(origOcc)

        Dim trans As Transaction = Nothing
        Try
            ' All additions go into one undo step; if any step throws, Abort below rolls back the
            ' copies and constraints made so far.
            trans = oApp.TransactionManager.StartTransaction(CType(oDoc, Document), String.Format("Duplicate {0}x with constraints", numNew))

            For i = 1 To numNew
                ' Create the occurrence
                Dim oTransMatrix As Matrix = origOcc.Transformation
                ' Each copy references the same file as the source and starts at the source's
                ' transformation, on top of the original until its constraints are solved.
                Dim oNewOcc As ComponentOccurrence = oAsmCompDef.Occurrences.Add(oRefDoc.FullFileName, oTransMatrix)

                ' Match model state and flexibility
                oNewOcc.ActiveModelState = sModelState
                If origOcc.DefinitionDocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                    oNewOcc.Flexible = False
                    oNewOcc.ActivePositionalRepresentation = origOcc.ActivePositionalRepresentation
                End If

                ' Copy the external constraints onto the new occurrence
                CopyConstraintsForOccurrence(oAsmCompDef, origOcc, oNewOcc, externalConstraints)
                If origOcc.DefinitionDocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then oNewOcc.Flexible = bFlexible
            Next

            ' Restore flexibility on original
            If origOcc.DefinitionDocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                Try
                    origOcc.Flexible = bFlexible
                Catch
                End Try
            End If

            trans.End()
        Catch ex As Exception
            ' The transaction may not have started if StartTransaction itself threw, hence the
            ' Nothing test.
            If trans IsNot Nothing Then
                Try
                    trans.Abort()
                Catch
                End Try
            End If
            If origOcc.DefinitionDocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                Try
                    origOcc.Flexible = bFlexible
                Catch
                End Try
            End If
            MsgBox("Operation failed")
        End Try

    End Sub

    ' Returns the unsuppressed mate, flush, angle and tangent constraints of the source occurrence.
    Private Function GetExternalConstraints(srcOcc As ComponentOccurrence) As List(Of AssemblyConstraint)
        GetExternalConstraints = New List(Of AssemblyConstraint)
        ' Only constraints that reach this occurrence are listed; other kinds, and suppressed
        ' ones, are never copied.
        For Each oConstraint As AssemblyConstraint In srcOcc.Constraints
            If Not (oConstraint.Suppressed) Then
                If oConstraint.Type = ObjectTypeEnum.kMateConstraintObject _
                        OrElse oConstraint.Type = ObjectTypeEnum.kFlushConstraintObject _
                        OrElse oConstraint.Type = ObjectTypeEnum.kAngleConstraintObject _
                        OrElse oConstraint.Type = ObjectTypeEnum.kTangentConstraintObject Then
                    GetExternalConstraints.Add(oConstraint)
                End If
            End If
        Next
    End Function

    ' Re-creates each source constraint with the new occurrence in place of the
    ' source occurrence on the side where the source occurrence takes part.
    Private Sub CopyConstraintsForOccurrence(asmDef As AssemblyComponentDefinition, srcOcc As ComponentOccurrence, newOcc As ComponentOccurrence, srcConstraints As List(Of AssemblyConstraint))
        For Each oConstraint As AssemblyConstraint In srcConstraints
            Dim occOne As ComponentOccurrence = oConstraint.AffectedOccurrenceOne
            Dim occTwo As ComponentOccurrence = oConstraint.AffectedOccurrenceTwo
            Dim bSrcIsOne As Boolean = False
            Dim sourcePath As New List(Of String)

            ' When the source is not side one, side two is taken as the source side. The chain of
            ' names runs from the entity's own occurrence up to the top, for example [C, B, A] for
            ' a face in C inside B inside A.
            If occOne Is srcOcc Then
                bSrcIsOne = True
                Dim nodeOcc As ComponentOccurrence = oConstraint.EntityOne.ContainingOccurrence
                Do While nodeOcc IsNot Nothing
                    sourcePath.Add(nodeOcc.Name)
                    nodeOcc = nodeOcc.ParentOccurrence
                Loop
            Else
                bSrcIsOne = False
                Dim nodeOcc As ComponentOccurrence = oConstraint.EntityTwo.ContainingOccurrence
                Do While nodeOcc IsNot Nothing
                    sourcePath.Add(nodeOcc.Name)
                    nodeOcc = nodeOcc.ParentOccurrence
                Loop
            End If

            Try
                ' The source side gets newOcc, and the other side passes its own occurrence as
                ' both old and new, so MapEntityForConstraintSide returns that side's entity
                ' unchanged.
                Dim sideOneNew As ComponentOccurrence = If(bSrcIsOne, newOcc, occOne)
                Dim sideTwoNew As ComponentOccurrence = If(Not bSrcIsOne, newOcc, occTwo)

                Select Case oConstraint.Type
                    Case ObjectTypeEnum.kMateConstraintObject
                        Dim oMate As MateConstraint = CType(oConstraint, MateConstraint)
                        Dim entOne As Object = MapEntityForConstraintSide(oMate.EntityOne, occOne, sideOneNew, sourcePath)
                        Dim entTwo As Object = MapEntityForConstraintSide(oMate.EntityTwo, occTwo, sideTwoNew, sourcePath)
                        If entOne Is Nothing OrElse entTwo Is Nothing Then
                            Continue For
                        End If
                        ' An existing offset expression is reused as text, so the copy keeps the
                        ' same parameter or units text as the source.
                        Dim sOffset As String = If(oMate.Offset.Expression IsNot Nothing, oMate.Offset.Expression, oMate.Offset.Value = 0.0)
                        Try
                            ' A failed mate is skipped silently; the flush case has no inner Try,
                            ' so its failures fall to the outer Catch, which also skips only that
                            ' constraint.
                            asmDef.Constraints.AddMateConstraint2(entOne, entTwo, sOffset, oMate.EntityOneInferredType, oMate.EntityTwoInferredType, oMate.SolutionType)
                        Catch ex As Exception
                        End Try

                    Case ObjectTypeEnum.kFlushConstraintObject
                        Dim oFlush As FlushConstraint = CType(oConstraint, FlushConstraint)
                        Dim entOne As Object = MapEntityForConstraintSide(oFlush.EntityOne, occOne, sideOneNew, sourcePath)
                        Dim entTwo As Object = MapEntityForConstraintSide(oFlush.EntityTwo, occTwo, sideTwoNew, sourcePath)
                        If entOne Is Nothing OrElse entTwo Is Nothing Then
                            Continue For
                        End If
                        Dim sOffset As String = If(oFlush.Offset.Expression IsNot Nothing, oFlush.Offset.Expression, oFlush.Offset.Value = 0.0)
                        asmDef.Constraints.AddFlushConstraint(entOne, entTwo, sOffset)

                    Case ObjectTypeEnum.kAngleConstraintObject
                        Dim oAngle As AngleConstraint = CType(oConstraint, AngleConstraint)
                        Dim entOne As Object = MapEntityForConstraintSide(oAngle.EntityOne, occOne, sideOneNew, sourcePath)
                        Dim entTwo As Object = MapEntityForConstraintSide(oAngle.EntityTwo, occTwo, sideTwoNew, sourcePath)
                        If entOne Is Nothing OrElse entTwo Is Nothing Then
                            Continue For
                        End If
                        Dim sAngle As String = If(oAngle.Angle IsNot Nothing, oAngle.Angle.Expression, oAngle.Angle.Value = 0.0)
                        Try
                            ' If the source's solution type and reference vector are refused, the
                            ' angle is retried as a directed solution without a reference vector;
                            ' a second failure reaches the outer Catch.
                            asmDef.Constraints.AddAngleConstraint(entOne, entTwo, sAngle, oAngle.SolutionType, oAngle.ReferenceVectorEntity)
                        Catch ex As Exception
                            asmDef.Constraints.AddAngleConstraint(entOne, entTwo, sAngle, AngleConstraintSolutionTypeEnum.kDirectedSolution)
                        End Try

                    Case ObjectTypeEnum.kTangentConstraintObject
                        Dim oTangent As TangentConstraint = CType(oConstraint, TangentConstraint)
                        Dim entOne As Object = MapEntityForConstraintSide(oTangent.EntityOne, occOne, sideOneNew, sourcePath)
                        Dim entTwo As Object = MapEntityForConstraintSide(oTangent.EntityTwo, occTwo, sideTwoNew, sourcePath)
                        If entOne Is Nothing OrElse entTwo Is Nothing Then
                            Continue For
                        End If
                        Dim sOffset As String = If(oTangent.Offset.Expression IsNot Nothing, oTangent.Offset.Expression, oTangent.Offset.Value = 0.0)
                        Try
                            ' The inside or outside tangency choice is carried over from the
                            ' source.
                            asmDef.Constraints.AddTangentConstraint(entOne, entTwo, oTangent.InsideTangency, sOffset)
                        Catch ex As Exception
                        End Try
                End Select
            Catch ex As Exception
            End Try
        Next
    End Sub

    ' Maps the entity of one constraint side onto the new occurrence.
    ' Entities outside the copied occurrence are returned as they are; otherwise
    ' geometry proxies are created down the occurrence path given in sourcePath.
    Private Function MapEntityForConstraintSide(entity As Object, sideTopSrc As ComponentOccurrence, sideTopNew As ComponentOccurrence, sourcePath As List(Of String)) As Object

        ' A missing entity gives Nothing, and the caller then skips the whole constraint.
        If entity Is Nothing Then
            Return Nothing
        ElseIf sideTopSrc Is Nothing OrElse sideTopNew Is Nothing Then
            ' This for certain guarantees that these constraints will be copied when not context-bound
            Return entity
        ElseIf sideTopSrc Is sideTopNew Then
            ' This is the case for the side that did not hold the source, because the caller
            ' passes the same occurrence as both arguments.
            Return entity
        End If

        ' sourcePath runs from the entity's own occurrence up to the top-level source
        ' occurrence, so the last entry is the source itself and is skipped. For a path C in B in
        ' A, sourcePath is [C, B, A], Count is 3, firstTierIndex is 1, and the loop below visits B
        ' and then C.
        Dim firstTierIndex As Integer = sourcePath.Count - 2

        ' The new occurrence is found again among the top-level occurrences by name. This seeds
        ' matchedOccs and matchedOcc, which the downward walk starts from.
        Dim topDoc As Document = StandardAddInServer.InvApp.ActiveDocument
        Dim occCount As Integer = topDoc.ComponentDefinition.occurrences.count

        Dim matchedOccs As New List(Of ComponentOccurrence)
        Dim matchedOcc As ComponentOccurrence

        For i = 1 To occCount
            matchedOcc = topDoc.ComponentDefinition.occurrences.item(i)
            If sideTopNew.Name = matchedOcc.Name Then
                matchedOccs.Add(matchedOcc)
                Exit For
            End If
        Next

        ' Walks down the new copy by occurrence name. This works because the copy references the
        ' same file as the source, so its sub-occurrences carry the same names. A level with no
        ' match leaves matchedOcc where it was.
        For i As Integer = firstTierIndex To 0 Step -1
            Try
                For Each subItem As ComponentOccurrence In matchedOcc.SubOccurrences
                    If sourcePath(i) = subItem.Name Then
                        matchedOcc = subItem
                        matchedOccs.Add(matchedOcc)
                        Exit For
                    End If
                Next
            Catch sub_ex As Exception
            End Try
        Next

        ' Points at the deepest occurrence the walk matched; with no nested match it is the
        ' top-level copy itself.
        Dim lastComponentIndex As Integer = matchedOccs.Count - 1

        ' The proxy is rebuilt from the entity's native geometry, read late-bound since the entity
        ' is typed as Object.
        Dim nativeEntity As Object = entity.NativeObject
        Dim containingOcc As ComponentOccurrence = entity.ContainingOccurrence

        Dim proxyOcc As ComponentOccurrence

        ' An entity lying directly on the copied top-level occurrence needs no path, so the proxy
        ' is made on the new top occurrence. Nested entities use the deepest occurrence matched in
        ' matchedOccs.
        If containingOcc Is sideTopSrc Then
            proxyOcc = sideTopNew
        Else
            proxyOcc = matchedOccs.Item(lastComponentIndex)
        End If

        Dim entityProxy As Object = Nothing
        ' When the proxy was made on a nested occurrence, it goes once more through
        ' CreateGeometryProxy on the new top-level occurrence, and that result is returned.
        proxyOcc.CreateGeometryProxy(nativeEntity, entityProxy)
        Dim topProxy As Object = entityProxy
        If proxyOcc IsNot sideTopNew Then sideTopNew.CreateGeometryProxy(entityProxy, topProxy)

        Return topProxy

    End Function

    ''' <summary>
    ''' Asks for a folder, starting at the active document's folder, and scans it and all subfolders
    ''' for drawing, presentation, assembly and part files. Each file without a companion file, as
    ''' checked by NVCheck, is written to a time-stamped text file in that folder, which is then
    ''' opened in Notepad.
    ''' </summary>
    Sub NonVaulted()
        Dim oDoc As Document = StandardAddInServer.InvApp.ActiveDocument
        Dim sDocFullFileName As String
        Dim sDocFullFileNameLength As Integer

        '-- check whether any part is in one of "Non Vaulted" folders
        Dim lastSlash As Integer
        Dim sSelectedFolder As String

        Dim sb As New System.Text.StringBuilder()
        sb.Clear()

        ' The stamp has minute resolution, so two runs within the same minute write to the same
        ' report name.
        Dim stamp As String = DateTime.Now.ToString("yyyy-MM-dd-HHmm")

        Try
            If oDoc.FullDocumentName Is Nothing Or oDoc.FullDocumentName = "" Then
                MsgBox("Non saved document not supported")
                Return
            Else
                sDocFullFileName = oDoc.FullDocumentName
                sDocFullFileNameLength = sDocFullFileName.Length
                lastSlash = sDocFullFileName.LastIndexOf("\")
            End If
        Catch ex As Exception
            MsgBox("Non saved document not supported")
            Return
        End Try

        ' Example: for C:\Work\Top.iam the length is 15 and lastSlash is 7; removing 8 characters
        ' from index 7 leaves C:\Work.
        Dim ScanFolderName As String = sDocFullFileName.Remove(lastSlash, sDocFullFileNameLength - lastSlash)

        Using fbd As New FolderBrowserDialog()
            Try
                fbd.InitialDirectory = ScanFolderName
                fbd.Description = "BRILENIX Select folder for Non Vaulted scanning"

                ' If the dialog is cancelled, sSelectedFolder stays unset; any exception the scan
                ' then raises ends the command inside the Try below without a message.
                If fbd.ShowDialog() = DialogResult.OK Then
                    sSelectedFolder = fbd.SelectedPath
                Else
                    MsgBox("No folder selected")
                End If
            Catch ex As Exception
            End Try
        End Using

        Dim Folder_file_cnt As Integer
        Dim folder_file_check_cnt As Integer

        Try
            ' The five patterns are matched in every subfolder, and each file found raises the
            ' scanned total, whether or not it is listed.
            For Each strfile As String In My.Computer.FileSystem.GetFiles(sSelectedFolder, FileIO.SearchOption.SearchAllSubDirectories, "*.idw", "*.dwg", "*.ipn", "*.iam", "*.ipt")
                Folder_file_cnt = Folder_file_cnt + 1

                If NVCheck(strfile) Then
                    sb.AppendLine(strfile)
                    folder_file_check_cnt += 1
                End If

                ' Shows listed files against scanned files, for example 3 / 40.
                TextBox1.Text = folder_file_check_cnt & " / " & Folder_file_cnt

            Next

            ' Write the StringBuilder content to the file
            Dim filePath As String = sSelectedFolder & "\NV_" & stamp & ".txt"
            ' The False argument overwrites any earlier report with the same name rather than
            ' appending to it.
            My.Computer.FileSystem.WriteAllText(filePath, sb.ToString(), False, System.Text.Encoding.UTF8)
            ' Open the file in Notepad
            Dim notepadProcess As New Process()
            notepadProcess.StartInfo = New ProcessStartInfo("notepad.exe", filePath)
            notepadProcess.Start()

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Reused by each NVCheck call and cleared at its start. The local sb in NonVaulted hides this
    ''' field there, so the two never mix.
    ''' </summary>
    Dim sb As New System.Text.StringBuilder(288)

    Private Function NVCheck(checkfile As String) As Boolean

        Dim checkfileCharCount As Integer = checkfile.Length
        Dim lastSlash As Integer = checkfile.LastIndexOf("\")
        sb.Clear()
        sb.Append(checkfile)

        ' Paths inside an OldVersions folder, or with .newVer. in the name, are never listed.
        If sb.ToString().Contains("\OldVersions\") Or sb.ToString().Contains(".newVer.") Then
            '---skip OldVersions and Merge files
            Return False
        Else
            ' Example: C:\W\Bracket.ipt has its last backslash at index 4. Inserting \_V there
            ' gives C:\W\_V\Bracket.ipt, and appending .v gives C:\W\_V\Bracket.ipt.v, the
            ' companion whose absence makes the result True.
            sb.Insert(lastSlash, "\_V")
            sb.Append(".v")

            If My.Computer.FileSystem.FileExists(sb.ToString) Then
                '-- if the "sub folder" is there, fine do nothing
                Return False
            Else
                Return True
            End If
        End If

    End Function


End Class
