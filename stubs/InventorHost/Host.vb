' Stand-in for Inventor's part in running an add-in, and no more: it reads the add-in's .addin
' manifest, loads the assembly it names, creates the class whose GUID is its ClassId, activates it
' on the stand-in application, opens the document given as the active one and shows the ribbon
' panels' buttons in a small window. When the window closes it prints the open documents' state.
' Usage: InventorHost <manifest.addin> <document>
Public Module Host
    Private Const DesignTrackingProperties As String = "{32853F0F-3444-11d1-9E93-0060B03C1CA6}"
    Private Const PartNumber As Integer = 5

    Public Sub Main(args As String())
        Dim app As Inventor.Application = Start(args(0), args(1))
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoSize = True}
        For Each control As Inventor.CommandControl In PanelControls(app)
            Dim button As New Button With {.Text = control.ControlDefinition.DisplayName, .AutoSize = True}
            AddHandler button.Click, Sub() control.ControlDefinition.Execute()
            buttons.Controls.Add(button)
        Next
        Dim window As New Form With {.Text = "Inventor stand-in - " & app.ActiveDocument.DisplayName, .AutoSize = True}
        window.Controls.Add(buttons)
        System.Windows.Forms.Application.Run(window)
        Console.Write(Describe(app))
    End Sub

    ''' <summary>Activates the add-in the manifest names and opens the document as the active one.</summary>
    Public Function Start(manifestPath As String, documentPath As String) As Inventor.Application
        Dim manifest As XElement = XElement.Load(manifestPath)
        Dim classId As New Guid(manifest.Element("ClassId").Value)
        Dim folder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(manifestPath))
        ' The add-in's own dependencies, such as its resource reader, load from its folder.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(sender, e)
                Dim dependency As String = IO.Path.Combine(folder, New Reflection.AssemblyName(e.Name).Name & ".dll")
                Return If(IO.File.Exists(dependency), Reflection.Assembly.LoadFrom(dependency), Nothing)
            End Function
        Dim addIn As Reflection.Assembly = Reflection.Assembly.LoadFrom(IO.Path.Combine(folder, manifest.Element("Assembly").Value))
        Dim server As Inventor.ApplicationAddInServer = DirectCast(Activator.CreateInstance(addIn.GetTypes().First(Function(t) t.GUID = classId)), Inventor.ApplicationAddInServer)
        Dim app As New Inventor.Application
        server.Activate(New Inventor.ApplicationAddInSite(app), True)
        app.Documents.Open(documentPath, True)
        Return app
    End Function

    Public Function PanelControls(app As Inventor.Application) As IEnumerable(Of Inventor.CommandControl)
        Return From ribbon In app.UserInterfaceManager.Ribbons.Values, tab In ribbon.RibbonTabs.Values, panel In tab.RibbonPanels.Values, control In panel.CommandControls Select control
    End Function

    ''' <summary>Each open document with the documents below it, its occurrence tree and its constraints.</summary>
    Public Function Describe(app As Inventor.Application) As String
        Dim text As New Text.StringBuilder
        For Each doc As Inventor.Document In app.Documents
            text.AppendLine(doc.FullFileName & If(doc Is app.ActiveDocument, " (active)", "") & ", model state " & doc.ModelStateName)
            For Each shown As Inventor.Document In {doc}.Concat(doc.AllReferencedDocuments)
                text.AppendLine("  document " & shown.DisplayName & ", part number " & CStr(shown.PropertySets.Item(DesignTrackingProperties).ItemByPropId(PartNumber).Value))
            Next
            If doc.ComponentDefinition Is Nothing Then Continue For
            For Each occurrence As Inventor.ComponentOccurrence In doc.ComponentDefinition.Occurrences
                DescribeOccurrence(text, occurrence, "  ")
            Next
            Dim assembly As Inventor.AssemblyComponentDefinition = TryCast(doc.ComponentDefinition, Inventor.AssemblyComponentDefinition)
            For Each constraint As Inventor.AssemblyConstraint In If(assembly?.Constraints, Enumerable.Empty(Of Inventor.AssemblyConstraint)())
                text.AppendLine("  " & constraint.GetType().Name & " " & constraint.EntityOne.ToString() & " ~ " & constraint.EntityTwo.ToString() & If(constraint.Suppressed, ", suppressed", ""))
            Next
        Next
        Return text.ToString()
    End Function

    Private Sub DescribeOccurrence(text As Text.StringBuilder, occurrence As Inventor.ComponentOccurrence, indent As String)
        Dim state As New List(Of String)
        If occurrence.ReferencedDocumentDescriptor.ReferenceMissing Then state.Add("unresolved")
        If occurrence.ReferencedDocumentDescriptor.ReferenceSuppressed Then state.Add("suppressed")
        If occurrence.Grounded Then state.Add("grounded")
        If Not occurrence.Visible Then state.Add("invisible")
        text.AppendLine(indent & "occurrence " & occurrence.Name & If(state.Count > 0, " (" & String.Join(", ", state) & ")", ""))
        For Each child As Inventor.ComponentOccurrence In occurrence.SubOccurrences
            DescribeOccurrence(text, child, indent & "  ")
        Next
    End Sub
End Module
