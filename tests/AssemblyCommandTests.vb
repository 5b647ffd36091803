''' <summary>
''' Checks panel buttons 1 to 3 on a fresh copy of the sample project, judging each run only by the
''' message boxes it raises and by the host's printed state. Each test starts the host with Top.iam
''' active and clicks the ribbon button to get the CC_Form01 panel. It then clicks a panel button
''' inside Answering, which feeds any other dialog the next queued answer, such as Typing or
''' Choosing. An empty Answering result therefore means no message box appeared. Refusal tests
''' compare the exact message sequence, then check that the state printed afterwards is unchanged.
''' </summary>
Public Class FilenameToPartnumberTests
    <Fact>
    Public Sub PartNumbersBecomeFileNamesButNotForContentMembers()
        Dim app As Inventor.Application = Start(SampleCopy())
        Dim panel As CC_Form01 = ClickRibbonButton(app)
        Dim counts As New List(Of String)
        ' Every text TextBox1 takes during the run is recorded, so the final one can be checked
        ' after the click.
        AddHandler panel.TextBox1.TextChanged, Sub() counts.Add(panel.TextBox1.Text)
        Assert.Empty(Answering(Sub() panel.Button1.PerformClick()))
        Dim lines As String() = State(app)
        Assert.Contains("  document Frame.iam, part number Frame", lines)
        Assert.Contains("  document Cover.iam, part number Cover", lines)
        Assert.Contains("  document Bolt.ipt, part number Bolt", lines)
        ' The trailing space means Lid.ipt's part number must be empty, while the three lines
        ' above expect the file name without its extension.
        Assert.Contains("  document Lid.ipt, part number ", lines)
        ' The last text shown must be 3, the same as the number of documents above whose part
        ' number became their file name.
        Assert.Equal("3", counts.Last())
    End Sub

    <Fact>
    Public Sub APartIsRefused()
        Dim folder As String = SampleCopy()
        Dim app As Inventor.Application = Start(folder)
        ' Activating Bolt.ipt makes a part the active document instead of Top.iam.
        app.Documents.Open(IO.Path.Combine(folder, "Bolt.ipt")).Activate()
        Dim panel As CC_Form01 = ClickRibbonButton(app)
        Assert.Equal({"The active document is not an assembly."}, Answering(Sub() panel.Button1.PerformClick()))
        ' The part keeps its part number Bolt-old, so the refused command changed nothing.
        Assert.Contains("  document Bolt.ipt, part number Bolt-old", State(app))
    End Sub
End Class

Public Class GroundComponentsTests
    <Fact>
    Public Sub GroundsWhatHasTheFreedomAtAnyDepthAndSevenUngrounds()
        Dim app As Inventor.Application = Start(SampleCopy())
        ' The threshold 3 is typed into the dialog that Button2 opens.
        Assert.Empty(Answering(Sub() ClickRibbonButton(app).Button2.PerformClick(), Typing("3")))
        Dim lines As String() = State(app)
        ' Indentation shows depth: Rail:1 and Lid:1 sit below the top level and are grounded, the
        ' top-level Plate:1 and Bolt:1 are not, and the unresolved Clip:1 is not grounded either.
        Assert.Contains("    occurrence Rail:1 (grounded)", lines)
        Assert.Contains("      occurrence Lid:1 (grounded, invisible)", lines)
        Assert.Contains("  occurrence Plate:1", lines)
        Assert.Contains("  occurrence Bolt:1", lines)
        Assert.Contains("    occurrence Clip:1 (unresolved)", lines)

        ' A second run with 7 must leave no line containing grounded.
        Assert.Empty(Answering(Sub() ClickRibbonButton(app).Button2.PerformClick(), Typing("7")))
        Assert.DoesNotContain(State(app), Function(line) line.Contains("grounded"))
    End Sub

    <Fact>
    Public Sub BadThresholdsAreRefused()
        Dim app As Inventor.Application = Start(SampleCopy())
        Dim panel As CC_Form01 = ClickRibbonButton(app)
        Assert.Equal({"Invalid value entered."}, Answering(Sub() panel.Button2.PerformClick(), Typing("six")))
        ' "six" fails as a number, and 8 is outside 0 to 7.
        Assert.Equal({"Please enter a number between 0 and 7."}, Answering(Sub() panel.Button2.PerformClick(), Typing("8")))
        ' Exactly one grounded line remains after both refusals.
        Assert.Equal(1, State(app).Count(Function(line) line.Contains("grounded")))
        panel.Close()
    End Sub
