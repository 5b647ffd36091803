Imports System.Reflection

''' <summary>
''' xUnit creates a new instance for each test, so the constructor and Dispose bracket every test's
''' environment.
''' </summary>
Public Class SettingsAndExportTests
    Implements IDisposable

    ''' <summary>Each test keeps its settings under a LocalApplicationData of its own.</summary>
    Private ReadOnly _data As String = IO.Path.Combine(IO.Path.GetTempPath(), "BelneLor-data-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' On Unix runtimes .NET resolves LocalApplicationData from XDG_DATA_HOME, which is how
        ' setting it redirects the settings location.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", _data)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clearing the variable keeps later tests in the process from inheriting this test's
        ' folder.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Nothing)
    End Sub

    ''' <summary>Picks the folder in a folder dialog and presses OK.</summary>
    Private Shared Function Choosing(folder As String) As Action(Of Form)
        Return Sub(dialog)
                   ' The tree is found by its type name, and its private parentDialog field leads
                   ' back to the FolderBrowserDialog whose SelectedPath is set before OK.
                   Dim tree As Control = Controls(dialog).First(Function(c) c.GetType().Name = "FolderBrowserTreeView")
                   Dim browser As FolderBrowserDialog = tree.GetType().GetField("parentDialog", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(tree)
                   browser.SelectedPath = folder
                   PressOK(dialog)
               End Sub
    End Function

    <Fact>
    Public Sub SettingsShowDashesUntilAppliedThenTheStoredValues()
        Dim folder As String = SampleCopy()
        Dim app As Inventor.Application = Start(folder)
        Dim ini As String = IO.Path.Combine(folder, "FlatPattern.ini")
        Dim shown As New List(Of String)
        Dim settings As Action(Of Form) =
            Sub(dialog)
                ' Each opened Settings dialog records its two boxes, picks the folder with
                ' Button1, types the ini path with Button2, collects any messages from both steps
                ' into shown, then closes with Button3.
                Dim form As Settings = DirectCast(dialog, Settings)
                shown.Add(form.TextBox1.Text & "|" & form.TextBox2.Text)
                Dim messages As List(Of String) = Answering(Sub() form.Button1.PerformClick(), Choosing(folder))
                messages.AddRange(Answering(Sub() form.Button2.PerformClick(), Typing(ini)))
                shown.AddRange(messages)
                form.Button3.PerformClick()
            End Sub
        Dim panel As CC_Form01 = ClickRibbonButton(app)
        ' Applying raises no message at all, so both the folder and the ini were accepted.
        Assert.Equal(New String() {}, Answering(Sub() panel.Button6.PerformClick(), settings))
        Dim reopened As Action(Of Form) = Sub(dialog)
                                              shown.Add(DirectCast(dialog, Settings).TextBox1.Text & "|" & DirectCast(dialog, Settings).TextBox2.Text)
                                              dialog.Close()
                                          End Sub
        Assert.Empty(Answering(Sub() panel.Button6.PerformClick(), reopened))
        ' An ini holding only the publish folder section is written directly, and the reopened
        ' dialog is then expected to show dashes in both boxes again.
        IO.File.WriteAllLines(New SettingsManager().IniPath, {"[PUBLISH_FOLDER]", folder})
        Assert.Empty(Answering(Sub() panel.Button6.PerformClick(), reopened))
        ' The three entries are the first dialog, the reopen after applying and the reopen after
        ' the bare ini; any message would have sat between them, so none was raised.
        Assert.Equal({"-|-", folder & "|" & ini, "-|-"}, shown)
        panel.Close()
    End Sub

    ''' <summary>
    ''' Stores the publish folder and flat-pattern ini through SettingsManager before starting the
    ''' application, clicks Button4 and answers the ProjExp dialog with Button1, and returns the
    ''' collected messages; app is ByRef so the caller can inspect the started instance.
    ''' </summary>
    Private Shared Function Export(folder As String, publish As String, flatPatternIni As String, Optional ByRef app As Inventor.Application = Nothing) As List(Of String)
        Dim settings As New SettingsManager With {.PubFolder = publish, .FPini = flatPatternIni}
        settings.EnsureSettingsFolder()
        settings.WriteIni()
        app = Start(folder)
        ' A ByRef parameter cannot be captured by a lambda in VB, so a local copy goes into the
        ' closure.
        Dim started As Inventor.Application = app
        Return Answering(Sub() ClickRibbonButton(started).Button4.PerformClick(), Sub(dialog) DirectCast(dialog, ProjExp).Button1.PerformClick())
    End Function

    <Fact>
    Public Sub ExportWritesStepDxfAndPdfBesideEachFileAndCopiesThemToThePublishFolder()
        Dim folder As String = SampleCopy()
        Dim publish As String = IO.Path.Combine(folder, "publish")
        Dim ini As String = IO.Path.Combine(folder, "FlatPattern.ini")
        Dim app As Inventor.Application = Nothing
        Assert.Empty(Export(folder, publish, ini, app))
        ' After the export the only open document is the active one.
        Assert.Same(app.ActiveDocument, app.Documents.Single())
        ' New files are those whose names are absent from the source folder, FlatPattern ones
        ' excluded, and each path is made relative by cutting the folder plus its separator.
        Dim written As String() = IO.Directory.GetFiles(folder, "*", IO.SearchOption.AllDirectories).Where(Function(f) Not f.Contains("FlatPattern") AndAlso Not IO.File.Exists(IO.Path.Combine(SampleSource(), IO.Path.GetFileName(f)))).
            Select(Function(f) f.Substring(folder.Length + 1)).OrderBy(Function(f) f).ToArray()
        ' Plate_B.dxf is copied to publish/STP alongside the step files, and there is no DXF
        ' folder.
        Assert.Equal({"Bolt_03.pdf", "Bolt_03.stp", "Plate_B.dxf", "Plate_B.pdf", "Plate_B.stp",
                      "publish/PDF/Bolt_03.pdf", "publish/PDF/Plate_B.pdf", "publish/STP/Bolt_03.stp", "publish/STP/Plate_B.dxf", "publish/STP/Plate_B.stp"}, written)
        ' The file content uses backslash paths, so forward slashes in the temp folder are
        ' converted before the match.
        Assert.Contains("DXF of the flat pattern of " & folder.Replace("/", "\") & "\Plate.ipt with " & ini, IO.File.ReadAllText(IO.Path.Combine(folder, "Plate_B.dxf")))
        Assert.Contains("PDF of " & folder.Replace("/", "\") & "\Bolt.dwg, updated", IO.File.ReadAllText(IO.Path.Combine(folder, "Bolt_03.pdf")))
    End Sub

    <Fact>
    Public Sub DxfWithoutAFlatPatternIniIsRefusedAndNothingIsWritten()
        Dim folder As String = SampleCopy()
        ' Passing "-" for both values mirrors the dashes the settings show when unset, and the
        ' refusal is the only message returned.
        Assert.Equal({"FlatPattern ini file not set in settings, or found"}, Export(folder, "-", "-"))
        ' The file count matching the source shows that nothing was written before the refusal.
        Assert.Equal(IO.Directory.GetFiles(SampleSource()).Length, IO.Directory.GetFiles(folder).Length)
    End Sub
End Class
