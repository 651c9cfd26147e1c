<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UIOldScenegraphTransform
    Inherits DalnoZo.Radical.P3DEditor.UI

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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.NumericTextBox1 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.NumericTextBox2 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.NumericTextBox3 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.NumericTextBox4 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.NumericTextBox5 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.NumericTextBox6 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'NumericTextBox1
        '
        Me.NumericTextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox1.Location = New System.Drawing.Point(29, 19)
        Me.NumericTextBox1.Name = "NumericTextBox1"
        Me.NumericTextBox1.Size = New System.Drawing.Size(374, 20)
        Me.NumericTextBox1.TabIndex = 0
        Me.NumericTextBox1.Text = "0"
        Me.NumericTextBox1.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.[Single]
        Me.NumericTextBox1.Value = 0
        '
        'NumericTextBox2
        '
        Me.NumericTextBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox2.Location = New System.Drawing.Point(29, 45)
        Me.NumericTextBox2.Name = "NumericTextBox2"
        Me.NumericTextBox2.Size = New System.Drawing.Size(374, 20)
        Me.NumericTextBox2.TabIndex = 1
        Me.NumericTextBox2.Text = "0"
        Me.NumericTextBox2.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.[Single]
        Me.NumericTextBox2.Value = 0
        '
        'NumericTextBox3
        '
        Me.NumericTextBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox3.Location = New System.Drawing.Point(29, 71)
        Me.NumericTextBox3.Name = "NumericTextBox3"
        Me.NumericTextBox3.Size = New System.Drawing.Size(374, 20)
        Me.NumericTextBox3.TabIndex = 2
        Me.NumericTextBox3.Text = "0"
        Me.NumericTextBox3.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.[Single]
        Me.NumericTextBox3.Value = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(17, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "X:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(17, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Y:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 74)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(17, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Z:"
        '
        'NumericTextBox4
        '
        Me.NumericTextBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox4.Location = New System.Drawing.Point(29, 19)
        Me.NumericTextBox4.Name = "NumericTextBox4"
        Me.NumericTextBox4.Size = New System.Drawing.Size(374, 20)
        Me.NumericTextBox4.TabIndex = 6
        Me.NumericTextBox4.Text = "0"
        Me.NumericTextBox4.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.[Single]
        Me.NumericTextBox4.Value = 0
        '
        'NumericTextBox5
        '
        Me.NumericTextBox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox5.Location = New System.Drawing.Point(29, 45)
        Me.NumericTextBox5.Name = "NumericTextBox5"
        Me.NumericTextBox5.Size = New System.Drawing.Size(374, 20)
        Me.NumericTextBox5.TabIndex = 7
        Me.NumericTextBox5.Text = "0"
        Me.NumericTextBox5.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.[Single]
        Me.NumericTextBox5.Value = 0
        '
        'NumericTextBox6
        '
        Me.NumericTextBox6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox6.Location = New System.Drawing.Point(29, 71)
        Me.NumericTextBox6.Name = "NumericTextBox6"
        Me.NumericTextBox6.Size = New System.Drawing.Size(374, 20)
        Me.NumericTextBox6.TabIndex = 8
        Me.NumericTextBox6.Text = "0"
        Me.NumericTextBox6.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.[Single]
        Me.NumericTextBox6.Value = 0
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 74)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(17, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Z:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(17, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Y:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 22)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(17, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "X:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.NumericTextBox1)
        Me.GroupBox1.Controls.Add(Me.NumericTextBox2)
        Me.GroupBox1.Controls.Add(Me.NumericTextBox3)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(409, 97)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Position"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.NumericTextBox4)
        Me.GroupBox2.Controls.Add(Me.NumericTextBox5)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.NumericTextBox6)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Location = New System.Drawing.Point(3, 106)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(409, 97)
        Me.GroupBox2.TabIndex = 13
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Rotation"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(3, 209)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(79, 23)
        Me.Button1.TabIndex = 15
        Me.Button1.Text = "From Game"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'UIOldScenegraphTransform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "UIOldScenegraphTransform"
        Me.Size = New System.Drawing.Size(415, 299)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NumericTextBox1 As DalnoZo.Radical.P3DEditor.NumericTextBox
    Friend WithEvents NumericTextBox2 As DalnoZo.Radical.P3DEditor.NumericTextBox
    Friend WithEvents NumericTextBox3 As DalnoZo.Radical.P3DEditor.NumericTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents NumericTextBox4 As DalnoZo.Radical.P3DEditor.NumericTextBox
    Friend WithEvents NumericTextBox5 As DalnoZo.Radical.P3DEditor.NumericTextBox
    Friend WithEvents NumericTextBox6 As DalnoZo.Radical.P3DEditor.NumericTextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Button1 As System.Windows.Forms.Button

End Class
