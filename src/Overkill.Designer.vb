<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Overkill
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        CheckBox1 = New CheckBox()
        CheckBox2 = New CheckBox()
        Button1 = New Button()
        TextBox1 = New TextBox()
        CheckBox3 = New CheckBox()
        Label1 = New Label()
        Label2 = New Label()
        SuspendLayout()
        ' 
        ' CheckBox1
        ' 
        CheckBox1.AutoSize = True
        CheckBox1.Checked = True
        CheckBox1.CheckState = CheckState.Checked
        CheckBox1.Location = New Point(15, 15)
        CheckBox1.Name = "CheckBox1"
        CheckBox1.Size = New Size(200, 19)
        CheckBox1.TabIndex = 0
        CheckBox1.Text = "Remove unresolved components"
        CheckBox1.UseVisualStyleBackColor = True
        ' 
        ' CheckBox2
        ' 
        CheckBox2.AutoSize = True
        CheckBox2.Location = New Point(15, 40)
        CheckBox2.Name = "CheckBox2"
        CheckBox2.Size = New Size(185, 19)
        CheckBox2.TabIndex = 1
        CheckBox2.Text = "Remove invisible components"
        CheckBox2.UseVisualStyleBackColor = True
        ' 
        ' Button1
        ' 
        Button1.Location = New Point(196, 79)
        Button1.Name = "Button1"
        Button1.Size = New Size(111, 34)
        Button1.TabIndex = 2
        Button1.Text = "Apply"
        Button1.UseVisualStyleBackColor = True
        ' 
        ' TextBox1
        ' 
        TextBox1.Location = New Point(15, 90)
        TextBox1.MaxLength = 8
        TextBox1.Name = "TextBox1"
        TextBox1.ReadOnly = True
        TextBox1.Size = New Size(96, 23)
        TextBox1.TabIndex = 3
        ' 
        ' CheckBox3
        ' 
        CheckBox3.AutoSize = True
        CheckBox3.Location = New Point(15, 65)
        CheckBox3.Name = "CheckBox3"
        CheckBox3.Size = New Size(175, 19)
        CheckBox3.TabIndex = 4
        CheckBox3.Text = "Master LOD (Unsuppress all)"
        CheckBox3.UseVisualStyleBackColor = True
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(117, 93)
        Label1.Name = "Label1"
        Label1.Size = New Size(52, 15)
        Label1.TabIndex = 7
        Label1.Text = "Progress"
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Font = New Font("Segoe UI", 11F, FontStyle.Bold)
        Label2.ForeColor = Color.DarkRed
        Label2.Location = New Point(15, 121)
        Label2.Name = "Label2"
        Label2.RightToLeft = RightToLeft.No
        Label2.Size = New Size(214, 20)
        Label2.TabIndex = 9
        Label2.Text = "Caution with production data"
        ' 
        ' Overkill
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(314, 148)
        Controls.Add(Label2)
        Controls.Add(Label1)
        Controls.Add(CheckBox3)
        Controls.Add(TextBox1)
        Controls.Add(Button1)
        Controls.Add(CheckBox2)
        Controls.Add(CheckBox1)
        FormBorderStyle = FormBorderStyle.FixedSingle
        Name = "Overkill"
        Text = "BRILENIX Overkill"
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents Button1 As Button
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents CheckBox3 As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
End Class
