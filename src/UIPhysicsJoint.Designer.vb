<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UIPhysicsJoint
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
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.NumericTextBox2 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.NumericTextBox1 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.NumericTextBox3 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.NumericTextBox4 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.NumericTextBox5 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.NumericTextBox6 = New DalnoZo.Radical.P3DEditor.NumericTextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(37, 58)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(50, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Stiffness:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(42, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(45, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Volume:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(51, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Index:"
        '
        'NumericTextBox2
        '
        Me.NumericTextBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox2.Location = New System.Drawing.Point(93, 29)
        Me.NumericTextBox2.Name = "NumericTextBox2"
        Me.NumericTextBox2.Size = New System.Drawing.Size(308, 20)
        Me.NumericTextBox2.TabIndex = 8
        Me.NumericTextBox2.Text = "0"
        Me.NumericTextBox2.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.[Single]
        Me.NumericTextBox2.Value = 0
        '
        'NumericTextBox1
        '
        Me.NumericTextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox1.Location = New System.Drawing.Point(93, 3)
        Me.NumericTextBox1.Name = "NumericTextBox1"
        Me.NumericTextBox1.Size = New System.Drawing.Size(308, 20)
        Me.NumericTextBox1.TabIndex = 7
        Me.NumericTextBox1.Text = "0"
        Me.NumericTextBox1.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.UInt32
        Me.NumericTextBox1.Value = 0
        '
        'NumericTextBox3
        '
        Me.NumericTextBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox3.Location = New System.Drawing.Point(93, 55)
        Me.NumericTextBox3.Name = "NumericTextBox3"
        Me.NumericTextBox3.Size = New System.Drawing.Size(308, 20)
        Me.NumericTextBox3.TabIndex = 12
        Me.NumericTextBox3.Text = "0"
        Me.NumericTextBox3.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.[Single]
        Me.NumericTextBox3.Value = 0
        '
        'NumericTextBox4
        '
        Me.NumericTextBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox4.Location = New System.Drawing.Point(93, 81)
        Me.NumericTextBox4.Name = "NumericTextBox4"
        Me.NumericTextBox4.Size = New System.Drawing.Size(308, 20)
        Me.NumericTextBox4.TabIndex = 13
        Me.NumericTextBox4.Text = "0"
        Me.NumericTextBox4.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.[Single]
        Me.NumericTextBox4.Value = 0
        '
        'NumericTextBox5
        '
        Me.NumericTextBox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox5.Location = New System.Drawing.Point(93, 107)
        Me.NumericTextBox5.Name = "NumericTextBox5"
        Me.NumericTextBox5.Size = New System.Drawing.Size(308, 20)
        Me.NumericTextBox5.TabIndex = 14
        Me.NumericTextBox5.Text = "0"
        Me.NumericTextBox5.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.[Single]
        Me.NumericTextBox5.Value = 0
        '
        'NumericTextBox6
        '
        Me.NumericTextBox6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericTextBox6.Location = New System.Drawing.Point(93, 133)
        Me.NumericTextBox6.Name = "NumericTextBox6"
        Me.NumericTextBox6.Size = New System.Drawing.Size(308, 20)
        Me.NumericTextBox6.TabIndex = 15
        Me.NumericTextBox6.Text = "0"
        Me.NumericTextBox6.Type = DalnoZo.Radical.P3DEditor.NumericTextBox.Types.UInt32
        Me.NumericTextBox6.Value = 0
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 84)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Maximum Angle:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 110)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(81, 13)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Minimum Angle:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(55, 136)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(32, 13)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "DOF:"
        '
        'UIPhysicsJoint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.NumericTextBox6)
        Me.Controls.Add(Me.NumericTextBox5)
        Me.Controls.Add(Me.NumericTextBox4)
        Me.Controls.Add(Me.NumericTextBox3)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NumericTextBox2)
        Me.Controls.Add(Me.NumericTextBox1)
        Me.Name = "UIPhysicsJoint"
        Me.Size = New System.Drawing.Size(404, 381)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumericTextBox2 As NumericTextBox
    Friend WithEvents NumericTextBox1 As NumericTextBox
    Friend WithEvents NumericTextBox3 As DalnoZo.Radical.P3DEditor.NumericTextBox
    Friend WithEvents NumericTextBox4 As DalnoZo.Radical.P3DEditor.NumericTextBox
    Friend WithEvents NumericTextBox5 As DalnoZo.Radical.P3DEditor.NumericTextBox
    Friend WithEvents NumericTextBox6 As DalnoZo.Radical.P3DEditor.NumericTextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label

End Class
