' Lets the user view and change the two stored paths through one SettingsManager held for the
' form's lifetime. Load makes sure the settings folder exists and reads the ini into the text
' boxes. The browse buttons change only the in-memory values, and nothing reaches disk until
' Button3 writes them and closes the form.
Imports System.IO

Public Class Settings

    Dim SeMa As New SettingsManager

    Private Sub Settings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SeMa.EnsureSettingsFolder()
        SeMa.ReadIni()

        TextBox1.Text = SeMa.PubFolder
        TextBox2.Text = SeMa.FPini
    End Sub


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Using fb As New FolderBrowserDialog()
            fb.Description = "Select root publish folder for export copies"

            ' On cancel PubFolder keeps its earlier value.
            If fb.ShowDialog() = DialogResult.OK Then
                SeMa.PubFolder = fb.SelectedPath
                TextBox1.Text = SeMa.PubFolder
            Else
                MsgBox("No folder selected")
                Exit Sub
            End If
        End Using
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Using fb As OpenFileDialog = New OpenFileDialog()

            With fb
                .InitialDirectory = "c:\"
                .Filter = "ini files (*.ini)|*.ini"
            End With

            Try
                ' On cancel FPini keeps its earlier value.
                If fb.ShowDialog() = DialogResult.OK Then
                    SeMa.FPini = fb.FileName
                    TextBox2.Text = SeMa.FPini
                Else
                    MsgBox("No ini file selected")
                    Exit Sub
                End If
            Catch ex As Exception
            End Try
        End Using
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Blank values are written as "-".
        SeMa.WriteIni()

        Close()
    End Sub
End Class