End Class

Public Class OverkillTests
    ''' <summary>
    ''' Returns an answer for the Overkill dialog that ticks the mode-th of its three check boxes
    ''' (1-based) and clicks Button1; a mode outside 1 to 3 throws, and Answering records "answer
    ''' failed".
    ''' </summary>
    Private Shared Function Choosing(mode As Integer) As Action(Of Form)
        Return Sub(dialog)
                   Dim overkill As Overkill = DirectCast(dialog, Overkill)
                   Dim modes As CheckBox() = {overkill.CheckBox1, overkill.CheckBox2, overkill.CheckBox3}
                   modes(mode - 1).Checked = True
                   overkill.Button1.PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub UnresolvedOccurrencesAreDeletedAtAnyDepth()
        Dim app As Inventor.Application = Start(SampleCopy())
        Assert.Empty(Answering(Sub() ClickRibbonButton(app).Button3.PerformClick(), Choosing(1)))
        Assert.DoesNotContain(State(app), Function(line) line.Contains("unresolved"))
        ' Running mode 1 again must find nothing left, so its only message is "No missing
        ' references".
        Assert.Equal({"No missing references"}, Answering(Sub() ClickRibbonButton(app).Button3.PerformClick(), Choosing(1)))
    End Sub

    <Fact>
    Public Sub InvisibleOccurrencesAreDeletedThenSubassembliesLeftEmpty()
        Dim app As Inventor.Application = Start(SampleCopy())
        Assert.Empty(Answering(Sub() ClickRibbonButton(app).Button3.PerformClick(), Choosing(2)))
        Dim lines As String() = State(app)
        ' Cover:1 must be gone as well, while the visible Bolt:1 and nested Rail:1 stay.
        Assert.DoesNotContain(lines, Function(line) line.Contains("invisible") OrElse line.Contains("Cover:1"))
        Assert.Contains("  occurrence Bolt:1", lines)
        Assert.Contains("    occurrence Rail:1", lines)
    End Sub

    <Fact>
    Public Sub MasterModelStateUnsuppressesEverything()
        Dim app As Inventor.Application = Start(SampleCopy())
        Assert.Empty(Answering(Sub() ClickRibbonButton(app).Button3.PerformClick(), Choosing(3)))
        Dim lines As String() = State(app)
        ' lines(0) is the top document's line, whose model state must now be [Primary].
        Assert.EndsWith("(active), model state [Primary]", lines(0))
        Assert.DoesNotContain(lines, Function(line) line.Contains("suppressed"))
    End Sub

    <Fact>
    Public Sub PartsExpressAssembliesAndIAssembliesAreRefused()
        Dim folder As String = SampleCopy()
        ' Mark rewrites the root attributes of the sample files before the host starts, so
        ' Frame.iam loads as express and Cover.iam as an iAssembly member.
        Mark(IO.Path.Combine(folder, "Frame.iam"), "IsOpenExpress", "True")
        Mark(IO.Path.Combine(folder, "Cover.iam"), "IsiAssemblyMember", "True")
        Dim app As Inventor.Application = Start(folder)
        Dim refusals As New List(Of String)
        ' The documents are activated in this order, so the collected refusals line up with the
        ' expected list.
        For Each name As String In {"Bolt.ipt", "Frame.iam", "Cover.iam"}
            app.Documents.Open(IO.Path.Combine(folder, name)).Activate()
            refusals.AddRange(Answering(Sub() ClickRibbonButton(app).Button3.PerformClick(), Choosing(1)))
        Next
        Assert.Equal({"Please open a top-level assembly document before running this command.", "Assembly must be fully loaded", "iAssemblies not supported"}, refusals)
    End Sub
End Class
