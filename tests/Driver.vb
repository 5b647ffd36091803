Imports System.Reflection

' Drives the add-in as a user would: through the host's start, the ribbon button and the panel's
' buttons, answering its dialogs from a timer on the UI thread.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Driver
    ''' <summary>A fresh copy of the sample project in a folder of its own.</summary>
    Public Function SampleCopy() As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "BelneLor-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        For Each file As String In IO.Directory.GetFiles(SampleSource())
            IO.File.Copy(file, IO.Path.Combine(folder, IO.Path.GetFileName(file)))
        Next
        Return folder
    End Function

    Public Function SampleSource() As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "Sample")
    End Function

    ''' <summary>Starts the add-in as the host does, with the folder's Top.iam active.</summary>
    Public Function Start(folder As String) As Inventor.Application
        Return InventorHost.Host.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BelneLor.addin"), IO.Path.Combine(folder, "Top.iam"))
    End Function

    ''' <summary>The host's print of the open documents, a line each, indented as printed.</summary>
    Public Function State(app As Inventor.Application) As String()
        Return InventorHost.Host.Describe(app).Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>Sets attributes on the root of a sample file.</summary>
    Public Sub Mark(file As String, ParamArray attributes As String())
        Dim xml As XElement = XElement.Load(file)
        For i As Integer = 0 To attributes.Length - 1 Step 2
            xml.SetAttributeValue(attributes(i), attributes(i + 1))
        Next
        xml.Save(file)
    End Sub

    ''' <summary>Clicks the add-in's ribbon button; the panel it opened, if any.</summary>
    Friend Function ClickRibbonButton(app As Inventor.Application) As CC_Form01
        InventorHost.Host.PanelControls(app).Single().ControlDefinition.Execute()
        Return OpenPanel()
    End Function

    Friend Function OpenPanel() As CC_Form01
        Return System.Windows.Forms.Application.OpenForms.OfType(Of CC_Form01)().SingleOrDefault()
    End Function

    ''' <summary>
    ''' Runs the click, giving each dialog that is not a message box to the next answer in turn;
    ''' message boxes are closed and their texts returned. A dialog left unanswered is closed after
    ''' ten seconds, and its text returned as "unanswered".
    ''' </summary>
    Public Function Answering(click As Action, ParamArray answers As Action(Of Form)()) As List(Of String)
        Dim messages As New List(Of String)
        ' Dialogs open already belong to an answer further out.
        Dim handled As New HashSet(Of Form)(System.Windows.Forms.Application.OpenForms.Cast(Of Form)())
        Dim pending As New Queue(Of Action(Of Form))(answers)
        Dim ticks As Integer = 0
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ticks += 1
                    For Each dialog As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso Not handled.Contains(f)).ToList()
                        Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        If text IsNot Nothing Then
                            handled.Add(dialog)
                            messages.Add(CStr(text.GetValue(dialog)))
                            dialog.Close()
                        ElseIf pending.Count > 0 Then
                            handled.Add(dialog)
                            ' Posted, so that a dialog the answer opens finds the timer free to tick.
                            Dim answer As Action(Of Form) = pending.Dequeue()
                            dialog.BeginInvoke(Sub()
                                                   Try
                                                       answer(dialog)
                                                   Catch ex As Exception
                                                       messages.Add("answer failed: " & ex.Message)
                                                   End Try
                                               End Sub)
                        ElseIf ticks > 100 Then
                            handled.Add(dialog)
                            messages.Add("unanswered")
                            dialog.Close()
                        End If
                    Next
                End Sub
            timer.Start()
            click()
        End Using
        Return messages
    End Function

    ''' <summary>Types the text into the dialog's text box, or a file dialog's file name, and accepts it.</summary>
    Public Function Typing(text As String) As Action(Of Form)
        Return Sub(dialog)
                   Controls(dialog).First(Function(c) TypeOf c Is TextBox OrElse TypeOf c Is ComboBox AndAlso DirectCast(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown).Text = text
                   dialog.AcceptButton.PerformClick()
               End Sub
    End Function

    Public Sub PressOK(dialog As Form)
        Controls(dialog).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
    End Sub

    Public Function Controls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Controls(c)))
    End Function
End Module
