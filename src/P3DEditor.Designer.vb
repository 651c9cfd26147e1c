<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class P3DEditor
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
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(P3DEditor))
		Me.Panel1 = New System.Windows.Forms.Panel
		Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
		Me.TreeView1 = New System.Windows.Forms.TreeView
		Me.Button1 = New System.Windows.Forms.Button
		Me.Button2 = New System.Windows.Forms.Button
		Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.ImportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.BeforeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.OverToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.AfterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator
		Me.IntoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
		Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ThisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.OthersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator
		Me.ThisTypeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.OtherTypesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator
		Me.ChildrenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.RenameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
		Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.ChunkToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
		Me.ChildrenToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
		Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.BeforeToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
		Me.OverToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
		Me.AfterToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
		Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator
		Me.IntoToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
		Me.SplitContainer1.Panel1.SuspendLayout()
		Me.SplitContainer1.Panel2.SuspendLayout()
		Me.SplitContainer1.SuspendLayout()
		Me.ContextMenuStrip1.SuspendLayout()
		Me.SuspendLayout()
		'
		'Panel1
		'
		Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Panel1.Location = New System.Drawing.Point(0, 0)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(509, 400)
		Me.Panel1.TabIndex = 0
		'
		'SplitContainer1
		'
		Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
						Or System.Windows.Forms.AnchorStyles.Left) _
						Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
		Me.SplitContainer1.Location = New System.Drawing.Point(12, 12)
		Me.SplitContainer1.Name = "SplitContainer1"
		'
		'SplitContainer1.Panel1
		'
		Me.SplitContainer1.Panel1.Controls.Add(Me.TreeView1)
		'
		'SplitContainer1.Panel2
		'
		Me.SplitContainer1.Panel2.Controls.Add(Me.Panel1)
		Me.SplitContainer1.Size = New System.Drawing.Size(828, 400)
		Me.SplitContainer1.SplitterDistance = 315
		Me.SplitContainer1.TabIndex = 3
		'
		'TreeView1
		'
		Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TreeView1.FullRowSelect = True
		Me.TreeView1.HideSelection = False
		Me.TreeView1.HotTracking = True
		Me.TreeView1.Location = New System.Drawing.Point(0, 0)
		Me.TreeView1.Name = "TreeView1"
		Me.TreeView1.ShowLines = False
		Me.TreeView1.Size = New System.Drawing.Size(315, 400)
		Me.TreeView1.TabIndex = 0
		'
		'Button1
		'
		Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.Button1.Enabled = False
		Me.Button1.Location = New System.Drawing.Point(12, 421)
		Me.Button1.Name = "Button1"
		Me.Button1.Size = New System.Drawing.Size(75, 23)
		Me.Button1.TabIndex = 0
		Me.Button1.Text = "Save"
		Me.Button1.UseVisualStyleBackColor = True
		'
		'Button2
		'
		Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.Button2.Enabled = False
		Me.Button2.Location = New System.Drawing.Point(93, 421)
		Me.Button2.Name = "Button2"
		Me.Button2.Size = New System.Drawing.Size(75, 23)
		Me.Button2.TabIndex = 1
		Me.Button2.Text = "Restore"
		Me.Button2.UseVisualStyleBackColor = True
		'
		'ContextMenuStrip1
		'
		Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImportToolStripMenuItem, Me.ExportToolStripMenuItem, Me.ToolStripMenuItem1, Me.DeleteToolStripMenuItem, Me.RenameToolStripMenuItem, Me.ToolStripMenuItem2, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem})
		Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
		Me.ContextMenuStrip1.Size = New System.Drawing.Size(146, 148)
		'
		'ImportToolStripMenuItem
		'
		Me.ImportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BeforeToolStripMenuItem, Me.OverToolStripMenuItem, Me.AfterToolStripMenuItem, Me.ToolStripMenuItem3, Me.IntoToolStripMenuItem})
		Me.ImportToolStripMenuItem.Name = "ImportToolStripMenuItem"
		Me.ImportToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
		Me.ImportToolStripMenuItem.Text = "Import..."
		'
		'BeforeToolStripMenuItem
		'
		Me.BeforeToolStripMenuItem.Name = "BeforeToolStripMenuItem"
		Me.BeforeToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
		Me.BeforeToolStripMenuItem.Text = "Before..."
		'
		'OverToolStripMenuItem
		'
		Me.OverToolStripMenuItem.Name = "OverToolStripMenuItem"
		Me.OverToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
		Me.OverToolStripMenuItem.Text = "Over..."
		'
		'AfterToolStripMenuItem
		'
		Me.AfterToolStripMenuItem.Name = "AfterToolStripMenuItem"
		Me.AfterToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
		Me.AfterToolStripMenuItem.Text = "After..."
		'
		'ToolStripMenuItem3
		'
		Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
		Me.ToolStripMenuItem3.Size = New System.Drawing.Size(114, 6)
		'
		'IntoToolStripMenuItem
		'
		Me.IntoToolStripMenuItem.Name = "IntoToolStripMenuItem"
		Me.IntoToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
		Me.IntoToolStripMenuItem.Text = "Into..."
		'
		'ExportToolStripMenuItem
		'
		Me.ExportToolStripMenuItem.Name = "ExportToolStripMenuItem"
		Me.ExportToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
		Me.ExportToolStripMenuItem.Text = "Export..."
		'
		'ToolStripMenuItem1
		'
		Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
		Me.ToolStripMenuItem1.Size = New System.Drawing.Size(142, 6)
		'
		'DeleteToolStripMenuItem
		'
		Me.DeleteToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ThisToolStripMenuItem, Me.OthersToolStripMenuItem, Me.ToolStripMenuItem4, Me.ThisTypeToolStripMenuItem, Me.OtherTypesToolStripMenuItem, Me.ToolStripMenuItem5, Me.ChildrenToolStripMenuItem})
		Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
		Me.DeleteToolStripMenuItem.ShortcutKeyDisplayString = "Del"
		Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
		Me.DeleteToolStripMenuItem.Text = "Delete"
		'
		'ThisToolStripMenuItem
		'
		Me.ThisToolStripMenuItem.Name = "ThisToolStripMenuItem"
		Me.ThisToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
		Me.ThisToolStripMenuItem.Text = "This"
		'
		'OthersToolStripMenuItem
		'
		Me.OthersToolStripMenuItem.Name = "OthersToolStripMenuItem"
		Me.OthersToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
		Me.OthersToolStripMenuItem.Text = "Others"
		'
		'ToolStripMenuItem4
		'
		Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
		Me.ToolStripMenuItem4.Size = New System.Drawing.Size(135, 6)
		'
		'ThisTypeToolStripMenuItem
		'
		Me.ThisTypeToolStripMenuItem.Name = "ThisTypeToolStripMenuItem"
		Me.ThisTypeToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
		Me.ThisTypeToolStripMenuItem.Text = "This Type"
		'
		'OtherTypesToolStripMenuItem
		'
		Me.OtherTypesToolStripMenuItem.Name = "OtherTypesToolStripMenuItem"
		Me.OtherTypesToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
		Me.OtherTypesToolStripMenuItem.Text = "Other Types"
		'
		'ToolStripMenuItem5
		'
		Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
		Me.ToolStripMenuItem5.Size = New System.Drawing.Size(135, 6)
		'
		'ChildrenToolStripMenuItem
		'
		Me.ChildrenToolStripMenuItem.Name = "ChildrenToolStripMenuItem"
		Me.ChildrenToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
		Me.ChildrenToolStripMenuItem.Text = "Children"
		'
		'RenameToolStripMenuItem
		'
		Me.RenameToolStripMenuItem.Name = "RenameToolStripMenuItem"
		Me.RenameToolStripMenuItem.ShortcutKeyDisplayString = "F2"
		Me.RenameToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
		Me.RenameToolStripMenuItem.Text = "Rename..."
		'
		'ToolStripMenuItem2
		'
		Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
		Me.ToolStripMenuItem2.Size = New System.Drawing.Size(142, 6)
		'
		'CopyToolStripMenuItem
		'
		Me.CopyToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ChunkToolStripMenuItem1, Me.ChildrenToolStripMenuItem1})
		Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
		Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
		Me.CopyToolStripMenuItem.Text = "Copy"
		'
		'ChunkToolStripMenuItem1
		'
		Me.ChunkToolStripMenuItem1.Name = "ChunkToolStripMenuItem1"
		Me.ChunkToolStripMenuItem1.ShortcutKeyDisplayString = "Ctrl+C"
		Me.ChunkToolStripMenuItem1.Size = New System.Drawing.Size(151, 22)
		Me.ChunkToolStripMenuItem1.Text = "Chunk"
		'
		'ChildrenToolStripMenuItem1
		'
		Me.ChildrenToolStripMenuItem1.Name = "ChildrenToolStripMenuItem1"
		Me.ChildrenToolStripMenuItem1.Size = New System.Drawing.Size(151, 22)
		Me.ChildrenToolStripMenuItem1.Text = "Children"
		'
		'PasteToolStripMenuItem
		'
		Me.PasteToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BeforeToolStripMenuItem1, Me.OverToolStripMenuItem1, Me.AfterToolStripMenuItem1, Me.ToolStripMenuItem6, Me.IntoToolStripMenuItem1})
		Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
		Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
		Me.PasteToolStripMenuItem.Text = "Paste..."
		'
		'BeforeToolStripMenuItem1
		'
		Me.BeforeToolStripMenuItem1.Name = "BeforeToolStripMenuItem1"
		Me.BeforeToolStripMenuItem1.ShortcutKeyDisplayString = "Ctrl+V"
		Me.BeforeToolStripMenuItem1.Size = New System.Drawing.Size(149, 22)
		Me.BeforeToolStripMenuItem1.Text = "Before"
		'
		'OverToolStripMenuItem1
		'
		Me.OverToolStripMenuItem1.Name = "OverToolStripMenuItem1"
		Me.OverToolStripMenuItem1.Size = New System.Drawing.Size(149, 22)
		Me.OverToolStripMenuItem1.Text = "Over"
		'
		'AfterToolStripMenuItem1
		'
		Me.AfterToolStripMenuItem1.Name = "AfterToolStripMenuItem1"
		Me.AfterToolStripMenuItem1.Size = New System.Drawing.Size(149, 22)
		Me.AfterToolStripMenuItem1.Text = "After"
		'
		'ToolStripMenuItem6
		'
		Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
		Me.ToolStripMenuItem6.Size = New System.Drawing.Size(146, 6)
		'
		'IntoToolStripMenuItem1
		'
		Me.IntoToolStripMenuItem1.Name = "IntoToolStripMenuItem1"
		Me.IntoToolStripMenuItem1.Size = New System.Drawing.Size(149, 22)
		Me.IntoToolStripMenuItem1.Text = "Into"
		'
		'P3DEditor
		'
		Me.AllowDrop = True
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(852, 456)
		Me.Controls.Add(Me.SplitContainer1)
		Me.Controls.Add(Me.Button1)
		Me.Controls.Add(Me.Button2)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "P3DEditor"
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
		Me.Text = "Meldara' P3D Editor"
		Me.SplitContainer1.Panel1.ResumeLayout(False)
		Me.SplitContainer1.Panel2.ResumeLayout(False)
		Me.SplitContainer1.ResumeLayout(False)
		Me.ContextMenuStrip1.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
	Friend WithEvents Button1 As System.Windows.Forms.Button
	Friend WithEvents Button2 As System.Windows.Forms.Button
	Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
	Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
	Friend WithEvents ExportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents RenameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ImportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents BeforeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents OverToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents AfterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents IntoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ThisToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents OthersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents ThisTypeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents OtherTypesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents ChildrenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents BeforeToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents OverToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents AfterToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents IntoToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ChunkToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ChildrenToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem

End Class
