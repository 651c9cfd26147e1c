' Runs a tree editor for Pure3D chunk files. A file is parsed into a Chunk tree, and each chunk
' gets a TreeNode: the node's Tag holds the chunk and the chunk's Tag holds the node. Edits go
' through AddChunk, RemoveChunk and ReplaceChunk, which keep the chunk lists and the tree in step.
' When a node is selected, UpdateUI first writes the previous panel's edits back with ApplyChunk,
' then shows an editor control picked by chunk identifier. Copy and paste pass serialized chunks
' through the clipboard as an array of byte arrays.
Imports DalnoZo.Radical
Imports DalnoZo
Imports P3D

Friend Class P3DEditor
	''' <summary>
	''' Root chunk of the open file, or Nothing before the first successful load.
	''' </summary>
	Private StoredLoadedFile As Chunk = Nothing
	''' <summary>
	''' Tree node of the root chunk. ReplaceChunk reads its selected and expanded state before
	''' rebuilding the tree.
	''' </summary>
	Private LoadedNode As TreeNode
	Private StoredLoadedFileName As String = ""
	''' <summary>
	''' Maps a chunk identifier to the editor control type that UpdateUI creates for chunks of that
	''' kind. It is filled by SetUI in the Load handler.
	''' </summary>
	Private UIs As Dictionary(Of P3D.Chunk._Identifier, Type) = New Dictionary(Of Chunk._Identifier, Type)
	Private DefaultUI As Type = Nothing
	''' <summary>
	''' The single editor control shown in Panel1, reused while the selected chunks need the same
	''' control type.
	''' </summary>
	Private StoredActiveUI As UI = Nothing

#Region "API"
	Public Sub SetDefaultUI(ByVal Wrapper As Type)
		DefaultUI = Wrapper
	End Sub
	Public Function GetDefaultUI() As Type
		Return DefaultUI
	End Function
	''' <summary>
	''' Builds the tree label from the chunk's name, when it is a NamedChunk, and its type name plus
	''' hex identifier. For example, an unnamed chunk with no known type name and identifier value
	''' &amp;H1234 gives "(Data (0x1234))". A named one gives the quoted name followed by that
	''' bracketed part.
	''' </summary>
	Public Function GetDisplayName(ByVal Chunk As Chunk) As String
		Dim ChunkName As String
		If GetType(NamedChunk).IsAssignableFrom(Chunk.GetType) Then
			ChunkName = CType(Chunk, NamedChunk).Name
		Else
			ChunkName = Nothing
		End If

		Dim TypeName As String = GetChunkTypeName(Chunk.Identifier)
		If TypeName Is Nothing Then TypeName = "Data"
		TypeName &= " (0x" & Hex(Chunk.Identifier) & ")"

		If Not ChunkName Is Nothing Then
			Return """" & ChunkName & """ (" & TypeName & ")"
		Else
			Return "(" & TypeName & ")"
		End If
	End Function
	''' <summary>
	''' Returns the node cached in Chunk.Tag. If there is none, it builds one only when Create is
	''' True, recursing so the whole subtree gets nodes and cached tags. Callers pass False to ask
	''' "is this chunk shown?" without creating anything; they get Nothing for a chunk that has no
	''' node yet.
	''' </summary>
	Private Function GetChunkNode(ByVal Chunk As Chunk, Optional ByVal Create As Boolean = True) As TreeNode
		If Not Chunk.Tag Is Nothing Then
			Return Chunk.Tag
		ElseIf Create Then
			Dim Node As New TreeNode(GetDisplayName(Chunk))
			Node.Tag = Chunk

			Dim Index As Integer
			Dim Nodes As New List(Of TreeNode)
			For Index = 0 To Chunk.Children.Count - 1
				Nodes.Add(GetChunkNode(Chunk.Children(Index)))
			Next
			Node.Nodes.AddRange(Nodes.ToArray)

			Chunk.Tag = Node
			Return Node
		Else
			Return Nothing
		End If
	End Function
	''' <summary>
	''' Removes the chunk from its parent's Children and the node from the tree together. A root
	''' node has no parent, so it is refused and False is returned.
	''' </summary>
	Private Function RemoveChunk(ByVal Node As TreeNode) As Boolean
		If Not Node.Parent Is Nothing Then
			Dim Chunk As Chunk = Node.Tag
			Dim Parent As Chunk = Node.Parent.Tag

			Parent.Children.Remove(Chunk)
			Node.Remove()

			Return True
		Else
			Return False
		End If
	End Function
	''' <summary>
	''' Converts the Boolean result with CInt, so this returns -1 when a chunk was removed and 0
	''' when it has no node or is the root.
	''' </summary>
	Public Function RemoveChunk(ByVal Chunk As Chunk) As Integer
		Dim Node As TreeNode = GetChunkNode(Chunk, False)
		If Not Node Is Nothing Then
			Return CInt(RemoveChunk(Node))
		Else
			Return 0
		End If
	End Function
	''' <summary>
	''' Selecting the node raises AfterSelect, which loads the chunk into the editor panel.
	''' </summary>
	Public Function SelectChunk(ByVal Chunk As Chunk) As Boolean
		Dim Node As TreeNode = GetChunkNode(Chunk, False)
		If Not Node Is Nothing Then
			TreeView1.SelectedNode = Node
			Return True
		Else
			Return False
		End If
	End Function
	Public Function GetChunkParent(ByVal Chunk As Chunk) As Chunk
		Dim Node As TreeNode = GetChunkNode(Chunk, False)
		If Not Node Is Nothing Then
			Node = Node.Parent
			If Not Node Is Nothing Then
				Return Node.Tag
			End If
		End If
		Return Nothing
	End Function
	Public ReadOnly Property LoadedFile() As Chunk
		Get
			Return StoredLoadedFile
		End Get
	End Property
	Public ReadOnly Property LoadedFileName() As String
		Get
			Return StoredLoadedFileName
		End Get
	End Property
	''' <summary>
	''' The file is parsed into a local first, so a failed read only shows the message and leaves
	''' the current file, tree and panel as they were.
	''' </summary>
	Public Sub LoadFile(ByVal Path As String)
		Dim NewFile As P3D.Chunk
		Try
			Using Stream As New IO.FileStream(Path, IO.FileMode.Open, IO.FileAccess.Read)
				NewFile = P3D.LoadFile(Stream)
			End Using
		Catch ex As Exception
			TaskMessage.Show(Me, TaskMessage.TaskMessageIcon.Error, TaskMessage.TaskMessageButtons.OK, "Failed to load file. " & ex.Message, Nothing, False, False)
			Exit Sub
		End Try

		' UnloadUI writes any pending panel edits into the old chunk before its control is
		' disposed. The context menu is closed because its items act on nodes that are about to be
		' cleared.
		UnloadUI()
		ContextMenuStrip1.Close()

		' Mono's TreeView keeps reporting a removed node as selected, so the selection is dropped first.
		TreeView1.SelectedNode = Nothing
		TreeView1.Nodes.Clear()
		StoredLoadedFile = NewFile

		' Builds nodes for the whole new tree through the chunk Tag cache. Only the root is
		' expanded at first.
		LoadedNode = GetChunkNode(LoadedFile)
		If Not LoadedNode Is Nothing Then
			TreeView1.Nodes.Add(LoadedNode)
			LoadedNode.Expand()
		End If

		UpdateUI()

		StoredLoadedFileName = Path
		' The title is reset before AppendVersion, because AppendVersion appends to the current
		' text.
		Me.Text = My.Computer.FileSystem.GetName(StoredLoadedFileName) & " - Meldara' P3D Editor"
		AppendVersion()
		Button1.Enabled = True
		Button2.Enabled = True
	End Sub
	''' <summary>
	''' Only the first dropped path is opened. The load happens only if PromptSave allows it.
	''' </summary>
	Private Sub Form3_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
		If e.Data.GetDataPresent("FileDrop") Then
			If PromptSave() Then
				LoadFile(e.Data.GetData("FileDrop")(0))
			End If
		End If
	End Sub
	Private Sub Form3_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
		If e.Data.GetDataPresent("FileDrop") Then
			e.Effect = DragDropEffects.Move
		Else
			e.Effect = DragDropEffects.None
		End If
	End Sub
	Public ReadOnly Property ActiveUI() As UI
		Get
			Return StoredActiveUI
		End Get
	End Property
	''' <summary>
	''' Like the first half of UpdateUI, but it never creates a new control, leaving the panel
	''' empty.
	''' </summary>
	Private Sub UnloadUI()
		If Not ActiveUI Is Nothing Then
			ApplyChunk()
			UnloadChunk()

			Panel1.Controls.Remove(ActiveUI)
			ActiveUI.Dispose()
			StoredActiveUI = Nothing
		End If
	End Sub
	''' <summary>
	''' The outgoing chunk's edits are applied and unloaded before the new selection is read. With
	''' no selection, UI stays Nothing and the current control is disposed.
	''' </summary>
	Private Sub UpdateUI()
		ApplyChunk()
		UnloadChunk()

		Dim Node As TreeNode = TreeView1.SelectedNode
		Dim UI As Type = Nothing
		Dim Chunk As Chunk = Nothing
		If Not Node Is Nothing Then
			Chunk = Node.Tag
			UI = GetUI(Chunk.Identifier)
		End If

		' A control of the same type is kept and just given the new chunk. Otherwise it is
		' replaced by a new instance made through the parameterless constructor. A registered type
		' without one leaves the panel empty.
		If ActiveUI Is Nothing OrElse ActiveUI.GetType IsNot UI Then
			If Not ActiveUI Is Nothing Then
				Panel1.Controls.Remove(ActiveUI)
				ActiveUI.Dispose()
				StoredActiveUI = Nothing
			End If
			If Not UI Is Nothing Then
				Dim Constructor As Reflection.ConstructorInfo = UI.GetConstructor(New System.Type() {})
				If Not Constructor Is Nothing Then
					StoredActiveUI = Constructor.Invoke(New Object() {})
					Panel1.Controls.Add(ActiveUI)
					ActiveUI.Dock = DockStyle.Fill
				End If
			End If
		End If

		If Not ActiveUI Is Nothing AndAlso Not Chunk Is Nothing Then
			ActiveUI.LoadChunk(Chunk)
		End If
	End Sub
	Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
		UpdateUI()
	End Sub
	''' <summary>
	''' A negative Index counts from the end. -1 becomes Children.Count, which appends; -2 inserts
	''' before the last child. The same index is used for the tree node and the Children list, so
	''' both stay aligned. If the parent has no node, only the chunk list changes.
	''' </summary>
	Public Sub AddChunk(ByVal Parent As Chunk, ByVal Child As Chunk, Optional ByVal Index As Integer = -1, Optional ByVal Selected As Boolean = False, Optional ByVal Expanded As Boolean = False)
		If Index < 0 Then Index += Parent.Children.Count + 1

		Dim ParentNode As TreeNode = GetChunkNode(Parent, False)
		If Not ParentNode Is Nothing Then
			Dim Node As TreeNode = GetChunkNode(Child)
			ParentNode.Nodes.Insert(Index, Node)

			If Selected Then TreeView1.SelectedNode = Node
			If Expanded Then Node.Expand()
		End If

		Parent.Children.Insert(Index, Child)
		Child.ParentChunk = Parent
	End Sub
	Public Sub ReloadChildren(ByVal Parent As Chunk)
		Dim ParentNode As TreeNode = GetChunkNode(Parent, False)
		If Not ParentNode Is Nothing Then
			Dim Index As Integer = 0
			ParentNode.Nodes.Clear()

			Dim Nodes As New List(Of TreeNode)
			While Index < Parent.Children.Count
				Nodes.Add(GetChunkNode(Parent.Children(Index)))
				Index += 1
			End While
			ParentNode.Nodes.AddRange(Nodes.ToArray)
		End If
	End Sub
	''' <summary>
	''' Replacing the root rebuilds the whole tree. The old selected and expanded state is captured
	''' first, and the tree is cleared before UpdateUI, which disposes the panel control since
	''' nothing is selected. Re-selecting the new root afterwards raises AfterSelect, which loads
	''' it.
	''' </summary>
	Public Function ReplaceChunk(ByVal OldChunk As Chunk, ByVal NewChunk As Chunk) As Boolean
		If OldChunk Is LoadedFile Then
			Dim IsSelected As Boolean = LoadedNode.IsSelected, IsExpanded As Boolean = LoadedNode.IsExpanded
			StoredLoadedFile = NewChunk
			LoadedNode = GetChunkNode(NewChunk)

			TreeView1.SelectedNode = Nothing
			TreeView1.Nodes.Clear()

			UpdateUI()

			TreeView1.Nodes.Add(LoadedNode)
			If IsSelected Then TreeView1.SelectedNode = LoadedNode
			If IsExpanded Then LoadedNode.Expand()

			Return True
		Else
			Dim OldNode As TreeNode = GetChunkNode(OldChunk, False)
			If Not OldNode Is Nothing Then
				' The position is read before RemoveChunk detaches the node, so AddChunk puts the
				' new chunk back in the same slot.
				Dim Index As Integer = OldNode.Index
				Dim Parent As Chunk = OldNode.Parent.Tag
				Dim IsSelected As Boolean = OldNode.IsSelected, IsExpanded As Boolean = OldNode.IsExpanded

				If RemoveChunk(OldNode) Then
					AddChunk(Parent, NewChunk, Index, IsSelected, IsExpanded)
					Return True
				End If
			End If
			Return False
		End If
	End Function
	Private Sub TreeView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeView1.KeyDown
		If TreeView1.SelectedNode Is Nothing Then Exit Sub
		If e.KeyCode = Keys.Delete Then
			' Delete on the root does nothing, because RemoveChunk refuses nodes without a parent.
			RemoveChunk(TreeView1.SelectedNode.Tag)

			e.SuppressKeyPress = True
		ElseIf e.KeyCode = Keys.C And e.Control Then
			CopyChunk(TreeView1.SelectedNode.Tag)

			e.SuppressKeyPress = True
		ElseIf e.KeyCode = Keys.V And e.Control Then
			' Each chunk from the clipboard is inserted at the selected node's index. Each
			' insertion pushes the selected node down one, so several pasted chunks keep their
			' order in front of it. When the root is selected, they are appended into it instead.
			Dim Chunk As Chunk = TreeView1.SelectedNode.Tag
			If My.Computer.Clipboard.ContainsData("Pure3DChunk") Then
				Dim Data As Byte()() = My.Computer.Clipboard.GetData("Pure3DChunk")
				Dim Index As Integer

				Dim DataStore As IO.MemoryStream
				Dim NewChunk As Chunk
				For Index = 0 To Data.Length - 1
					DataStore = New IO.MemoryStream(Data(Index))
					NewChunk = LoadSubChunk(Nothing, DataStore)
					If TreeView1.SelectedNode.Parent Is Nothing Then
						AddChunk(TreeView1.SelectedNode.Tag, NewChunk)
					Else
						AddChunk(TreeView1.SelectedNode.Parent.Tag, NewChunk, TreeView1.SelectedNode.Index)
					End If
					DataStore.Close()
					DataStore.Dispose()
				Next
			End If
			e.SuppressKeyPress = True
		ElseIf e.KeyCode = Keys.F2 Then
			Dim Chunk As Chunk = TreeView1.SelectedNode.Tag
			If GetType(NamedChunk).IsAssignableFrom(Chunk.GetType) Then
				RenameChunk(TreeView1.SelectedNode.Tag)
			End If
			e.SuppressKeyPress = True
		End If
	End Sub
