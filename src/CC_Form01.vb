' Provides a tool window for an Inventor add-in whose buttons run operations on the active
' document and show a running count in TextBox1. One button grounds or ungrounds occurrences
' through the whole assembly tree by their free degrees, another sets each referenced file's part
' number and display name from its file name, another places copies of a selected top-level
' occurrence and rebuilds its mate, flush, angle, tangent and insert constraints on each copy, and
' another lists files in a chosen folder tree that have no companion file in a _V subfolder. The
' class-level counter cnt is reset at the start of each counting operation and shared by the
' looping and recursive helpers that raise it. Constraint copying flows from CopyWC through
' GetExternalConstraints and CopyConstraintsForOccurrence to MapEntityForConstraintSide, which
' turns each source-side entity into a proxy on the new copy. Most buttons close the form when
' their operation finishes.
Imports System.IO

Friend Class CC_Form01
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Running count of items changed by the current operation; each operation sets it to 0 first,
    ''' and because it is a field the recursive GroundOccurrence calls add to one total across all
    ''' levels.
    ''' </summary>
    Dim cnt As Integer = 0
    ''' <summary>
    ''' Set in Button2_Click and read by every recursive GroundOccurrence call, so it must be
    ''' assigned before the recursion starts; 0 to 6 grounds occurrences with at least that many
    ''' free degrees, 7 ungrounds.
    ''' </summary>
    Dim DOFTresh As Integer
    ''' <summary>
    ''' Scratch buffer used only by NVCheck, cleared at the start of each call.
    ''' </summary>
    Dim sb As New System.Text.StringBuilder(288)

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The form closes whether File2Pnum finished or stopped on one of its messages.
        Call File2Pnum()
        Me.Close()
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim InvDoc As Inventor.Document
        Dim InvCompDef As Inventor.ComponentDefinition
        Try
            ' Any exception while reading the active document's type is caught below, which shows
            ' a message and closes the form.
            If StandardAddInServer.InvApp.ActiveDocument.DocumentType <> Inventor.DocumentTypeEnum.kAssemblyDocumentObject Then
                MessageBox.Show("The active document is not an assembly.", "BelneLor")
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show("Non saved document not supported", "BelneLor")
            Me.Close()
            Exit Sub
        End Try
        InvDoc = StandardAddInServer.InvApp.ActiveDocument
        InvCompDef = InvDoc.ComponentDefinition
        cnt = 0
        ' A non-numeric entry fails TryParse and ends the handler without closing the form.
        If Not Integer.TryParse(
           InputBox("Enter the smallest DOF amount for nested component grounding (0-6), 7 for nested un-grounding, >7 for cancel:", "CCTB Degrees Of Freedom treshold", "6"),
           DOFTresh) Then
            MessageBox.Show("Invalid value entered.", "BelneLor")
            Exit Sub
        End If
        ' Negatives and values above 7, which the prompt offers as cancel, end here; 7 itself
        ' passes and selects ungrounding.
        If DOFTresh < 0 Or DOFTresh > 7 Then
            MessageBox.Show("Please enter a number between 0 and 7.", "BelneLor")
            Exit Sub
        End If
        ' Only top-level occurrences are iterated here; GroundOccurrence descends into
        ' subassemblies itself.
        For Each InvOcc As Inventor.ComponentOccurrence In InvCompDef.Occurrences
            Call GroundOccurrence(InvOcc)
        Next
        Me.Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' The dialog is modal, so this form closes only after it is dismissed; Using disposes it.
        Using OverkillForm As New Overkill()
            OverkillForm.ShowDialog(Me)
        End Using
        Me.Close()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Using ProjExpForm As New ProjExp()
            ProjExpForm.ShowDialog(Me)
        End Using
        Me.Close()
    End Sub


    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Call CopyWC()
        Me.Close()
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        ' Unlike the other buttons, this one leaves the form open after the settings dialog is
        ' dismissed.
        Using SetForm As New Settings()
            SetForm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        Call NonVaulted()
        Me.Close()
    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' KeyPreview lets the form's KeyDown handler see Escape even when a button or text box has
        ' focus.
        Me.KeyPreview = True
    End Sub

    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' SuppressKeyPress stops the Escape keystroke from also reaching the focused control.
            e.SuppressKeyPress = True
            Me.Close()
        End If
    End Sub

    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        ' Open CCTB Guide in default browser
        Dim Guide As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Autodesk", "Inventor Addins", "BelneLor", "CCTB_Guide.html")
        ' The form closes before the guide is launched, so any message below appears without it.
        Me.Close()
        Try
            If File.Exists(Guide) Then
                ' UseShellExecute makes the shell open the HTML file with its associated program
                ' instead of running it as an executable; .NET Core and later default it to False.
                Dim psi As New System.Diagnostics.ProcessStartInfo() With {
                    .FileName = Guide,
                    .UseShellExecute = True
                    }
                System.Diagnostics.Process.Start(psi)
            Else
                MessageBox.Show("Guide file not found:", "BelneLor")
            End If
        Catch ex As Exception
            MessageBox.Show("Could not open guide:", "BelneLor")
        End Try
    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click

    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged

    End Sub

    Private Sub CC_Form01_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Handles one occurrence and then its sub-occurrences, depth first. A resolved occurrence that
    ''' is not a pattern element is grounded when its translational plus rotational free degrees
    ''' reach DOFTresh. Each count is at most 3, so with DOFTresh 7 no sum can reach it, and every
    ''' such occurrence falls to the ungrounding branch. Example: with DOFTresh 4, an occurrence
    ''' with 2 translational and 2 rotational degrees gives 4 &gt;= 4 and is grounded, while one
    ''' with 1 + 2 is left alone.
    ''' </summary>
    Private Sub GroundOccurrence(occurrence As Inventor.ComponentOccurrence)
        ' Check if occurrence is resolved and not a pattern element.
        If occurrence.ReferencedDocumentDescriptor IsNot Nothing AndAlso Not occurrence.ReferencedDocumentDescriptor.ReferenceMissing And Not occurrence.IsPatternElement Then
            Dim iDegreeOfRotationFreedom As Integer
            Dim iDegreeOfTranslationFreedom As Integer
            ' Only the two counts are read; the other outputs are passed Nothing.
            occurrence.GetDegreesOfFreedom(iDegreeOfTranslationFreedom, Nothing, iDegreeOfRotationFreedom, Nothing, Nothing)
            If iDegreeOfTranslationFreedom + iDegreeOfRotationFreedom >= DOFTresh Then
                ' An occurrence whose Grounded cannot be set is skipped and not counted.
                Try
                    occurrence.Grounded = True
                    cnt += 1
                    TextBox1.Text = cnt
                Catch ex As Exception
                    'skip error
                End Try
            ElseIf DOFTresh = 7 Then
                Try
                    occurrence.Grounded = False
                    cnt += 1
                    TextBox1.Text = cnt
                Catch ex As Exception
                    'skip error
                End Try
            End If

        End If
        ' Check if occurrence is a subAssembly.
        If occurrence.ReferencedDocumentDescriptor IsNot Nothing AndAlso Not occurrence.ReferencedDocumentDescriptor.ReferenceMissing And occurrence.DefinitionDocumentType = Inventor.DocumentTypeEnum.kAssemblyDocumentObject Then
            ' Check for sub-occurrences to ground.
            If occurrence.SubOccurrences.Count > 0 Then
                ' Descent happens whether or not the parent was grounded, so each nested component
                ' is judged by its own degrees of freedom.
                For Each occ As Inventor.ComponentOccurrence In occurrence.SubOccurrences
                    Call GroundOccurrence(occ)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets each eligible document's property PROP_PARTNUMBER in set PROP_SET to its file name
    ''' without extension, and its display name to the file name with extension. Only documents
    ''' where either value differed are counted.
    ''' </summary>
    Private Sub File2Pnum()
        Const PROP_SET As String = "{32853F0F-3444-11d1-9E93-0060B03C1CA6}"
        Const PROP_PARTNUMBER As Integer = 5
        Dim InvTopDoc As Inventor.Document
        Dim InvDoc As Inventor.Document
        Dim InvRefDocs As Inventor.DocumentsEnumerator
        Dim FullFileName As String
        Dim FileName As String
        Dim FileNameLength As Integer
        Dim FileNameShort As String
        Dim Ix As Integer

        Try
            If StandardAddInServer.InvApp.ActiveDocument.DocumentType <> Inventor.DocumentTypeEnum.kAssemblyDocumentObject Then
                MessageBox.Show("The active document is not an assembly.", "BelneLor")
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show("Non saved document not supported", "BelneLor")
            Exit Sub
        End Try
        InvTopDoc = StandardAddInServer.InvApp.ActiveDocument
        Try
            ' An unsaved document has no file path to derive names from, so it is rejected.
            If InvTopDoc.FullDocumentName Is Nothing Or InvTopDoc.FullDocumentName = "" Then
                MessageBox.Show("Non saved document not supported", "BelneLor")
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show("Non saved document not supported", "BelneLor")
            Exit Sub
        End Try
        ' AllReferencedDocuments spans every level below the top assembly; the top document is
        ' appended on its own after filtering.
        InvRefDocs = InvTopDoc.AllReferencedDocuments
        cnt = 0
        Dim result As New List(Of Inventor.Document)
        ' The enumerator is indexed from 1, as Inventor collections are.
        For iz As Integer = 1 To InvRefDocs.Count
            InvDoc = InvRefDocs(iz)
            ' The TypeOf test guards the whole chain, so each kind's own members are read on its
            ' definition only. Factory, member and content documents, and any with more than one
            ' model state, keep their part numbers.
            If TypeOf InvDoc Is Inventor.AssemblyDocument AndAlso
               InvDoc.ComponentDefinition.IsiAssemblyFactory = False AndAlso
               InvDoc.ComponentDefinition.IsiAssemblyMember = False AndAlso
               InvDoc.ComponentDefinition.IsModelStateFactory = False AndAlso
               InvDoc.ComponentDefinition.IsModelStateMember = False AndAlso
               InvDoc.ComponentDefinition.ModelStates.count = 1 Then
                result.Add(InvDoc)
            End If
            If TypeOf InvDoc Is Inventor.PartDocument AndAlso
               InvDoc.ComponentDefinition.isContentMember = False AndAlso
               InvDoc.ComponentDefinition.IsiPartFactory = False AndAlso
               InvDoc.ComponentDefinition.IsiPartMember = False AndAlso
               InvDoc.ComponentDefinition.IsModelStateFactory = False AndAlso
               InvDoc.ComponentDefinition.IsModelStateMember = False AndAlso
               InvDoc.ComponentDefinition.ModelStates.count = 1 Then
                result.Add(InvDoc)
            End If
        Next
        ' The top assembly is added without the factory, member and model-state checks applied to
        ' referenced documents.
        result.Add(InvTopDoc)
        For iz As Integer = 0 To result.Count - 1
            InvDoc = result(iz)
            FullFileName = InvDoc.FullDocumentName
            ' For C:\Work\Bracket.ipt, Ix is 7, FileName becomes Bracket.ipt and FileNameShort
            ' becomes Bracket; removing four characters takes a dot plus a three-letter extension.
            Ix = FullFileName.LastIndexOf("\")
            FileName = FullFileName.Remove(0, Ix + 1)
            FileNameLength = FileName.Length
            FileNameShort = FileName.Remove(FileNameLength - 4, 4)
            Try
                ' Documents that already match are left unchanged and uncounted; an exception on
                ' any one document is swallowed and the loop moves on to the next.
                If InvDoc.PropertySets.Item(PROP_SET).ItemByPropId(PROP_PARTNUMBER).Value <> FileNameShort Or InvDoc.DisplayName <> FileName Then
                    InvDoc.PropertySets.Item(PROP_SET).ItemByPropId(PROP_PARTNUMBER).Value = FileNameShort
                    InvDoc.DisplayName = FileName
                    cnt += 1
                    TextBox1.Text = cnt
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Places copyCount new occurrences of the selected top-level component and recreates its
    ''' supported constraints on each. Everything runs in one transaction, so the batch undoes as
    ''' one step, or is aborted on error.
    ''' </summary>
    Public Sub CopyWC()
        Dim oDoc As Inventor.Document = StandardAddInServer.InvApp.ActiveDocument
        cnt = 0

        ' Check top-level assembly document
        If TypeOf oDoc IsNot Inventor.AssemblyDocument Then
            MessageBox.Show("Please open a top-level assembly document before running this command.", "BelneLor")
            Exit Sub
        End If

        Dim oAsmDoc As Inventor.AssemblyDocument = DirectCast(oDoc, Inventor.AssemblyDocument)
        Dim oAsmDef As Inventor.AssemblyComponentDefinition = oAsmDoc.ComponentDefinition

        ' Validate selection
        Dim oselset As Inventor.SelectSet = oAsmDoc.SelectSet
        ' Exactly one selected object is required; a component picked inside a subassembly is
        ' rejected further down through ParentOccurrence.
        If oselset.Count <> 1 Then
            MessageBox.Show("Please select exactly one component at the top level of the assembly before running this command.", "BelneLor")
            Exit Sub
        End If

        Dim oSelObj As Object = oselset.Item(1)
        If Not TypeOf oSelObj Is Inventor.ComponentOccurrence Then
            MessageBox.Show("The selected object is not a valid component occurrence.", "BelneLor")
            Exit Sub
        End If
        ' An unresolved component has no document that could be placed again.
        If oSelObj.ReferencedDocumentDescriptor.ReferenceMissing = True Then
            MessageBox.Show("The selected object is un-resolved.", "BelneLor")
            Exit Sub
        End If

        Dim oSelOcc As Inventor.ComponentOccurrence = CType(oSelObj, Inventor.ComponentOccurrence)
        If oSelOcc.ParentOccurrence IsNot Nothing Then
            MessageBox.Show("Please select a top-level component occurrence.", "BelneLor")
            Exit Sub
        End If

        ' Ask how many copies to insert
        Dim copyCount As Integer
        If Not Integer.TryParse(
           InputBox("Enter the number of new instances to insert (max 99):", "CCTB Copy instance with constraints", "1"),
           copyCount) Then
            MessageBox.Show("Invalid value entered.", "BelneLor")
            Exit Sub
        End If
        If copyCount < 1 Or copyCount > 99 Then
            MessageBox.Show("Please enter a number between 1 and 99.", "BelneLor")
            Exit Sub
        End If

        ' Get source document info
        Dim sourceDoc As Inventor.Document = DirectCast(oSelOcc.Definition.Document, Inventor.Document)
        ' The source's model state name is kept so each copy can be switched to it after
        ' placement.
        Dim sourceModelState As String = sourceDoc.ModelStateName

        ' Record original isFlexible state
        Dim sourceOccIsFlexible As Boolean = False
        Dim removeFlexibilityForSourceOcc As Boolean = False
        ' A subassembly source is made rigid while copying, and its original flexibility is put
        ' back after the copy loop, or after a failure.
        If oSelOcc.DefinitionDocumentType = Inventor.DocumentTypeEnum.kAssemblyDocumentObject Then
            sourceOccIsFlexible = oSelOcc.Flexible
            removeFlexibilityForSourceOcc = True
            oSelOcc.Flexible = False
        End If

        ' Gather existing constraints on the source occurrence that involve assembly components (Parts or SubAssembly)
        Dim constraintsToCopy As List(Of Inventor.AssemblyConstraint) = GetExternalConstraints(oSelOcc)

        ' Begin transaction
        Dim trans As Inventor.Transaction = Nothing
        Try
            ' Constraints were gathered before the loop, so the list holds only the source's own
            ' constraints and none that are added to copies.
            trans = StandardAddInServer.InvApp.TransactionManager.StartTransaction(DirectCast(oAsmDoc, Inventor._Document), $"Duplicate {copyCount}x with constraints")

            ' Copy the source occurrence for each instance
            For i As Integer = 1 To copyCount

                ' Place a new occurrence of the same file
                Dim oTransMat As Inventor.Matrix = oSelOcc.Transformation ' copy the transformation matrix from original to avoid TG overhead
                ' Each copy gets the source's transformation, so it starts on top of the source
                ' before any constraints act on it.
                Dim oNewOcc As Inventor.ComponentOccurrence = oAsmDef.Occurrences.Add(sourceDoc.FullFileName, oTransMat)

                'keep source modelstate
                oNewOcc.ActiveModelState = sourceModelState

                ' A subassembly copy is made rigid and given the source's positional
                ' representation before constraints are added, then set to the source's original
                ' flexibility right after.
                If removeFlexibilityForSourceOcc Then
                    oNewOcc.Flexible = False
                    oNewOcc.ActivePositionalRepresentation = oSelOcc.ActivePositionalRepresentation
                End If

                ' Recreate matching constraints between oNewOcc and other components
                CopyConstraintsForOccurrence(oAsmDef, oSelOcc, oNewOcc, constraintsToCopy)

                ' For part copies this assigns False; any exception is ignored so one copy cannot
                ' abort the batch.
                Try
                    oNewOcc.Flexible = sourceOccIsFlexible
                Catch
                End Try

                ' Update UI
                cnt += 1
                TextBox1.Text = cnt

            Next

            ' restore flexibility in selected component
            If removeFlexibilityForSourceOcc Then
                Try
                    oSelOcc.Flexible = sourceOccIsFlexible
                Catch
                End Try
            End If

            ' Ending the transaction commits every placement and constraint as a single undoable
            ' step.
            trans.End()

        Catch ex As Exception
            ' Abort rolls back the copies made so far; the source's flexibility is then set back
            ' as well.
            If trans IsNot Nothing Then
                Try
                    trans.Abort()
                Catch
                End Try
            End If
            If removeFlexibilityForSourceOcc Then
                Try
                    oSelOcc.Flexible = sourceOccIsFlexible
                Catch
                End Try
            End If
            MessageBox.Show("Operation failed", "BelneLor")
        End Try

    End Sub

    ' --- Helper: Collect all constraints at this assembly level involving the given component occurrence and another component (part or subassembly). ---
    Private Function GetExternalConstraints(srcOcc As Inventor.ComponentOccurrence) As List(Of Inventor.AssemblyConstraint)
        Dim results As New List(Of Inventor.AssemblyConstraint)()
        ' The source occurrence's constraints are filtered: suppressed ones and any type other
        ' than the five listed are left out and so are never recreated on copies.
        For Each oConstraint As Inventor.AssemblyConstraint In srcOcc.Constraints
            If oConstraint.Suppressed Then Continue For
            Select Case oConstraint.Type
                Case Inventor.ObjectTypeEnum.kMateConstraintObject, Inventor.ObjectTypeEnum.kFlushConstraintObject, Inventor.ObjectTypeEnum.kAngleConstraintObject, Inventor.ObjectTypeEnum.kTangentConstraintObject, Inventor.ObjectTypeEnum.kInsertConstraintObject
                    results.Add(oConstraint)
                Case Else
            End Select
        Next
        Return results
    End Function

    ' --- Helper: For each matching constraint, recreate an equivalent constraint between newOcc and the other component. ---
    Private Sub CopyConstraintsForOccurrence(asmDef As Inventor.AssemblyComponentDefinition, srcOcc As Inventor.ComponentOccurrence, newOcc As Inventor.ComponentOccurrence, srcConstraints As List(Of Inventor.AssemblyConstraint))

        ' Names from the source-side entity's containing occurrence up to the top level, innermost
        ' first, rebuilt for each constraint.
        Dim shortPath As List(Of String)

        For Each srcC As Inventor.AssemblyConstraint In srcConstraints
            Dim occOne As Inventor.ComponentOccurrence = srcC.AffectedOccurrenceOne
            Dim occTwo As Inventor.ComponentOccurrence = srcC.AffectedOccurrenceTwo

            Dim srcIsOne As Boolean = False
            shortPath = New List(Of String)()
            ' Whichever side's affected occurrence is the source decides whose path is traced.
            ' Example: an entity in Bolt:1 inside the top-level Sub:1 gives shortPath [Bolt:1,
            ' Sub:1].
            If occOne Is srcOcc Then
                srcIsOne = True

                Dim occ As Inventor.ComponentOccurrence = srcC.EntityOne.ContainingOccurrence
                Do While Not occ Is Nothing
                    shortPath.Add(occ.Name)
                    occ = occ.ParentOccurrence
                Loop

            Else
                srcIsOne = False

                Dim occ As Inventor.ComponentOccurrence = srcC.EntityTwo.ContainingOccurrence
                Do While Not occ Is Nothing
                    shortPath.Add(occ.Name)
                    occ = occ.ParentOccurrence
                Loop
            End If

            Try
                ' Only the source side is swapped for newOcc; on the other side both occurrences
                ' passed are the same, so MapEntityForConstraintSide returns that entity
                ' unchanged.
                Dim sideOneSourceOccurrence As Inventor.ComponentOccurrence = If(srcIsOne, newOcc, occOne)
                Dim sideTwoSourceOccurrence As Inventor.ComponentOccurrence = If(Not srcIsOne, newOcc, occTwo)

                Select Case srcC.Type
                    Case Inventor.ObjectTypeEnum.kMateConstraintObject
                        Dim mateC As Inventor.MateConstraint = TryCast(srcC, Inventor.MateConstraint)
                        Dim newEntityOne As Object = MapEntityForConstraintSide(mateC.EntityOne, occOne, sideOneSourceOccurrence, shortPath)
                        Dim newEntityTwo As Object = MapEntityForConstraintSide(mateC.EntityTwo, occTwo, sideTwoSourceOccurrence, shortPath)
                        ' If either side could not be mapped, this constraint is skipped and the
                        ' next one taken.
                        If newEntityOne Is Nothing OrElse newEntityTwo Is Nothing Then Continue For
                        ' The new constraint takes the source offset's expression text, so a
                        ' parameter-driven offset keeps its formula.
                        Dim offsetInputString As String = If(mateC.Offset.Expression IsNot Nothing, mateC.Offset.Expression, mateC.Offset.Value = 0)
                        Try
                            ' The inferred types and solution type are passed on, so the copy uses
                            ' the same axis or plane and direction; if adding fails, the copy
                            ' simply lacks this constraint.
                            asmDef.Constraints.AddMateConstraint2(newEntityOne, newEntityTwo, offsetInputString, mateC.EntityOneInferredType, mateC.EntityTwoInferredType, mateC.SolutionType)
                        Catch ex As Exception
                            ' Flexible components or orientation/direction mismatch
                        End Try

                    Case Inventor.ObjectTypeEnum.kFlushConstraintObject
                        Dim flushC As Inventor.FlushConstraint = TryCast(srcC, Inventor.FlushConstraint)
                        Dim newEntityOne As Object = MapEntityForConstraintSide(flushC.EntityOne, occOne, sideOneSourceOccurrence, shortPath)
                        Dim newEntityTwo As Object = MapEntityForConstraintSide(flushC.EntityTwo, occTwo, sideTwoSourceOccurrence, shortPath)
                        If newEntityOne Is Nothing OrElse newEntityTwo Is Nothing Then Continue For
                        Dim offsetInputString As String = If(flushC.Offset.Expression IsNot Nothing, flushC.Offset.Expression, flushC.Offset.Value = 0)
                        ' Flush has no inner Try; a failure reaches the outer Catch, and only this
                        ' constraint is lost.
                        asmDef.Constraints.AddFlushConstraint(newEntityOne, newEntityTwo, offsetInputString)

                    Case Inventor.ObjectTypeEnum.kAngleConstraintObject
                        Dim angleC As Inventor.AngleConstraint = TryCast(srcC, Inventor.AngleConstraint)
                        Dim newEntityOne As Object = MapEntityForConstraintSide(angleC.EntityOne, occOne, sideOneSourceOccurrence, shortPath)
                        Dim newEntityTwo As Object = MapEntityForConstraintSide(angleC.EntityTwo, occTwo, sideTwoSourceOccurrence, shortPath)
                        If newEntityOne Is Nothing OrElse newEntityTwo Is Nothing Then Continue For
                        Dim offsetInputString As String = If(angleC.Angle IsNot Nothing, angleC.Angle.Expression, angleC.Angle.Value = 0)
                        Try
                            ' Tries first with the source's solution type and reference vector; if
                            ' that throws, retries as a directed angle without a reference vector.
                            asmDef.Constraints.AddAngleConstraint(newEntityOne, newEntityTwo, offsetInputString, angleC.SolutionType, angleC.ReferenceVectorEntity)
                        Catch ex As Exception
                            asmDef.Constraints.AddAngleConstraint(newEntityOne, newEntityTwo, offsetInputString, Inventor.AngleConstraintSolutionTypeEnum.kDirectedSolution)
                        End Try

                    Case Inventor.ObjectTypeEnum.kTangentConstraintObject
                        Dim tangentC As Inventor.TangentConstraint = TryCast(srcC, Inventor.TangentConstraint)
                        Dim newEntityOne As Object = MapEntityForConstraintSide(tangentC.EntityOne, occOne, sideOneSourceOccurrence, shortPath)
                        Dim newEntityTwo As Object = MapEntityForConstraintSide(tangentC.EntityTwo, occTwo, sideTwoSourceOccurrence, shortPath)
                        If newEntityOne Is Nothing OrElse newEntityTwo Is Nothing Then Continue For
                        Dim offsetInputString As String = If(tangentC.Offset.Expression IsNot Nothing, tangentC.Offset.Expression, tangentC.Offset.Value = 0)
                        Try
                            ' InsideTangency is copied so the copy touches on the same side as the
                            ' source.
                            asmDef.Constraints.AddTangentConstraint(newEntityOne, newEntityTwo, tangentC.InsideTangency, offsetInputString)
                        Catch ex As Exception
                        End Try
                    Case Inventor.ObjectTypeEnum.kInsertConstraintObject
                        Dim insertC As Inventor.InsertConstraint = TryCast(srcC, Inventor.InsertConstraint)
                        Dim newEntityOne As Object = MapEntityForConstraintSide(insertC.EntityOne, occOne, sideOneSourceOccurrence, shortPath)
                        Dim newEntityTwo As Object = MapEntityForConstraintSide(insertC.EntityTwo, occTwo, sideTwoSourceOccurrence, shortPath)
                        If newEntityOne Is Nothing OrElse newEntityTwo Is Nothing Then Continue For
                        Dim offsetInputString As String = If(insertC.Distance.Expression IsNot Nothing, insertC.Distance.Expression, insertC.Distance.Value = 0)
                        Try
                            ' AxesOpposed keeps the copy's insert direction the same as the
                            ' source's.
                            asmDef.Constraints.AddInsertConstraint(newEntityOne, newEntityTwo, insertC.AxesOpposed, offsetInputString)
                        Catch ex As Exception
                        End Try
                End Select
            Catch
            End Try
        Next

    End Sub

    ' --- Helper: Given an entity from the source occurrence (face, edge, etc.), map it through the occurrence chain to the new occurrence
    Private Function MapEntityForConstraintSide(entity As Object,
                                                sideTopSrc As Inventor.ComponentOccurrence,
                                                sideTopNew As Inventor.ComponentOccurrence,
                                                sourcePath As List(Of String)) As Object

        ' Returns the entity unchanged unless the side's top occurrence was replaced by a copy; in
        ' that case it returns a proxy of the same geometry reached through the copy.
        Dim mappedEntity As Object

        ' A Nothing entity maps to Nothing, which makes the caller skip the constraint.
        If entity Is Nothing Then
            mappedEntity = Nothing
        ElseIf sideTopSrc IsNot Nothing AndAlso sideTopNew IsNot Nothing AndAlso sideTopSrc IsNot sideTopNew Then

            ' --- Find the new copy's occurrences along the entity's path ---
            ' if the entity is not in the top level then the new copy's sub-occurrence of the same name is used for the constraint
            Dim firstTierIndex As Integer = sourcePath.Count - 2                        ' the last name is the top-level occurrence's, so start one below it
            ' Names are resolved in the active document, which CopyWC has already required to be
            ' the assembly receiving the copies.
            Dim topDoc As Inventor.Document = StandardAddInServer.InvApp.ActiveDocument
            Dim matchedOcc As Inventor.ComponentOccurrence
            Dim matchedOccs As New List(Of Inventor.ComponentOccurrence)()
            Dim componentIndex As Integer
            ' Finds the first top-level occurrence with sideTopNew's name to start the walk.
            ' Example: shortPath [Bolt:1, Sub:1] gives firstTierIndex 0; the walk starts at the
            ' copy Sub:3 and finds Bolt:1 under it, so matchedOccs becomes [Sub:3, Bolt:1].
            For componentIndex = 1 To topDoc.ComponentDefinition.occurrences.count
                matchedOcc = topDoc.ComponentDefinition.occurrences.item(componentIndex)
                If sideTopNew.Name = matchedOcc.Name Then
                    matchedOccs.Add(matchedOcc)
                    Exit For
                End If
            Next
            ' Walks from just below the top level down to the entity's own occurrence. With a
            ' one-name path, firstTierIndex is -1 and the loop does not run. A name that is not
            ' found leaves matchedOcc at the previous level, and the next tier is searched from
            ' there.
            For tierIndex As Integer = firstTierIndex To 0 Step -1
                Try
                    For Each subInstance As Inventor.ComponentOccurrence In matchedOcc.SubOccurrences
                        If sourcePath(tierIndex) = subInstance.Name Then
                            matchedOcc = subInstance
                            matchedOccs.Add(matchedOcc)
                            Exit For
                        End If
                    Next
                Catch
                    ' ignore sub-occurrences that cannot be read
                End Try
            Next

            ' --- Produce the proxy reference to the new component ---
            Dim lastComponentIndex As Integer = matchedOccs.Count - 1
            ' NativeObject gives the geometry in its own document, so the new proxy is built from
            ' it rather than from the source's proxy.
            Dim nativeEntity As Object = entity.NativeObject        ' we should call native entity directly i.e. follow the origin rootwards, not via a proxy

            Dim proxyOcc As Inventor.ComponentOccurrence
            ' An entity directly in the source's top occurrence is proxied on the copy itself; any
            ' other goes on the deepest matched sub-occurrence.
            If entity.ContainingOccurrence Is sideTopSrc Then
                proxyOcc = sideTopNew
            Else
                proxyOcc = matchedOccs.Item(lastComponentIndex)
            End If

            Dim entityProxy As Object = Nothing
            ' CreateGeometryProxy hands back the proxy through its second argument.
            proxyOcc.CreateGeometryProxy(nativeEntity, entityProxy)

            Dim topProxy As Object = entityProxy
            ' A proxy made on a nested occurrence is wrapped through the new top-level occurrence,
            ' so the constraint can be added in the top assembly; one made on it is there already.
            If proxyOcc IsNot sideTopNew Then sideTopNew.CreateGeometryProxy(entityProxy, topProxy)

            mappedEntity = topProxy

        Else
            ' Reached for the side that was not replaced, or when either occurrence is Nothing.
            mappedEntity = entity   ' return the original direct native entity reference
        End If

        Return mappedEntity

    End Function

    ''' <summary>
    ''' Asks for a folder, starting at the active document's folder, and scans it and every
    ''' subfolder for the five listed extensions. The files NVCheck accepts are written to a
    ''' timestamped text file in that folder, which is then opened in notepad.exe.
    ''' </summary>
    Public Sub NonVaulted()
        Dim InvDoc As Inventor.Document
        Dim DocPath As String
        Dim FullFileName As String
        Dim FileNameLength As Integer
        Dim ix As Integer
        Dim FolderToScan As String
        Dim SB_List As New System.Text.StringBuilder
        Dim NV_FilesFound As Integer
        Dim FilesFound As Integer
        Dim NV_Filename As String
        Dim TimeStamp As String

        SB_List.Clear()
        ' The minute-level stamp orders reports by time; a second run in the same minute
        ' overwrites the earlier report, since the write below does not append.
        TimeStamp = DateTime.Now.ToString("yyyy-MM-dd-HHmm")
        InvDoc = StandardAddInServer.InvApp.ActiveDocument
        Try
            If InvDoc.FullDocumentName Is Nothing Or InvDoc.FullDocumentName = "" Then
                MessageBox.Show("Non saved document not supported", "BelneLor")
                Exit Sub
            End If
            'This gives the local extracted file path when the node is Vault/Designs
            FullFileName = InvDoc.FullDocumentName
            FileNameLength = FullFileName.Length
        Catch ex As Exception
            MessageBox.Show("Non saved document not supported", "BelneLor")
            Exit Sub
        End Try
        ix = FullFileName.LastIndexOf("\")
        ' Removes everything from the last backslash on, leaving the folder: C:\Work\Top.iam, with
        ' ix 7, becomes C:\Work.
        DocPath = FullFileName.Remove(ix, FileNameLength - ix)
        Using fd As New FolderBrowserDialog
            Try
                fd.SelectedPath = DocPath
                fd.Description = "CCTB Select folder for Non Vaulted scanning"
                ' On cancel FolderToScan stays unset; the scan below then fails, and the outer
                ' Catch ends the method after this message.
                If fd.ShowDialog() = DialogResult.OK Then
                    FolderToScan = fd.SelectedPath
                Else
                    MessageBox.Show("No folder selected", "BelneLor")
                End If
            Catch
            End Try
        End Using

        ' Search all files for extensions

        Try
            ' SearchAllSubDirectories walks the whole tree; TextBox1 shows accepted files over
            ' scanned files as the scan goes.
            For Each file As String In My.Computer.FileSystem.GetFiles(
            FolderToScan, FileIO.SearchOption.SearchAllSubDirectories, "*.idw", "*.dwg", "*.ipn", "*.iam", "*.ipt")

                FilesFound += 1
                If NVCheck(file) Then
                    SB_List.AppendLine(file)
                    NV_FilesFound += 1
                End If
                TextBox1.Text = NV_FilesFound & " / " & FilesFound
            Next
            ' The report goes into the scanned folder itself; later scans do not list it because
            ' .txt is not among the searched extensions.
            NV_Filename = FolderToScan & "\NV_" & TimeStamp & ".txt"
            My.Computer.FileSystem.WriteAllText(NV_Filename, SB_List.ToString(), False, System.Text.Encoding.UTF8)

            ' notepad.exe gets the report path as its argument, and this method does not wait for
            ' it to exit.
            Dim psi As New System.Diagnostics.ProcessStartInfo("notepad.exe", NV_Filename)
            Dim proc As New System.Diagnostics.Process()
            proc.StartInfo = psi
            proc.Start()
        Catch

        End Try

    End Sub
    ''' <summary>
    ''' Returns False for any path under an OldVersions folder or with .newVer. in it, and for a
    ''' file that has a companion named after it plus .v in a _V subfolder of its own folder; it
    ''' returns True otherwise. Example: C:\W\a.ipt is checked against C:\W\_V\a.ipt.v.
    ''' </summary>
    Private Function NVCheck(checkfile As String) As Boolean

        Dim ExLen, ix As Integer

        ' Paths are read with backslashes, as Windows gives them; Mono's scan gives slashes.
        checkfile = checkfile.Replace("/", "\")
        ExLen = checkfile.Length
        ix = checkfile.LastIndexOf("\")
        ' The shared builder still holds the previous call's path, so it is cleared first.
        sb.Clear()
        sb.Append(checkfile)
        If sb.ToString.Contains("\OldVersions\") Or sb.ToString.Contains(".newVer.") Then
            NVCheck = False
        Else
            ' Inserting at the last backslash puts \_V between the folder and the file name.
            sb.Insert(ix, "\_V")
            sb.Append(".v")
            If My.Computer.FileSystem.FileExists(sb.ToString) Then
                NVCheck = False
            Else
                NVCheck = True
            End If
        End If

    End Function

End Class
