Imports System.Reflection

''' <summary>
''' The main window's commands, through P3DEditor as the program runs it: a file made in the test is
''' loaded, nodes are selected and the menu items and keys act on them.
''' </summary>
Public Class EditorTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own random temporary folder, so files written by one test never
    ''' meet another's, and Dispose deletes the folder with everything in it.
    ''' </summary>
    Private ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)
    Private ReadOnly Path As String
    Private ReadOnly Editor As P3DEditor

    Public Sub New()
        ' Editors.Open writes the sample tree as level.p3d in Folder and starts the window on it.
        ' Path is read back from the editor, so the tests use exactly the name it loaded.
        Editor = Editors.Open(Folder, TestFiles.SampleFile)
        Path = Editor.LoadedFileName
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The window is disposed first, then the folder is deleted recursively, taking any .bak
        ' backup and any extra file a test wrote there.
        Editor.Dispose()
        IO.Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' The tree has one top node for the loaded file chunk. Tests reach its children by index, in
    ''' the file's child order.
    ''' </summary>
    Private Function RootNode() As TreeNode
        Return Editor.TreeView1.Nodes(0)
    End Function

    Private Function NodeTexts(ByVal Node As TreeNode) As String()
        ' Gives the labels of one level in order, so a whole level can be checked with a single
        ' Assert.Equal.
        Return Node.Nodes.Cast(Of TreeNode).Select(Function(N) N.Text).ToArray
    End Function

    ''' <summary>
    ''' Calls a protected On... method of a control, so its event reaches the editor's handler as a
    ''' user's action would.
    ''' </summary>
    Private Shared Sub Raise(ByVal Control As Control, ByVal Method As String, ByVal Args As EventArgs)
        ' Reflection is needed because the On... methods are protected. Instance Or NonPublic also
        ' finds protected methods inherited from Control, and Args is passed as the only
        ' parameter.
        Control.GetType.GetMethod(Method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Control, {Args})
    End Sub

    ''' <summary>
    ''' The root is unnamed, so its label is only the type and hex identifier. The sample file has
    ''' ten top-level chunks, the title starts with the file name, and both Button1 (save) and
    ''' Button2 (restore) are enabled once a file is loaded.
    ''' </summary>
    <Fact>
    Public Sub LoadFileShowsTreeAndTitle()
        Assert.Equal("(Pure3D File (0xFF443350))", RootNode.Text)
        Assert.True(RootNode.IsExpanded)
        Assert.Equal(10, RootNode.Nodes.Count)
        Assert.StartsWith("level.p3d - ", Editor.Text)
        Assert.True(Editor.Button1.Enabled AndAlso Editor.Button2.Enabled)
    End Sub

    <Fact>
    Public Sub DroppedFileIsOpened()
        ' The second file holds a single Light chunk. A node of the first file is selected before
        ' the drop, so the test can check that its panel goes away.
        Dim Other As String = IO.Path.Combine(Folder, "other.p3d")
        Dim Root As New Pure3DFileChunk(Nothing)
        Root.Children.Add(New NamedDataChunk(Root, Chunk._Identifier.Light) With {.Name = "lamp", .Data = {}})
        IO.File.WriteAllBytes(Other, TestFiles.WriteBytes(Root))
        Editor.TreeView1.SelectedNode = RootNode.Nodes(0)

        Dim Data As New DataObject("FileDrop", New String() {Other})
        ' The data object carries one path in the "FileDrop" format, and OnDragDrop is raised on
        ' the form itself rather than on a child control.
        Raise(Editor, "OnDragDrop", New DragEventArgs(Data, 0, 0, 0, DragDropEffects.Move, DragDropEffects.Move))

        Assert.Equal(Other, Editor.LoadedFileName)
        Assert.Equal({"""lamp"" (Light (0x13000))"}, NodeTexts(RootNode))
        ' No panel shows the old file's chunk; selecting a node of the new tree opens its panel.
        Assert.Null(Editor.ActiveUI)
        ' Selecting the lamp's node opens the data panel on the new tree's chunk, not on anything
        ' left over from the old file.
        Editor.TreeView1.SelectedNode = RootNode.Nodes(0)
        Assert.Equal("lamp", CType(CType(Editor.ActiveUI, UIData).LoadedChunk, NamedChunk).Name)
    End Sub

    <Fact>
    Public Sub DisplayNamesShowNameTypeAndHexIdentifier()
        ' A named chunk shows its name in quotes, then its type label and its identifier in hex.
        ' For example, &H1F prints as 0x1F and Texture as 0x19000, with no leading zeros.
        Assert.Equal("""tex"" (Texture (0x19000))", Editor.GetDisplayName(Editor.LoadedFile.Children(0)))
        Assert.Equal("(Data (0x1F))", Editor.GetDisplayName(New DataChunk(Nothing, CType(&H1F, Chunk._Identifier))))
        ' Node labels use the same display name, so child 9, which has no name, shows only its
        ' type and identifier.
        Assert.Equal("(World Info (0x3F00004))", RootNode.Nodes(9).Text)
    End Sub

    <Fact>
    Public Sub SelectingANodeOpensItsPanelOrTheDataPanel()
        Editor.TreeView1.SelectedNode = RootNode.Nodes(0)
        ' The texture gets its own panel, placed as the first control of Panel1, while the world
        ' info chunk at 9 gets the generic UIData panel.
        Assert.IsType(Of UITexture)(Editor.ActiveUI)
        Assert.Same(Editor.ActiveUI, Editor.Panel1.Controls(0))

        Editor.TreeView1.SelectedNode = RootNode.Nodes(9)
        Assert.IsType(Of UIData)(Editor.ActiveUI)
    End Sub

    <Fact>
    Public Sub SaveMovesTheOriginalToBakOnceAndWritesTheFile()
        ' The bytes are read before any save, so the backup can be compared with them byte for
        ' byte.
        Dim Original As Byte() = IO.File.ReadAllBytes(Path)
        ' Renaming child 8 makes the saved file differ from the original.
        CType(Editor.LoadedFile.Children(8), NamedChunk).Name = "lamp"
        Editor.Button1.PerformClick()

        Assert.Equal(Original, IO.File.ReadAllBytes(Path & ".bak"))
        ' The written file is loaded again through TestFiles.LoadBytes, to show that the rename
        ' reached the disk and not just the tree.
        Assert.Equal("lamp", CType(TestFiles.LoadBytes(IO.File.ReadAllBytes(Path)).Children(8), NamedChunk).Name)

        ' A second save keeps the first backup.
        Editor.Button1.PerformClick()
        ' After the second save, .bak still equals the original, not the output of the first save.
        Assert.Equal(Original, IO.File.ReadAllBytes(Path & ".bak"))
    End Sub

    <Fact>
    Public Sub RestoreReloadsTheBackupOrElseTheSavedFile()
        ' Nothing has been saved yet, so no .bak exists. Restore therefore reloads the file on
        ' disk, which brings back all ten chunks and clears the open panel.
        Editor.RemoveChunk(Editor.LoadedFile.Children(0))
        Editor.TreeView1.SelectedNode = RootNode.Nodes(0)
        Editor.Button2.PerformClick()
        Assert.Equal(10, RootNode.Nodes.Count)
        Assert.Null(Editor.ActiveUI)

        Editor.RemoveChunk(Editor.LoadedFile.Children(0))
        ' Save writes the nine-chunk tree and moves the ten-chunk file to .bak. Deleting .bak
        ' afterwards forces Restore to fall back to the saved file.
        Editor.Save()
        CType(Editor.LoadedFile.Children(0), NamedChunk).Name = "changed"
        IO.File.Delete(Path & ".bak")
        Editor.Button2.PerformClick()
        ' The restored tree is the saved one: nine chunks, and the in-memory rename of child 0 is
        ' gone, so its label reads "shader" again.
        Assert.Equal(9, Editor.LoadedFile.Children.Count)
        Assert.Equal("""shader"" (Shader (0x11000))", RootNode.Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub ImportedChunksGoBesideOverOrIntoTheSelection()
        ' The shader is captured before the insert. Once Light goes in at index 1, the shader sits
        ' at index 2, which is where its replacement must land.
        Dim Shader As Chunk = Editor.LoadedFile.Children(1)
        Dim Light As New NamedDataChunk(Nothing, Chunk._Identifier.Light) With {.Name = "new", .Data = {}}

        Editor.AddChunk(Editor.LoadedFile, Light, 1)
        Assert.Same(Light, Editor.LoadedFile.Children(1))
        Assert.Same(Editor.LoadedFile, Light.ParentChunk)
        Assert.Equal("""new"" (Light (0x13000))", RootNode.Nodes(1).Text)

        Dim Replacement As New NamedDataChunk(Nothing, Chunk._Identifier.Light) With {.Name = "over", .Data = {}}
        ' ReplaceChunk reports success, and the replacement takes the old chunk's index, with its
        ' node relabelled at the same position.
        Assert.True(Editor.ReplaceChunk(Shader, Replacement))
        Assert.Same(Replacement, Editor.LoadedFile.Children(2))
        Assert.Equal("""over"" (Light (0x13000))", RootNode.Nodes(2).Text)

        ' A negative index counts from the end.
        Editor.AddChunk(Replacement, New WorldInfoChunk(Nothing, Chunk._Identifier.WorldInfo) With {.Data = {}}, -1)
        ' The replacement has no children yet, so the new chunk becomes its only child, and its
        ' node appears under the replacement's node.
        Assert.Equal({"(World Info (0x3F00004))"}, NodeTexts(RootNode.Nodes(2)))
    End Sub

    <Fact>
    Public Sub RenameEditsTheNameInPlace()
        Dim Node As TreeNode = RootNode.Nodes(0)
        Editor.TreeView1.SelectedNode = Node
        ' F2 starts an in-place rename. The label drops the quotes and type and shows only the
        ' bare name for editing.
        Raise(Editor.TreeView1, "OnKeyDown", New KeyEventArgs(Keys.F2))
        Assert.Equal("tex", Node.Text)
        Assert.True(Editor.TreeView1.LabelEdit)

        ' Finishing the edit with "wall" renames the chunk, restores the full display name and
        ' turns LabelEdit off again.
        Raise(Editor.TreeView1, "OnAfterLabelEdit", New NodeLabelEditEventArgs(Node, "wall"))
        Assert.Equal("wall", CType(Node.Tag, NamedChunk).Name)
        Assert.Equal("""wall"" (Texture (0x19000))", Node.Text)
        Assert.False(Editor.TreeView1.LabelEdit)

        ' A cancelled edit keeps the name.
        Raise(Editor.TreeView1, "OnAfterLabelEdit", New NodeLabelEditEventArgs(Node, Nothing))
        ' A Nothing label is what a cancelled edit delivers.
        Assert.Equal("wall", CType(Node.Tag, NamedChunk).Name)
    End Sub

    <Fact>
    Public Sub DeleteCommandsRemoveChunksAndNodesTogether()
        Editor.TreeView1.SelectedNode = RootNode.Nodes(0)
        ' The Delete key removes the chunk and its node together, so both counts go from 10 to 9.
        Raise(Editor.TreeView1, "OnKeyDown", New KeyEventArgs(Keys.Delete))
        Assert.Equal(9, Editor.LoadedFile.Children.Count)
        Assert.Equal(9, RootNode.Nodes.Count)

        Editor.TreeView1.SelectedNode = RootNode.Nodes(2)
        ' After the first deletion, index 2 holds the chunk that was at index 3. Delete Children
        ' empties its list but keeps the chunk itself.
        Editor.ChildrenToolStripMenuItem.PerformClick()
        Assert.Empty(Editor.LoadedFile.Children(2).Children)

        Editor.LoadedFile.Children.Add(New NamedDataChunk(Editor.LoadedFile, Chunk._Identifier.Light) With {.Name = "second", .Data = {}})
        ' A second Light is appended straight to the chunk list, and ReloadChildren rebuilds the
        ' nodes, so that two siblings share a type. Index 7 is now the first Light.
        Editor.ReloadChildren(Editor.LoadedFile)
        Editor.TreeView1.SelectedNode = RootNode.Nodes(7)
        Editor.OtherTypesToolStripMenuItem.PerformClick()
        ' Delete Other Types keeps only the siblings that share the selected chunk's type, so both
        ' lights remain.
        Assert.Equal({"""light"" (Light (0x13000))", """second"" (Light (0x13000))"}, NodeTexts(RootNode))

        Editor.TreeView1.SelectedNode = RootNode.Nodes(1)
        ' Node 1 is "second". Delete Others removes every sibling but the selection.
        Editor.OthersToolStripMenuItem.PerformClick()
        Assert.Equal({"""second"" (Light (0x13000))"}, NodeTexts(RootNode))

        ' "second" is still selected. Delete This Type removes it along with any sibling of its
        ' type, which leaves the root empty.
        Editor.ThisTypeToolStripMenuItem.PerformClick()
        Assert.Empty(Editor.LoadedFile.Children)

        ' The root is never removed.
        Editor.TreeView1.SelectedNode = RootNode()
        ' Deleting the root node itself leaves the single top node in place.
        Editor.ThisToolStripMenuItem.PerformClick()
        Assert.Equal(1, Editor.TreeView1.Nodes.Count)
    End Sub

    <Fact>
    Public Sub CopiedChunksArePastedBesideOverOrIntoTheSelection()
        Editor.TreeView1.SelectedNode = RootNode.Nodes(3)
        ' Copy Chunk on the locator at 3 copies its two children too, as the child count of the
        ' pasted node at 1 shows.
        Editor.ChunkToolStripMenuItem1.PerformClick()
        Editor.TreeView1.SelectedNode = RootNode.Nodes(0)
        Editor.AfterToolStripMenuItem1.PerformClick()
        Assert.Equal("""locator"" (Hit & Run Locator (0x3000005))", RootNode.Nodes(1).Text)
        Assert.Equal(2, RootNode.Nodes(1).Nodes.Count)

        Editor.TreeView1.SelectedNode = RootNode.Nodes(0)
        ' Ctrl+C copies the texture just as Copy Chunk does. Paste Into then appends it after the
        ' pasted locator's two children, at child index 2.
        Raise(Editor.TreeView1, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.C))
        Editor.TreeView1.SelectedNode = RootNode.Nodes(1)
        Editor.IntoToolStripMenuItem1.PerformClick()
        Assert.Equal("""tex"" (Texture (0x19000))", RootNode.Nodes(1).Nodes(2).Text)

        ' Ctrl+V on the root appends; elsewhere it inserts before the selection.
        Editor.TreeView1.SelectedNode = RootNode()
        Raise(Editor.TreeView1, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.V))
        Assert.Equal("""tex"" (Texture (0x19000))", RootNode.Nodes(RootNode.Nodes.Count - 1).Text)

        ' Copy Children of the locator holds its trigger and matrix, which replace the shader and
        ' go after the texture, in their order.
        Editor.TreeView1.SelectedNode = RootNode.Nodes(4)
        ' Index 4 is now the original locator. Node 2 is the shader and node 0 the texture, so the
        ' two pastes give tex, trigger, matrix, locator copy, trigger, matrix, mesh.
        Editor.ChildrenToolStripMenuItem1.PerformClick()
        Editor.TreeView1.SelectedNode = RootNode.Nodes(2)
        Editor.OverToolStripMenuItem1.PerformClick()
        Editor.TreeView1.SelectedNode = RootNode.Nodes(0)
        Editor.AfterToolStripMenuItem1.PerformClick()
        ' The saved file is checked rather than the tree, which shows the pasted chunks were
        ' written in this order.
        Editor.Button1.PerformClick()
        Dim Saved As Chunk = TestFiles.LoadBytes(IO.File.ReadAllBytes(Path))
        Assert.Equal({GetType(TextureChunk), GetType(TriggerChunk), GetType(Locator2MatrixChunk), GetType(HitAndRunLocatorChunk), GetType(TriggerChunk), GetType(Locator2MatrixChunk), GetType(MeshChunk)}, Saved.Children.Take(7).Select(Function(Child) Child.GetType))
    End Sub

    <Fact>
    Public Sub PasteOverTheRootIsRefusedForSeveralChunks()
        Editor.TreeView1.SelectedNode = RootNode()
        ' Copy Children on the root holds all ten top-level chunks.
        Editor.ChildrenToolStripMenuItem1.PerformClick()
        ' ShowRightClickMenu sets which paste items are enabled. Several chunks cannot go over, or
        ' before, the root; only Into is allowed.
        Editor.ShowRightClickMenu()
        Assert.False(Editor.OverToolStripMenuItem1.Enabled)
        Assert.True(Editor.IntoToolStripMenuItem1.Enabled)
        Assert.False(Editor.BeforeToolStripMenuItem1.Enabled)

        ' Copy Chunk on the root holds one chunk, and Paste Over becomes enabled again.
        Editor.ChunkToolStripMenuItem1.PerformClick()
        Editor.ShowRightClickMenu()
        Assert.True(Editor.OverToolStripMenuItem1.Enabled)
        ' The menu opened by ShowRightClickMenu is closed before the test ends.
        Editor.ContextMenuStrip1.Close()
    End Sub
End Class

''' <summary>
''' Starts the editor window with a file written from a chunk tree as its first command-line
''' argument, as a user starts the program.
''' </summary>
Friend Module Editors
    ''' <summary>
    ''' This flag is shared by every caller of Open, so ImagePreview.Initialise runs once however
    ''' many test classes open windows.
    ''' </summary>
    Private Initialised As Boolean

    ''' <summary>
    ''' The default name, level.p3d, is the one LoadFileShowsTreeAndTitle expects at the start of
    ''' the title.
    ''' </summary>
    Function Open(ByVal Folder As String, ByVal Root As Chunk, Optional ByVal FileName As String = "level.p3d") As P3DEditor
        If Not Initialised Then
            ImagePreview.Initialise()
            Initialised = True
        End If
        ' CreateDirectory does nothing when the folder already exists.
        IO.Directory.CreateDirectory(Folder)
        Dim Path As String = IO.Path.Combine(Folder, FileName)
        IO.File.WriteAllBytes(Path, TestFiles.WriteBytes(Root))
        ' InternalCommandLine is a non-public property of the Visual Basic application framework.
        ' Setting it on My.Application makes the command line the program sees hold only Path,
        ' which the new editor loads.
        GetType(ApplicationServices.ConsoleApplicationBase).GetProperty("InternalCommandLine", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(Global.DalnoZo.Radical.P3DEditor.My.MyProject.Application, New ObjectModel.ReadOnlyCollection(Of String)({Path}))

        Dim Editor As New P3DEditor
        Editor.Show()
        ' DoEvents handles the window's queued messages, so it has finished starting before the
        ' test reads its tree.
        Application.DoEvents()
        Return Editor
    End Function
End Module