#End Region
#Region "GUI: Button1"
	''' <summary>
	''' Pending panel edits are applied first so they are written out. When an existing file is not
	''' backed up by BackupFile, its attributes are reset to Normal before FileMode.Create truncates
	''' and rewrites it.
	''' </summary>
	Public Sub Save()
		If Not LoadedFile Is Nothing Then
			ApplyChunk()

			If IO.File.Exists(LoadedFileName) AndAlso Not BackupFile(LoadedFileName, True) Then
				SetAttr(LoadedFileName, FileAttribute.Normal)
			End If

			Using Stream As New IO.FileStream(LoadedFileName, IO.FileMode.Create)
				LoadedFile.Write(Stream)
			End Using
		End If
	End Sub
	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
		Save()
	End Sub
#End Region
#Region "GUI: Button2"
	''' <summary>
	''' Reloads from the ".bak" file when one exists next to the loaded file, otherwise from the
	''' file itself. The result replaces the root through ReplaceChunk.
	''' </summary>
	Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
		If Not LoadedFile Is Nothing Then
			Dim FileName As String = LoadedFileName
			If IO.File.Exists(FileName & ".bak") Then FileName &= ".bak"
			If IO.File.Exists(FileName) Then
				Using Stream As New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read)
					Dim NewFile As Chunk = LoadSubChunk(Nothing, Stream)
					ReplaceChunk(LoadedFile, NewFile)
				End Using
			End If
		End If
	End Sub
#End Region
#Region "GUI: TreeView1"
	''' <summary>
	''' The edit is always cancelled so the tree never keeps the raw typed text. A non-null label
	''' becomes the chunk name, and the node text is rebuilt with the full display format. LabelEdit
	''' is switched off again so only RenameChunk can start an edit.
	''' </summary>
	Private Sub LoadedView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles TreeView1.AfterLabelEdit
		TreeView1.LabelEdit = False
		e.CancelEdit = True

		Dim Chunk As Chunk = e.Node.Tag
		If Not e.Label Is Nothing Then CType(Chunk, NamedChunk).Name = e.Label
		e.Node.Text = GetDisplayName(Chunk)
	End Sub
	Private Sub ExportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportToolStripMenuItem.Click
		Dim Node As TreeNode = TreeView1.SelectedNode
		If Not Node Is Nothing Then
			Dim Chunk As Chunk = Node.Tag
			Dim Dialog As New SaveFileDialog
			Dialog.Filter = "Pure3D Files (*.p3d)|*.p3d"
			If GetType(NamedChunk).IsAssignableFrom(Chunk.GetType) Then Dialog.FileName = FilterFileName(CType(Chunk, NamedChunk).Name, True)
			Dialog.DefaultExt = "p3d"
			If Dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
				Using Stream As New IO.FileStream(Dialog.FileName, IO.FileMode.Create)
					Chunk.Write(Stream)
				End Using
			End If
		End If
	End Sub
	''' <summary>
	''' Shows only the bare name while editing, so the edit box does not contain the quotes and type
	''' suffix from GetDisplayName. Always returns True.
	''' </summary>
	Private Function RenameChunk(ByVal Node As TreeNode) As Boolean
		Dim Chunk As Chunk = Node.Tag
		Node.Text = CType(Chunk, NamedChunk).Name
		TreeView1.LabelEdit = True
		Node.BeginEdit()
		Return True
	End Function
	''' <summary>
	''' Uses CInt like RemoveChunk: -1 when an edit started, 0 when the chunk has no node.
	''' </summary>
	Public Function RenameChunk(ByVal Chunk As Chunk) As Integer
		Dim Node As TreeNode = GetChunkNode(Chunk, False)
		If Not Node Is Nothing Then
			Return CInt(RenameChunk(Node))
		Else
			Return 0
		End If
	End Function
	Private Sub RenameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RenameToolStripMenuItem.Click
		RenameChunk(TreeView1.SelectedNode)
	End Sub
	''' <summary>
	''' One handler serves the four import items. Before inserts at the node's index and After at
	''' index + 1, so these two need a parent and are disabled for the root in ShowRightClickMenu.
	''' Over replaces the node; Into appends to its children.
	''' </summary>
	Private Sub BeforeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeforeToolStripMenuItem.Click, OverToolStripMenuItem.Click, IntoToolStripMenuItem.Click, AfterToolStripMenuItem.Click
		Dim Node As TreeNode = TreeView1.SelectedNode
		If Not Node Is Nothing Then
			Dim Chunk As Chunk = Node.Tag
			Dim Dialog As New OpenFileDialog
			Dialog.Filter = "Pure3D Files (*.p3d)|*.p3d"
			If GetType(NamedChunk).IsAssignableFrom(Chunk.GetType) Then Dialog.FileName = FilterFileName(CType(Chunk, NamedChunk).Name, True)
			Dialog.DefaultExt = "p3d"

			If Dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
				Using Stream As New IO.FileStream(Dialog.FileName, IO.FileMode.Open, IO.FileAccess.Read)
					Dim ChildChunk As Chunk = LoadSubChunk(Nothing, Stream)

					If sender Is BeforeToolStripMenuItem OrElse sender Is AfterToolStripMenuItem Then
						AddChunk(Node.Parent.Tag, ChildChunk, Node.Index + If(sender Is AfterToolStripMenuItem, 1, 0))
					ElseIf sender Is OverToolStripMenuItem Then
						ReplaceChunk(Node.Tag, ChildChunk)
					ElseIf sender Is IntoToolStripMenuItem Then
						AddChunk(Node.Tag, ChildChunk)
					End If
				End Using
			End If
		End If
	End Sub
	Private Sub ThisToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ThisToolStripMenuItem.Click
		RemoveChunk(TreeView1.SelectedNode)
	End Sub
	''' <summary>
	''' The index moves on only when a node is kept, because each removal shifts the later nodes
	''' down. For [A, B(selected), C], A goes at 0, B is skipped at 0, and C is then removed at 1.
	''' </summary>
	Private Sub OthersToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OthersToolStripMenuItem.Click
		Dim CurNode As TreeNode = TreeView1.SelectedNode
		Dim ParentNode As TreeNode = CurNode.Parent
		Dim Index As Integer = 0
		While Index < ParentNode.Nodes.Count
			If ParentNode.Nodes(Index) IsNot CurNode Then
				RemoveChunk(ParentNode.Nodes(Index))
			Else
				Index += 1
			End If
		End While
	End Sub
	''' <summary>
	''' Uses the same index-stepping loop as removing the others. The selected node has the matching
	''' type, so it is removed too.
	''' </summary>
	Private Sub ThisTypeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ThisTypeToolStripMenuItem.Click
		Dim ChunkType As Chunk._Identifier = CType(TreeView1.SelectedNode.Tag, Chunk).Identifier
		Dim ParentNode As TreeNode = TreeView1.SelectedNode.Parent
		Dim Index As Integer = 0
		While Index < ParentNode.Nodes.Count
			Dim Chunk As Chunk = ParentNode.Nodes(Index).Tag
			If Chunk.Identifier = ChunkType Then
				RemoveChunk(ParentNode.Nodes(Index))
			Else
				Index += 1
			End If
		End While
	End Sub
	Private Sub OtherTypesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OtherTypesToolStripMenuItem.Click
		Dim ChunkType As Chunk._Identifier = CType(TreeView1.SelectedNode.Tag, Chunk).Identifier
		Dim ParentNode As TreeNode = TreeView1.SelectedNode.Parent
		Dim Index As Integer = 0
		While Index < ParentNode.Nodes.Count
			Dim Chunk As Chunk = ParentNode.Nodes(Index).Tag
			If Chunk.Identifier <> ChunkType Then
				RemoveChunk(ParentNode.Nodes(Index))
			Else
				Index += 1
			End If
		End While
	End Sub
	''' <summary>
	''' Removes the first child until none are left, avoiding index shifts.
	''' </summary>
	Private Sub ChildrenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChildrenToolStripMenuItem.Click
		Dim ParentNode As TreeNode = TreeView1.SelectedNode
		While ParentNode.Nodes.Count > 0
			RemoveChunk(ParentNode.Nodes(0))
		End While
	End Sub
	''' <summary>
	''' Over replaces the node with the first clipboard chunk and inserts the rest after it. The
	''' menu disables Over on the root when the clipboard holds more than one chunk. Before keeps
	''' Node fixed at insert index + 0, so each chunk lands in front of it in order. Into appends
	''' each chunk at the end.
	''' </summary>
	Private Sub BeforeToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeforeToolStripMenuItem1.Click, OverToolStripMenuItem1.Click, IntoToolStripMenuItem1.Click, AfterToolStripMenuItem1.Click
		Dim Node As TreeNode = TreeView1.SelectedNode
		If Not Node Is Nothing Then
			Dim Chunk As Chunk = Node.Tag

			If My.Computer.Clipboard.ContainsData("Pure3DChunk") Then
				Dim Data As Byte()() = My.Computer.Clipboard.GetData("Pure3DChunk")
				For Index As Integer = 0 To Data.Length - 1
					Dim DataStore As New IO.MemoryStream(Data(Index))
					Dim NewChunk As Chunk = LoadSubChunk(Nothing, DataStore)

					If sender Is BeforeToolStripMenuItem1 OrElse sender Is AfterToolStripMenuItem1 OrElse (sender Is OverToolStripMenuItem1 AndAlso Index > 0) Then
						AddChunk(Node.Parent.Tag, NewChunk, Node.Index + If(sender Is BeforeToolStripMenuItem1, 0, 1))
					ElseIf sender Is OverToolStripMenuItem1 Then
						ReplaceChunk(Node.Tag, NewChunk)
					ElseIf sender Is IntoToolStripMenuItem1 Then
						AddChunk(Node.Tag, NewChunk)
					End If
					' After and Over go on after the chunk just pasted, so the chunks keep their order.
					If sender Is AfterToolStripMenuItem1 OrElse sender Is OverToolStripMenuItem1 Then Node = GetChunkNode(NewChunk, False)

					DataStore.Close()
					DataStore.Dispose()
				Next
			End If
		End If
	End Sub
	Public Sub ApplyChunk()
		If Not ActiveUI Is Nothing Then
			ActiveUI.ApplyChunk()
		End If
	End Sub
	Private Sub UnloadChunk()
		If Not ActiveUI Is Nothing Then
			ActiveUI.UnloadChunk()
		End If
	End Sub
	''' <summary>
	''' Applies panel edits so the copy includes them. Stores a one-element array so pasting reads
	''' the same Byte()() shape as a children copy.
	''' </summary>
	Public Sub CopyChunk(ByVal Chunk As Chunk)
		ApplyChunk()

		Dim Stream As New System.IO.MemoryStream
		Chunk.Write(Stream)
		My.Computer.Clipboard.SetData("Pure3DChunk", New Byte()() {Stream.ToArray})
		Stream.Close()
		Stream.Dispose()
	End Sub
	Private Sub ChunkToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChunkToolStripMenuItem1.Click
		Dim Node As TreeNode = TreeView1.SelectedNode
		If Not Node Is Nothing Then
			CopyChunk(Node.Tag)
		End If
	End Sub
	''' <summary>
	''' Each child is serialized into its own array entry; pasting loads them one by one in this
	''' order.
	''' </summary>
	Private Sub ChildrenToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChildrenToolStripMenuItem1.Click
		Dim Node As TreeNode = TreeView1.SelectedNode
		If Not Node Is Nothing Then
			Dim NewData As List(Of Byte())
			Dim Chunk As Chunk = Node.Tag
			NewData = New List(Of Byte())
			For Index As Integer = 0 To Chunk.Children.Count - 1
				Dim DataStream As New System.IO.MemoryStream
				Chunk.Children.Item(Index).Write(DataStream)
				NewData.Add(DataStream.ToArray)
				DataStream.Close()
				DataStream.Dispose()
			Next
			My.Computer.Clipboard.SetData("Pure3DChunk", NewData.ToArray)
		End If
	End Sub
#End Region
#Region "GUI: Form"
	''' <summary>
	''' Unloads the panel's chunk without ApplyChunk.
	''' </summary>
	Private Sub P3DEditor_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
		UnloadChunk()
	End Sub
	''' <summary>
	''' Always returns True, so loads and closing are never blocked.
	''' </summary>
	Public Function PromptSave() As Boolean
		Return True
	End Function
	Private Sub P3DEditor_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		If Not PromptSave() Then
			e.Cancel = True
		End If
	End Sub
#End Region
#Region "UIs"
	''' <summary>
	''' Returns the registered control type for the identifier, or the default type when none is
	''' registered.
	''' </summary>
	Public Function GetUI(ByVal Type As Chunk._Identifier) As Type
		If UIs.ContainsKey(Type) Then
			Return UIs(CUInt(Type).ToString)
		Else
			Return GetDefaultUI()
		End If
	End Function
	''' <summary>
	''' Only types whose direct base type is UI are stored; any other type is ignored. A new
	''' registration for an identifier replaces the old one.
	''' </summary>
	Public Sub SetUI(ByVal Type As Chunk._Identifier, ByVal UI As Type)
		If UI.BaseType Is GetType(UI) Then
			If UIs.ContainsKey(Type) Then UIs.Remove(Type)
			If Not UI Is Nothing Then UIs.Add(Type, UI)
		End If
	End Sub
#End Region
	''' <summary>
	''' Builds Major.Minor and adds Build only when it is above zero. Version 1.4.0 gives " 1.4";
	''' 1.4.2 gives " 1.4.2".
	''' </summary>
	Public Sub AppendVersion()
		Dim sVer As String = My.Application.Info.Version.Major.ToString & "." & _
							My.Application.Info.Version.Minor.ToString
		If My.Application.Info.Version.Build > 0 Then
			sVer = sVer & "." & My.Application.Info.Version.Build.ToString
		End If

		Me.Text &= " " & sVer
	End Sub
	Private Sub P3DEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		AppendVersion()

		TreeView1.SetExplorerTheme()

		' Several identifiers share one control type, such as Image and Texture, or Mesh and Skin.
		' Every identifier not listed falls back to UIData.
		SetUI(Chunk._Identifier.Image, GetType(UITexture))
		SetUI(Chunk._Identifier.Texture, GetType(UITexture))
		SetUI(Chunk._Identifier.Sprite, GetType(UISprite))
		SetUI(Chunk._Identifier.OldPrimGroup, GetType(UIOldPrimGroup))
		SetUI(Chunk._Identifier.PrimGroup, GetType(UIOldPrimGroup))
		SetUI(Chunk._Identifier.Mesh, GetType(UIMesh))
		SetUI(Chunk._Identifier.Skin, GetType(UIMesh))
		SetUI(Chunk._Identifier.GroundCollision, GetType(UIGroundCollision))
		SetUI(Chunk._Identifier.HitAndRunLocator, GetType(UIHitAndRunLocator))
		SetUI(Chunk._Identifier.Trigger, GetType(UITrigger))
		SetUI(Chunk._Identifier.Locator2Matrix, GetType(UIHitAndRunLocatorMatrix))
		SetUI(Chunk._Identifier.PhysicsObject, GetType(UIPhysicsObject))
		SetUI(Chunk._Identifier.PhysicsJoint, GetType(UIPhysicsJoint))
		SetUI(Chunk._Identifier.PhysicsVector, GetType(UIPhysicsVector))
		SetUI(Chunk._Identifier.PhysicsInertiaMatrix, GetType(UIPhysicsInertiaMatrix))
		SetUI(Chunk._Identifier.SkeletonJoint, GetType(UISkeletonJoint))
		SetUI(Chunk._Identifier.CarCameraData, GetType(UICarCameraData))
		SetUI(Chunk._Identifier.Shader, GetType(UIShader))
		SetUI(Chunk._Identifier.History, GetType(UIHistory))
		SetUI(Chunk._Identifier.OldScenegraphTransform, GetType(UIOldScenegraphTransform))
		SetUI(Chunk._Identifier.Pure3DFile, GetType(UIPure3DFile))

		SetDefaultUI(GetType(UIData))

		' The file named by the first argument opens only after the UI table is filled, because
		' UpdateUI reads it during the load.
		If My.Application.CommandLineArgs.Count > 0 Then
			LoadFile(My.Application.CommandLineArgs.Item(0))
		End If
	End Sub
	Private Sub LoadedView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseMove
		Dim Node As TreeNode = TreeView1.GetNodeAt(e.Location)
		' GetNodeAt matches the whole row, so the Bounds check limits the hand cursor to the
		' node's label.
		If Not Node Is Nothing AndAlso Node.Bounds.Contains(e.Location) Then
			TreeView1.Cursor = Cursors.Hand
		Else
			TreeView1.Cursor = Cursors.Default
		End If
	End Sub
	Public Sub ShowRightClickMenu()
		If TreeView1.SelectedNode IsNot Nothing Then
			' Anchors the menu at the node's left edge, halfway down. For Top 40 and Height 17,
			' CInt(8.5) rounds to even and gives 8, so Y is 48.
			ShowRightClickMenu(New Point(TreeView1.SelectedNode.Bounds.Left, TreeView1.SelectedNode.Bounds.Top + CInt(TreeView1.SelectedNode.Bounds.Height / 2)))
		End If
	End Sub
	Public Sub ShowRightClickMenu(ByVal Location As Point)
		Dim Node As TreeNode = TreeView1.SelectedNode
		If Node IsNot Nothing Then
			Dim Chunk As Chunk = TreeView1.SelectedNode.Tag
			ExportToolStripMenuItem.Enabled = True
			ImportToolStripMenuItem.Enabled = True
			BeforeToolStripMenuItem.Enabled = TreeView1.SelectedNode.Parent IsNot Nothing
			OverToolStripMenuItem.Enabled = True
			AfterToolStripMenuItem.Enabled = TreeView1.SelectedNode.Parent IsNot Nothing
			IntoToolStripMenuItem.Enabled = True
			RenameToolStripMenuItem.Enabled = GetType(NamedChunk).IsAssignableFrom(Chunk.GetType)
			ThisToolStripMenuItem.Enabled = TreeView1.SelectedNode.Parent IsNot Nothing
			' The three sibling removals need at least one other sibling, so a parent with more
			' than one child is required.
			OthersToolStripMenuItem.Enabled = TreeView1.SelectedNode.Parent IsNot Nothing AndAlso TreeView1.SelectedNode.Parent.Nodes.Count > 1
			ThisTypeToolStripMenuItem.Enabled = TreeView1.SelectedNode.Parent IsNot Nothing AndAlso TreeView1.SelectedNode.Parent.Nodes.Count > 1
			OtherTypesToolStripMenuItem.Enabled = TreeView1.SelectedNode.Parent IsNot Nothing AndAlso TreeView1.SelectedNode.Parent.Nodes.Count > 1
			ChildrenToolStripMenuItem.Enabled = TreeView1.SelectedNode.Nodes.Count > 0
			CopyToolStripMenuItem.Enabled = True
			Dim cbHasChunk As Boolean = My.Computer.Clipboard.ContainsData("Pure3DChunk")
			Dim pasteOverEnabled As Boolean = True
			' Pasting over the root with several chunks would insert the extra chunks next to a
			' node that has no parent, so Over is disabled in that case.
			If cbHasChunk AndAlso TreeView1.SelectedNode.Parent Is Nothing Then
				Dim data As Byte()() = My.Computer.Clipboard.GetData("Pure3DChunk")
				If data.Length > 1 Then
					pasteOverEnabled = False
				End If
			End If
			BeforeToolStripMenuItem1.Enabled = cbHasChunk AndAlso TreeView1.SelectedNode.Parent IsNot Nothing
			OverToolStripMenuItem1.Enabled = cbHasChunk AndAlso pasteOverEnabled
			AfterToolStripMenuItem1.Enabled = cbHasChunk AndAlso TreeView1.SelectedNode.Parent IsNot Nothing
			IntoToolStripMenuItem1.Enabled = cbHasChunk
			' The Ctrl+V hint goes on Into when Before is unavailable. This matches KeyDown, which
			' pastes into a selected root.
			IntoToolStripMenuItem1.ShortcutKeyDisplayString = If(BeforeToolStripMenuItem1.Enabled, "", "Ctrl+V")
			ContextMenuStrip1.Show(TreeView1, Location)
		End If
	End Sub
	''' <summary>
	''' A right click selects the node first. AfterSelect then loads it into the panel, and the menu
	''' is built for that node.
	''' </summary>
	Private Sub LoadedView_NodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseClick
		If e.Button = Windows.Forms.MouseButtons.Right Then
			TreeView1.SelectedNode = e.Node
			ShowRightClickMenu(e.Location)
		End If
	End Sub
End Class
