''' <summary>
''' Drives the panel's report, guide and Escape handling, each against a fresh sample copy. The
''' report test marks every file but Plate.idw with an empty .v file under _V and expects the NV_
''' report to list only Plate.idw. The guide test removes and then restores the installed HTML
''' guide. The Escape tests feed a raw key message to a button.
''' </summary>
Public Class NonVaultedTests
    <Fact>
    Public Sub TheReportListsJustTheUnmarkedFile()
        Dim folder As String = SampleCopy()
        Dim app As Inventor.Application = Start(folder)
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "_V"))
        For Each file As String In IO.Directory.GetFiles(folder).Where(Function(f) Not f.EndsWith("Plate.idw"))
            IO.File.WriteAllText(IO.Path.Combine(folder, "_V", IO.Path.GetFileName(file) & ".v"), "")
        Next
        ' A Plate.idw under OldVersions and a .newVer. file get no marker either, yet the single
        ' report line shows both are left out.
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "OldVersions"))
        IO.File.WriteAllText(IO.Path.Combine(folder, "OldVersions", "Plate.idw"), "")
        IO.File.WriteAllText(IO.Path.Combine(folder, "Rail.newVer.ipt"), "")
        Dim panel As CC_Form01 = ClickRibbonButton(app)
        Dim counts As New List(Of String)
        ' Each text the counter box takes is recorded, so the final value can be checked after the
        ' run.
        AddHandler panel.TextBox1.TextChanged, Sub() counts.Add(panel.TextBox1.Text)
        Answering(Sub() panel.Button7.PerformClick(), AddressOf PressOK)
        Dim report As String = IO.Directory.GetFiles(folder, "NV_*.txt").Single()
        Assert.Equal({IO.Path.Combine(folder, "Plate.idw")}, IO.File.ReadAllLines(report))
        Assert.Equal("1 / 11", counts.Last())
    End Sub
End Class

Public Class GuideAndEscapeTests
    ''' <summary>Escape, as a button of the form receives it.</summary>
    Private Shared Sub PressEscape(form As Form)
        ' The first Button among the form's controls serves as the key's target.
        Dim button As Button = Controls(form).OfType(Of Button)().First()
        ' &H100 is WM_KEYDOWN, and the wParam carries the Escape key code.
        Dim key As Message = Message.Create(button.Handle, &H100, New IntPtr(Keys.Escape), IntPtr.Zero)
        ' ProcessKeyMessage is non-public on Control, so reflection invokes it to run the button's
        ' key handling as if the key came through the message loop.
        GetType(Control).GetMethod("ProcessKeyMessage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(button, {key})
    End Sub

    <Fact>
    Public Sub TheGuideIsFoundOnceInstalled()
        Dim installed As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Autodesk", "Inventor Addins", "BelneLor", "CCTB_Guide.html")
        Dim app As Inventor.Application = Start(SampleCopy())
        ' Removing the installed copy first means the first click must report it missing.
        IO.File.Delete(installed)
        Assert.Equal({"Guide file not found:"}, Answering(Sub() ClickRibbonButton(app).Button8.PerformClick()))
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(installed))
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CCTB_Guide.html"), installed)
        Assert.DoesNotContain("Guide file not found:", Answering(Sub() ClickRibbonButton(app).Button8.PerformClick()))
        Assert.Null(OpenPanel())
    End Sub

    <Fact>
    Public Sub EscapeClosesTheExportDialogAndThePanel()
        Dim folder As String = SampleCopy()
        Dim app As Inventor.Application = Start(folder)
        Dim panel As CC_Form01 = ClickRibbonButton(app)
        Answering(Sub() panel.Button4.PerformClick(), AddressOf PressEscape)
        ' The copy holds as many files as the source, so escaping the export dialog wrote nothing.
        Assert.Equal(IO.Directory.GetFiles(SampleSource()).Length, IO.Directory.GetFiles(folder).Length)
        panel = ClickRibbonButton(app)
        PressEscape(panel)
        ' Escape on the panel disposes the form, not merely hides it.
        Assert.True(panel.IsDisposed)
    End Sub
End Class
