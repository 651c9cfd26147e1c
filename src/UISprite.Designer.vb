<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UISprite
    Inherits UI

    'UserControl overrides dispose to clean up the component list.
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

    'Required by Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.NumericTextBox1 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.NumericTextBox2 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.NumericTextBox5 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.NumericTextBox4 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.NumericTextBox3 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.FixedPanel1 = New DalnoZo.Radical.P3DEditor.ImagePreview
        Me.Button2 = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Location = New System.Drawing.Point(67, 80)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(319, 20)
        Me.TextBox1.TabIndex = 2
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.NumericTextBox1)
        Me.GroupBox1.Controls.Add(Me.NumericTextBox2)
        Me.GroupBox1.Location = New System.Drawing.Point(67, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(319, 71)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Native"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Height:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Width:"
        '
        'NumericTextBox1
        '
        Me.NumericTextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox1.Location = New System.Drawing.Point(53, 19)
        Me.NumericTextBox1.Name = "NumericTextBox1"
        Me.NumericTextBox1.Size = New System.Drawing.Size(260, 20)
        Me.NumericTextBox1.TabIndex = 0
        Me.NumericTextBox1.Text = "0"
        Me.NumericTextBox1.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.UInt32
        Me.NumericTextBox1.Value = 0
        '
        'NumericTextBox2
        '
        Me.NumericTextBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox2.Location = New System.Drawing.Point(53, 45)
        Me.NumericTextBox2.Name = "NumericTextBox2"
        Me.NumericTextBox2.Size = New System.Drawing.Size(260, 20)
        Me.NumericTextBox2.TabIndex = 1
        Me.NumericTextBox2.Text = "0"
        Me.NumericTextBox2.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.UInt32
        Me.NumericTextBox2.Value = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(20, 135)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Height:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(23, 109)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(38, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Width:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 161)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(58, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Blit Border:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(17, 83)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(44, 13)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "Shader:"
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(67, 396)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 10
        Me.Button1.Text = "Import"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'NumericTextBox5
        '
        Me.NumericTextBox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox5.Location = New System.Drawing.Point(67, 158)
        Me.NumericTextBox5.Name = "NumericTextBox5"
        Me.NumericTextBox5.Size = New System.Drawing.Size(319, 20)
        Me.NumericTextBox5.TabIndex = 6
        Me.NumericTextBox5.Text = "0"
        Me.NumericTextBox5.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.UInt32
        Me.NumericTextBox5.Value = 0
        '
        'NumericTextBox4
        '
        Me.NumericTextBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox4.Location = New System.Drawing.Point(67, 132)
        Me.NumericTextBox4.Name = "NumericTextBox4"
        Me.NumericTextBox4.ReadOnly = True
        Me.NumericTextBox4.Size = New System.Drawing.Size(319, 20)
        Me.NumericTextBox4.TabIndex = 5
        Me.NumericTextBox4.Text = "0"
        Me.NumericTextBox4.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.UInt32
        Me.NumericTextBox4.Value = 0
        '
        'NumericTextBox3
        '
        Me.NumericTextBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox3.Location = New System.Drawing.Point(67, 106)
        Me.NumericTextBox3.Name = "NumericTextBox3"
        Me.NumericTextBox3.ReadOnly = True
        Me.NumericTextBox3.Size = New System.Drawing.Size(319, 20)
        Me.NumericTextBox3.TabIndex = 3
        Me.NumericTextBox3.Text = "0"
        Me.NumericTextBox3.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.UInt32
        Me.NumericTextBox3.Value = 0
        '
        'FixedPanel1
        '
        Me.FixedPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FixedPanel1.AutoScroll = True
        Me.FixedPanel1.BackgroundImage = My.Resources.Resources.Grid
        Me.FixedPanel1.Cursor = System.Windows.Forms.Cursors.SizeAll
        Me.FixedPanel1.Image = Nothing
        Me.FixedPanel1.Location = New System.Drawing.Point(67, 184)
        Me.FixedPanel1.Name = "FixedPanel1"
        Me.FixedPanel1.Size = New System.Drawing.Size(319, 206)
        Me.FixedPanel1.TabIndex = 11
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button2.Location = New System.Drawing.Point(148, 396)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 12
        Me.Button2.Text = "Export"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'UISprite
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.FixedPanel1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.NumericTextBox5)
        Me.Controls.Add(Me.NumericTextBox4)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.NumericTextBox3)
        Me.Controls.Add(Me.TextBox1)
        Me.Name = "UISprite"
        Me.Size = New System.Drawing.Size(389, 422)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NumericTextBox1 As NumericTextBox
    Friend WithEvents NumericTextBox2 As NumericTextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents NumericTextBox3 As NumericTextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumericTextBox4 As NumericTextBox
    Friend WithEvents NumericTextBox5 As NumericTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents FixedPanel1 As ImagePreview
    Friend WithEvents Button2 As System.Windows.Forms.Button

End Class
