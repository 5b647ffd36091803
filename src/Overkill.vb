' Trims the active Inventor assembly in one of three modes, picked with three checkboxes that
' exclude each other. The modes are: delete occurrences whose referenced file is missing; delete
' hidden occurrences and then subassemblies holding no parts; or activate the first model state
' and unsuppress occurrences in the top assembly and in each referenced subassembly. Button1 runs
' the chosen mode and then closes the form. Each mode starts with AssyCheck, resets the shared
' counter, and walks SubOccurrences through a recursive helper that applies the same tests as its
' top-level loop. A failed delete or unsuppress is swallowed and the walk goes on, while TextBox1
' shows the running count.
Imports Inventor
Imports System.Windows.Forms


Public Class Overkill
    ''' <summary>
    ''' Shared by every walk of the current mode. It is set to zero when a mode starts and goes up
    ''' by one for each delete or unsuppress that does not throw.
    ''' </summary>
    Dim cnt As Integer = 0
    ''' <summary>
    ''' Each handler clears the other two boxes only when its own box becomes checked. Clearing a
    ''' box fires its handler, but the handler then does nothing, so the changes never cascade.
    ''' Unchecking the selected box leaves none checked.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            CheckBox2.Checked = False
            CheckBox3.Checked = False
        End If
    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        If CheckBox2.Checked = True Then
            CheckBox1.Checked = False
            CheckBox3.Checked = False
        End If
    End Sub

    Private Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox3.CheckedChanged
        If CheckBox3.Checked = True Then
            CheckBox1.Checked = False
            CheckBox2.Checked = False
        End If
    End Sub

    Private Sub Overkill_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The ElseIf order means only the first checked box counts. With no box checked, the click
        ' only closes the form. The form also closes after AssyCheck rejects the document.
        If CheckBox1.Checked = True Then
            Call Unresolve()
        ElseIf CheckBox2.Checked = True Then
            Call Invisib()
        ElseIf CheckBox3.Checked = True Then
            Call MasterLOD()
        End If
        Me.Close()
    End Sub
    Public Sub Unresolve()
        Dim oDoc As Document = StandardAddInServer.InvApp.ActiveDocument
        cnt = 0

        If AssyCheck(oDoc) Then
            Exit Sub
        End If

        ' Stops before any walk when the document reports no missing references, so the user gets
        ' a message instead of a silent zero.
        Dim refsMissing = oDoc.HasReferencesMissing
        If refsMissing = False Then
            MsgBox("No missing references")
            Exit Sub
        End If

        Dim oAssyDef As ComponentDefinition
        oAssyDef = oDoc.ComponentDefinition

        ' Each walk runs over a list taken first, as a Delete2 in the live collection would move the
        ' next occurrence into the deleted one's place and the loop past it.
        For Each occurrence As ComponentOccurrence In oAssyDef.Occurrences.Cast(Of ComponentOccurrence).ToList()
            If occurrence.ReferencedDocumentDescriptor IsNot Nothing Then
                ' A missing, unsuppressed, non-pattern, non-substitute occurrence is deleted. A
                ' present, unsuppressed one is searched for missing children. Anything else is
                ' skipped, including a missing occurrence that is a pattern element, because the
                ' ElseIf needs the reference to be present.
                If occurrence.ReferencedDocumentDescriptor.ReferenceMissing = True And occurrence.ReferencedDocumentDescriptor.ReferenceSuppressed = False And occurrence.IsPatternElement = False And occurrence.IsSubstituteOccurrence = False Then
                    Try
                        occurrence.Delete2(True)
                        cnt += 1
                        TextBox1.Text = cnt
                        Continue For
                    Catch ex As Exception
                    End Try

                ElseIf occurrence.ReferencedDocumentDescriptor.ReferenceMissing = False And occurrence.ReferencedDocumentDescriptor.ReferenceSuppressed = False Then
                    Call Unres_leaf(occurrence)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Applies the same two-way test one level down and recurses on present children, so nesting of
    ''' any depth is covered. Parts have no SubOccurrences, so the count guard ends the recursion at
    ''' them.
    ''' </summary>
    Private Sub Unres_leaf(occurrence As ComponentOccurrence)
        If occurrence.SubOccurrences.Count > 0 Then
            For Each subOccurrence As ComponentOccurrence In occurrence.SubOccurrences.Cast(Of ComponentOccurrence).ToList()
                If subOccurrence.ReferencedDocumentDescriptor IsNot Nothing Then
                    If subOccurrence.ReferencedDocumentDescriptor.ReferenceMissing = True And subOccurrence.ReferencedDocumentDescriptor.ReferenceSuppressed = False And subOccurrence.IsPatternElement = False And subOccurrence.IsSubstituteOccurrence = False Then
                        Try
                            subOccurrence.Delete2(True)
                            cnt += 1
                            TextBox1.Text = cnt
                            Continue For
                        Catch ex As Exception
                        End Try

                    ElseIf subOccurrence.ReferencedDocumentDescriptor.ReferenceMissing = False And subOccurrence.ReferencedDocumentDescriptor.ReferenceSuppressed = False Then
                        Call Unres_leaf(subOccurrence)
                    End If
                End If
            Next
        End If
    End Sub
    Public Sub Invisib()
        Dim oDoc As Document = StandardAddInServer.InvApp.ActiveDocument
        cnt = 0

        If AssyCheck(oDoc) Then
            Exit Sub
        End If

        Dim oAssyDef As ComponentDefinition
        oAssyDef = oDoc.ComponentDefinition

        For Each occurrence As ComponentOccurrence In oAssyDef.Occurrences.Cast(Of ComponentOccurrence).ToList()
            If occurrence.ReferencedDocumentDescriptor IsNot Nothing Then
                ' Only occurrences whose reference is present are considered. A hidden one is
                ' deleted together with its whole subtree. A visible one is searched for hidden
                ' children, and missing ones are never touched in this mode.
                If occurrence.ReferencedDocumentDescriptor.ReferenceMissing = False And occurrence.IsPatternElement = False And occurrence.IsSubstituteOccurrence = False Then
                    If occurrence.Visible = False Then
                        Try
                            occurrence.Delete2(True)
                            cnt += 1
                            TextBox1.Text = cnt
                            Continue For
                        Catch ex As Exception
                        End Try
                    Else
                        Call Invis_leaf(occurrence)
                    End If
                End If
            End If
        Next
        ' Runs once after all hidden occurrences are gone, so subassemblies emptied by those
        ' deletes are found and removed too. The counter keeps counting across both passes.
        CleanUp()

    End Sub
    Private Sub Invis_leaf(occurrence As ComponentOccurrence)
        If occurrence.SubOccurrences.Count > 0 Then
            For Each subOccurrence As ComponentOccurrence In occurrence.SubOccurrences.Cast(Of ComponentOccurrence).ToList()
                If subOccurrence.ReferencedDocumentDescriptor IsNot Nothing Then
                    If subOccurrence.ReferencedDocumentDescriptor.ReferenceMissing = False And subOccurrence.IsPatternElement = False And subOccurrence.IsSubstituteOccurrence = False Then
                        If subOccurrence.Visible = False Then
                            Try
                                subOccurrence.Delete2(True)
                                cnt += 1
                                TextBox1.Text = cnt
                                Continue For
                            Catch ex As Exception
                            End Try
                        Else
                            Call Invis_leaf(subOccurrence)
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Looks only at present, non-pattern subassembly occurrences. An occurrence is deleted when it
    ''' has no children, or when ZeroPart finds no part anywhere below it. Otherwise it is searched
    ''' further. For example, A holds only B, and B is empty: A has one child, but its referenced
    ''' documents contain no part, so A is deleted along with B.
    ''' </summary>
    Private Sub CleanUp()
        Dim oAssyDef As ComponentDefinition
        oAssyDef = StandardAddInServer.InvApp.ActiveDocument.ComponentDefinition

        For Each occurrence As ComponentOccurrence In oAssyDef.Occurrences.Cast(Of ComponentOccurrence).ToList()
            If occurrence.ReferencedDocumentDescriptor IsNot Nothing Then
                If occurrence.ReferencedDocumentDescriptor.ReferenceMissing = False And occurrence.DefinitionDocumentType = DocumentTypeEnum.kAssemblyDocumentObject And occurrence.IsPatternElement = False Then
                    ' If deleting an empty occurrence fails, the Count > 0 test below is false, so
                    ' the occurrence is simply left in place.
                    If occurrence.SubOccurrences.Count = 0 Then
                        Try
                            occurrence.Delete2(True)
                            cnt += 1
                            Continue For
                        Catch ex As Exception
                        End Try
                    End If
                    If occurrence.SubOccurrences.Count > 0 Then
                        If ZeroPart(occurrence) = True Then
                            Try
                                occurrence.Delete2(True)
                                cnt += 1
                                TextBox1.Text = cnt
                                Continue For
                            Catch ex As Exception
                            End Try
                        Else
                            Call Clean_leaf(occurrence)
                        End If
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same rules as CleanUp one level down. No count guard is needed here, because the loop over
    ''' an empty SubOccurrences list does nothing.
    ''' </summary>
    Private Sub Clean_leaf(occurrence As ComponentOccurrence)
        For Each subOccurrence As ComponentOccurrence In occurrence.SubOccurrences.Cast(Of ComponentOccurrence).ToList()
            If subOccurrence.ReferencedDocumentDescriptor IsNot Nothing Then
                If subOccurrence.ReferencedDocumentDescriptor.ReferenceMissing = False And subOccurrence.DefinitionDocumentType = DocumentTypeEnum.kAssemblyDocumentObject And subOccurrence.IsPatternElement = False Then
                    If subOccurrence.SubOccurrences.Count = 0 Then
                        Try
                            subOccurrence.Delete2(True)
                            cnt += 1
                            Continue For
                        Catch ex As Exception
                        End Try
                    End If
                    If subOccurrence.SubOccurrences.Count > 0 Then
                        If ZeroPart(subOccurrence) = True Then
                            Try
                                subOccurrence.Delete2(True)
                                cnt += 1
                                TextBox1.Text = cnt
                                Continue For
                            Catch ex As Exception
                            End Try
                        Else
                            Call Clean_leaf(subOccurrence)
                        End If
                    End If
                End If
            End If
        Next
    End Sub
    Public Sub MasterLOD()
        Dim oDoc As Document = StandardAddInServer.InvApp.ActiveDocument
        cnt = 0

        If AssyCheck(oDoc) Then
            Exit Sub
        End If

        Dim nDoc As Integer = oDoc.AllReferencedDocuments.Count

        If TypeOf (oDoc) IsNot AssemblyDocument Then
            MsgBox("Please open a top-level assembly document before running this command.")
            Exit Sub
        End If

        Dim doc As Document
        Dim oDocName As String

        Dim oAssyDef As ComponentDefinition
        oAssyDef = oDoc.ComponentDefinition
        ' Model states are indexed from 1, so this activates the first state before unsuppressing.
        ' The unsuppress calls below then act on that state.
        oAssyDef.ModelStates.Item(1).Activate()

        ' This loop reads the live collection without taking a copy first. Unsuppress changes
        ' occurrences but does not remove them from the collection. Each call that does not throw
        ' is counted.
        For Each occurrence As ComponentOccurrence In oAssyDef.Occurrences
            Try
                occurrence.Unsuppress()
                cnt += 1
                TextBox1.Text = cnt
            Catch ex As Exception
            End Try
        Next
        ' Nested assemblies are handled by opening their documents rather than by walking
        ' SubOccurrences. Each assembly file with at least one occurrence is therefore processed
        ' once, however many times it is placed. Parts and empty assemblies are left out of the
        ' list.
        Dim docsToProcess As New List(Of Document)()
        For i = 1 To nDoc
            doc = oDoc.AllReferencedDocuments.Item(i)
            If doc.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                If doc.ComponentDefinition.Occurrences.Count > 0 Then
                    docsToProcess.Add(doc)
                End If
            End If
        Next

        For i = 0 To docsToProcess.Count - 1
            doc = docsToProcess(i)
            oDocName = doc.FullDocumentName

            ' A failure anywhere in one document, from opening it to closing it, skips the rest of
            ' that document only. The loop then goes on to the next one.
            Try
                ' Each document is opened and activated, its first model state is activated, and
                ' its own occurrences are unsuppressed before it is closed.
                StandardAddInServer.InvApp.Documents.Open(oDocName, True)
                doc.Activate()
                doc.ComponentDefinition.ModelStates.Item(1).Activate()

                For Each occ As ComponentOccurrence In doc.ComponentDefinition.Occurrences
                    Try
                        occ.Unsuppress()
                        cnt += 1
                        TextBox1.Text = cnt
                    Catch ex As Exception
                    End Try
                Next

                doc.Close(True)

            Catch ex As Exception
            End Try

        Next

    End Sub
    ''' <summary>
    ''' True means reject, and a message has already been shown. The checks run in order: not an
    ''' assembly, opened in express mode, then iAssembly factory or member. False lets the caller
    ''' proceed.
    ''' </summary>
    Public Function AssyCheck(oDoc As Inventor.Document) As Boolean
        If TypeOf oDoc IsNot AssemblyDocument Then
            MsgBox("Please open a top-level assembly document before running this command.")
            Return True
        End If
        If oDoc.ComponentDefinition.Document.IsOpenExpress = True Then
            MsgBox("Assembly must be fully loaded")
            Return True
        End If
        If oDoc.ComponentDefinition.IsiAssemblyFactory Or oDoc.ComponentDefinition.IsiAssemblyMember = True Then
            MsgBox("iAssemblies not supported")
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns True when no document referenced by the occurrence's definition, at any depth, is a
    ''' part. An empty reference list also gives True. Finding a part, or any error while reading a
    ''' document's type, returns False at once, so doubtful subassemblies are kept.
    ''' </summary>
    Public Function ZeroPart(occurrence As ComponentOccurrence) As Boolean
        For Each doc As Document In occurrence.Definition.Document.AllReferencedDocuments
            Try
                If doc.DocumentType = DocumentTypeEnum.kPartDocumentObject Then
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        Next
        Return True
    End Function
End Class
