''' <summary>
''' Checks panel Button5, which copies the selected top-level occurrence the typed number of times.
''' Success is judged by the host's printed state: the copies and the constraints they carry.
''' Refusals are collected in order, across several selections and counts, and compared with the
''' exact expected messages.
''' </summary>
Public Class CopyWithConstraintsTests
    <Fact>
    Public Sub CopiesCarryTheMateTangentAndNestedFlush()
        Dim app As Inventor.Application = Start(SampleCopy())
        ' Typing 2 must produce exactly Frame:2 and Frame:3, which the final assertion checks by
        ' ruling out Frame:4.
        Assert.Empty(Answering(Sub() ClickRibbonButton(app).Button5.PerformClick(), Typing("2")))
        Dim lines As String() = State(app)
        For Each copy As String In {"Frame:2", "Frame:3"}
            Assert.Contains("  occurrence " & copy, lines)
            Assert.Contains("  MateConstraint " & copy & "/Side ~ Bolt:1/Head", lines)
            Assert.Contains("  TangentConstraint Plate:1/Edge ~ " & copy & "/Round", lines)
            ' The flush constraint reaches into each copy's own Rail:1 sub-occurrence.
            Assert.Contains("  FlushConstraint " & copy & "/Rail:1/Top ~ Plate:1/Bottom", lines)
        Next
        Assert.DoesNotContain(lines, Function(line) line.Contains("Frame:4"))
    End Sub

    <Fact>
    Public Sub BadSelectionsAndCountsAreRefused()
        Dim app As Inventor.Application = Start(SampleCopy())
        Dim top As Inventor.Document = app.ActiveDocument
        Dim frame As Inventor.ComponentOccurrence = top.ComponentDefinition.Occurrences(1)
        Dim refusals As New List(Of String)
        ' In order: nothing selected, the same occurrence twice, the component definition,
        ' occurrence 7 (expected unresolved), and a sub-occurrence; each maps to the next expected
        ' message.
        Dim selections As Object()() = {New Object() {}, New Object() {frame, frame}, New Object() {top.ComponentDefinition},
                                       New Object() {top.ComponentDefinition.Occurrences(7)}, New Object() {frame.SubOccurrences(1)}}
        For Each selection As Object() In selections
            top.SelectSet.Clear()
            For Each selected As Object In selection
                top.SelectSet.Select(selected)
            Next
            refusals.AddRange(Answering(Sub() ClickRibbonButton(app).Button5.PerformClick()))
        Next
        top.SelectSet.Clear()
        top.SelectSet.Select(frame)
        ' "two" is not a number, and 100 is above 99.
        For Each count As String In {"two", "100"}
            refusals.AddRange(Answering(Sub() ClickRibbonButton(app).Button5.PerformClick(), Typing(count)))
        Next
        Assert.Equal({"Please select exactly one component at the top level of the assembly before running this command.",
                      "Please select exactly one component at the top level of the assembly before running this command.",
                      "The selected object is not a valid component occurrence.",
                      "The selected object is un-resolved.",
                      "Please select a top-level component occurrence.",
                      "Invalid value entered.",
                      "Please enter a number between 1 and 99."}, refusals)
        ' No refused run may have made a copy.
        Assert.DoesNotContain(State(app), Function(line) line.Contains("Frame:2"))
    End Sub
End Class
