<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CC_Form01
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CC_Form01))
        Button1 = New Button()
        Button2 = New Button()
        Button3 = New Button()
        PictureBox1 = New PictureBox()
        Label1 = New Label()
        TextBox1 = New TextBox()
        Button5 = New Button()
        Button4 = New Button()
        Label2 = New Label()
        Button6 = New Button()
        Button7 = New Button()
        Button8 = New Button()
        CType(PictureBox1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' Button1
        ' 
        Button1.Location = New Point(13, 99)
        Button1.Name = "Button1"
        Button1.Size = New Size(160, 40)
        Button1.TabIndex = 0
        Button1.Text = "Filename to partnumber"
        Button1.UseVisualStyleBackColor = True
        ' 
        ' Button2
        ' 
        Button2.Location = New Point(13, 55)
        Button2.Name = "Button2"
        Button2.Size = New Size(160, 40)
        Button2.TabIndex = 1
        Button2.Text = "Ground components"
        Button2.UseVisualStyleBackColor = True
        ' 
        ' Button3
        ' 
        Button3.Location = New Point(13, 145)
        Button3.Name = "Button3"
        Button3.Size = New Size(160, 40)
        Button3.TabIndex = 2
        Button3.Text = "Overkill"
        Button3.UseVisualStyleBackColor = True
        ' 
        ' PictureBox1
        ' 
        PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), Image)
        PictureBox1.Location = New Point(275, 191)
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New Size(80, 26)
        PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox1.TabIndex = 4
        PictureBox1.TabStop = False
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(179, 194)
        Label1.Name = "Label1"
        Label1.Size = New Size(52, 15)
        Label1.TabIndex = 5
        Label1.Text = "Progress"
        ' 
        ' TextBox1
        ' 
        TextBox1.Location = New Point(13, 191)
        TextBox1.MaxLength = 12
        TextBox1.Name = "TextBox1"
        TextBox1.ReadOnly = True
        TextBox1.Size = New Size(160, 23)
        TextBox1.TabIndex = 6
        TextBox1.WordWrap = False
        ' 
        ' Button5
        ' 
        Button5.Location = New Point(13, 12)
        Button5.Name = "Button5"
        Button5.Size = New Size(160, 40)
        Button5.TabIndex = 7
        Button5.Text = "Copy with constraints"
        Button5.UseVisualStyleBackColor = True
        ' 
        ' Button4
        ' 
        Button4.Location = New Point(195, 12)
        Button4.Name = "Button4"
        Button4.Size = New Size(160, 40)
        Button4.TabIndex = 8
        Button4.Text = "Project Export"
        Button4.UseVisualStyleBackColor = True
        ' 
        ' Label2
        ' 
        Label2.Anchor = AnchorStyles.Bottom
        Label2.AutoSize = True
        Label2.Location = New Point(53, 220)
        Label2.Name = "Label2"
        Label2.Size = New Size(275, 15)
        Label2.TabIndex = 9
        Label2.Text = "BelneLor by DrataBex.dk for Autodesk® Inventor®"
        Label2.TextAlign = ContentAlignment.MiddleCenter
        ' 
        ' Button6
        ' 
        Button6.Location = New Point(195, 99)
        Button6.Name = "Button6"
        Button6.Size = New Size(160, 40)
        Button6.TabIndex = 10
        Button6.Text = "Settings"
        Button6.UseVisualStyleBackColor = True
        ' 
        ' Button7
        ' 
        Button7.Location = New Point(195, 55)
        Button7.Name = "Button7"
        Button7.Size = New Size(160, 40)
        Button7.TabIndex = 11
        Button7.Text = "Non Vaulted scanning"
        Button7.UseVisualStyleBackColor = True
        ' 
        ' Button8
        ' 
        Button8.Location = New Point(195, 145)
        Button8.Name = "Button8"
        Button8.Size = New Size(160, 40)
        Button8.TabIndex = 12
        Button8.Text = "Guide/Disclaimer"
        Button8.UseVisualStyleBackColor = True
        ' 
        ' CC_Form01
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(366, 244)
        Controls.Add(Button8)
        Controls.Add(Button7)
        Controls.Add(Button6)
        Controls.Add(Label2)
        Controls.Add(Button4)
        Controls.Add(Button5)
        Controls.Add(TextBox1)
        Controls.Add(Label1)
        Controls.Add(PictureBox1)
        Controls.Add(Button3)
        Controls.Add(Button2)
        Controls.Add(Button1)
        FormBorderStyle = FormBorderStyle.FixedSingle
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        Name = "CC_Form01"
        Text = "BelneLor v1.02"
        CType(PictureBox1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

End Class
