Imports System.Reflection
Imports Microsoft.DirectX

''' <summary>
''' The panels, through P3DEditor as the program joins them: a file made in the test is loaded, a
''' node is selected, and the panel that opens is read and edited as a user would; edits must reach
''' the chunk and the saved file.
''' </summary>
Public Class PanelTests
    Implements IDisposable

    ''' <summary>
    ''' Each instance has its own random folder, which Dispose deletes together with the saved file.
    ''' </summary>
    Private ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)
    Private ReadOnly Editor As P3DEditor

    ''' <summary>
    ''' The sample file, plus: 10 sprite of a red and a blue tile, 11 skin, 12 ground collision, 13 history, 14 static world
    ''' mesh, 15 light group, 16 a light group too short to read (an ErrorChunk once loaded), 17 bounding box. The transform (4) is named
    ''' after the mesh, so the mesh's search finds it.
    ''' </summary>
    Public Sub New()
        Dim Root As Pure3DFileChunk = TestFiles.SampleFile
        ' The shader gets one integer, one float and one colour parameter beside its texture. The
        ' shader panel test expects them in this order: TEX, LIT, SHIN, DIFF.
        Dim Shader As ShaderChunk = Root.Children(1)
        Shader.SetIntParam("LIT", 1)
        Shader.SetFloatParam("SHIN", 0.5)
        Shader.SetColourParam("DIFF", Color.FromArgb(255, 1, 2, 3))
        CType(Root.Children(4), NamedChunk).Name = "mesh"
        ' Two 4x4 tiles with ImageWidth 8 give a preview 8 pixels wide: red on the left, blue on
        ' the right.
        Dim Red As New Bitmap(4, 4), Blue As New Bitmap(4, 4)
        Graphics.FromImage(Red).Clear(Color.Red)
        Graphics.FromImage(Blue).Clear(Color.Blue)
        Dim Sprite As New SpriteChunk(Root, Red, "sprite") With {.ImageWidth = 8}
        Sprite.Children.Add(New ImageChunk(Sprite, Blue, "right"))
        Root.Children.Add(Sprite)
        Root.Children.Add(New SkinChunk(Root, Chunk._Identifier.Skin) With {.Name = "skin", .SkeletonName = "skeleton"})
        Root.Children.Add(New GroundCollisionChunk(Root, Chunk._Identifier.GroundCollision) With {.Indices = {0UI, 1UI, 2UI}, .Positions = {New Vector3(0, 0, 0), New Vector3(2, 0, 0), New Vector3(0, 2, 0)}, .Normals = {New Vector3(0, 0, 1)}})
        Root.Children.Add(New HistoryChunk(Root, Chunk._Identifier.History) With {.History = {"a", "b"}})
        Dim World As New StaticWorldMeshChunk(Root, Chunk._Identifier.StaticWorldMesh) With {.Name = "world"}
        ' The world mesh gets its own clone of the mesh at 2, so no chunk sits under two parents.
        World.Children.Add(CType(Root.Children(2), Chunk).Clone)
        Root.Children.Add(World)
        Root.Children.Add(New LightGroupChunk(Root, Chunk._Identifier.LightGroup) With {.Name = "lights", .Lights = {"sun"}})
        Root.Children.Add(New DataChunk(Root, Chunk._Identifier.LightGroup, {}))
        ' The box runs from (1, 2, 3) to (4, 5, 6.5). The data panel test reads "High" back as "X:
        ' 4 Y: 5 Z: 6.5".
        Root.Children.Add(New BoundingBoxChunk(Root, New Vector3(1, 2, 3), New Vector3(4, 5, 6.5)))
        Editor = Editors.Open(Folder, Root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Find buttons open FindReferences as separate forms, so they are closed here. ToArray
        ' copies the list first, because closing a form removes it from OpenForms while the loop
        ' runs.
        For Each Window In Application.OpenForms.OfType(Of FindReferences).ToArray
            Window.Close()
        Next
        Editor.Dispose()
        IO.Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Selects the node reached from the root through the given child indices and returns the
    ''' panel that opened.
    ''' </summary>
    Private Function Open(Of T As UI)(ByVal ParamArray Path() As Integer) As T
        ' An empty Path selects the root, which is how the file panel is opened.
        Dim Node As TreeNode = Editor.TreeView1.Nodes(0)
        For Each Index As Integer In Path
            Node = Node.Nodes(Index)
        Next
        Editor.TreeView1.SelectedNode = Node
        ' IsType also checks the panel type, so a wrong mapping from chunk to panel fails at the
        ' call.
        Return Assert.IsType(Of T)(Editor.ActiveUI)
    End Function

    ''' <summary>
    ''' Types into a box and leaves it, which is when the panels take the text.
    ''' </summary>
    Private Shared Sub Type(ByVal Box As TextBox, ByVal Text As String)
        Box.Text = Text
        ' OnLostFocus is protected on Control, so reflection is needed. Raising it directly works
        ' for any box type, without real focus.
        GetType(Control).GetMethod("OnLostFocus", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Box, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Saves with the editor's button and reads the written file back.
    ''' </summary>
    Private Function Saved(ByVal ParamArray Path() As Integer) As Chunk
        ' Saving goes through the editor's own button, then the file is loaded again. Panel edits
        ' therefore count only once they are in the chunk the editor writes.
        Editor.Button1.PerformClick()
        Dim Chunk As Chunk = TestFiles.LoadBytes(IO.File.ReadAllBytes(Editor.LoadedFileName))
        For Each Index As Integer In Path
            Chunk = Chunk.Children(Index)
        Next
        Return Chunk
    End Function

    Private Shared Function Found() As String()
        ' Single also checks that exactly one FindReferences window is open, which Dispose
        ' guarantees between tests.
        Return Application.OpenForms.OfType(Of FindReferences).Single.ListBox1.Items.Cast(Of String).ToArray
    End Function

    <Fact>
    Public Sub TexturePanelPreviewsAndFindsTheShadersThatGoToSelects()
        Dim Panel = Open(Of UITexture)(0)
        Assert.Equal(New Size(4, 4), Panel.FixedPanel1.Image.Size)

        ' Button3 searches for users of the texture. Choosing the shader in the list and pressing
        ' Button1 selects that chunk's node and opens its panel.
        Panel.Button3.PerformClick()
        Assert.Equal({"""shader"" (Shader (0x11000))"}, Found)
        Dim Window = Application.OpenForms.OfType(Of FindReferences).Single
        Window.ListBox1.SelectedIndex = 0
        Window.Button1.PerformClick()
        Assert.Same(Editor.LoadedFile.Children(1), Editor.TreeView1.SelectedNode.Tag)
        Assert.IsType(Of UIShader)(Editor.ActiveUI)
    End Sub

    <Fact>
    Public Sub SpritePanelEditsSizeShaderAndBorder()
        Dim Panel = Open(Of UISprite)(10)
        Dim Preview As Bitmap = Panel.FixedPanel1.Image
        Assert.Equal(New Size(8, 4), Preview.Size)
        Assert.Equal({Color.Red.ToArgb, Color.Blue.ToArgb}, {Preview.GetPixel(0, 0).ToArgb, Preview.GetPixel(7, 3).ToArgb})
        ' NumericTextBox1 feeds NativeX, TextBox1 the shader name and NumericTextBox5 BlitBorder,
        ' as the saved sprite shows.
        Type(Panel.NumericTextBox1, "320")
        Type(Panel.TextBox1, "font")
        Type(Panel.NumericTextBox5, "2")

        Dim Sprite As SpriteChunk = Saved(10)
        Assert.Equal({320UI, 2UI}, {Sprite.NativeX, Sprite.BlitBorder})
        Assert.Equal("font", Sprite.Shader)
    End Sub

    <Fact>
    Public Sub MeshPanelPreviewsFindsUsersAndEditsASkinsSkeleton()
        Dim Panel = Open(Of UIMesh)(2)
        Assert.Single(Panel._3DView1.Models)
        ' A plain mesh has no skeleton, so TextBox1 is disabled. Find lists the transform at 4,
        ' which the constructor named after the mesh.
        Assert.False(Panel.TextBox1.Enabled)
        Panel.Button3.PerformClick()
        Assert.Equal({Editor.GetDisplayName(Editor.LoadedFile.Children(4))}, Found)

        ' The skin uses the same panel with TextBox1 enabled, and its skeleton name reaches the
        ' saved file.
        Panel = Open(Of UIMesh)(11)
        Assert.Equal("skeleton", Panel.TextBox1.Text)
        Type(Panel.TextBox1, "bones")
        Assert.Equal("bones", CType(Saved(11), SkinChunk).SkeletonName)
    End Sub

    <Fact>
    Public Sub PrimGroupPanelFindsItsShaderAndEditsTheName()
        Dim Panel = Open(Of UIOldPrimGroup)(2, 0)
        Assert.Single(Panel._3DView1.Models)
        ' The primitive type is shown as text, and Find matches the group's shader name against
        ' the shader at 1.
        Assert.Equal("Triangle list", Panel.TextBox2.Text)
        Panel.Button3.PerformClick()
        Assert.Equal({"""shader"" (Shader (0x11000))"}, Found)

        Type(Panel.TextBox1, "other")
        Assert.Equal("other", CType(Saved(2, 0), OldPrimGroupChunk).ShaderName)
    End Sub

    <Fact>
    Public Sub GroundCollisionAndFilePanelsPreviewTheirModels()
        ' Ground collision and the whole file each preview as one model.
        Assert.Single(Open(Of UIGroundCollision)(12)._3DView1.Models)
        Assert.Single(Open(Of UIPure3DFile)()._3DView1.Models)
    End Sub

    <Fact>
    Public Sub LocatorMatrixPanelRebuildsTheMatrixAndCopiesTheLocatorsPosition()
        Dim Panel = Open(Of UIHitAndRunLocatorMatrix)(3, 1)
        Assert.Equal({1.0, 2.0, 3.0}, {Panel.NumericTextBox1.Value, Panel.NumericTextBox2.Value, Panel.NumericTextBox3.Value})
        Type(Panel.NumericTextBox1, "9")
        ' The typed X changes the matrix's translation at once, before any save.
        Assert.Equal(New Vector3(9, 2, 3), Panel.LoadedChunk.Matrix.GetPosition)

        ' The parent locator is moved in memory only. Button2 then copies its position into the
        ' matrix.
        CType(Editor.LoadedFile.Children(3), HitAndRunLocatorChunk).Position = New Vector3(4, 5, 6)
        Panel.Button2.PerformClick()
        Assert.Equal(New Vector3(4, 5, 6), CType(Saved(3, 1), Locator2MatrixChunk).Matrix.GetPosition)
    End Sub

    <Fact>
    Public Sub TransformPanelEditsPositionAndKeepsRotation()
        Dim Panel = Open(Of UIOldScenegraphTransform)(4)
        ' The rotation is taken from the matrix itself and compared to four decimals, because it
        ' passes through a text box.
        Dim Rotation As Vector3 = Panel.LoadedChunk.Transform.GetRotation
        Assert.Equal(Rotation.Y, Panel.NumericTextBox5.Value, 4)
        ' Changing only X must keep the rotation, which the saved transform's X rotation confirms.
        Type(Panel.NumericTextBox1, "4")

        Dim Transform As Matrix = CType(Saved(4), OldScenegraphTransformChunk).Transform
        Assert.Equal(4, Transform.GetPosition.X, 4)
        Assert.Equal(Rotation.X, Transform.GetRotation.X, 4)
    End Sub

    <Fact>
    Public Sub SkeletonJointPanelEditsRestPoseAndParent()
        Dim Panel = Open(Of UISkeletonJoint)(5, 0)
        ' Boxes 1 to 3 show the rest pose's position (3, 2, 1) and box 7 shows the parent index,
        ' 1.
        Assert.Equal({3.0, 2.0, 1.0, 1.0}, {Panel.NumericTextBox1.Value, Panel.NumericTextBox2.Value, Panel.NumericTextBox3.Value, Panel.NumericTextBox7.Value})
        Type(Panel.NumericTextBox3, "7")
        Type(Panel.NumericTextBox7, "0")

        Dim Joint As SkeletonJointChunk = Saved(5, 0)
        Assert.Equal(New Vector3(3, 2, 7), Joint.RestPose.GetPosition)
        Assert.Equal(0UI, Joint.Parent)
    End Sub

    <Fact>
    Public Sub TriggerPanelEditsSizeAndCopiesTheLocatorsPosition()
        Dim Panel = Open(Of UITrigger)(3, 0)
        Assert.Equal(7.0, Panel.NumericTextBox1.Value)
        ' Button2 is enabled because the trigger sits under a locator. Pressing it copies the
        ' locator's position (1, 2, 3).
        Assert.True(Panel.Button2.Enabled)
        Panel.Button2.PerformClick()
        ' Boxes 4 to 6 are the size's X, Y and Z, which the saved chunk reads back as (10, 1000,
        ' 2.5).
        Type(Panel.NumericTextBox4, "10")
        ' Typed numbers are read in the user's culture: a group separator, and a decimal comma.
        TestFiles.InCulture("en-US", Sub() Type(Panel.NumericTextBox5, "1,000"))
        TestFiles.InCulture("de-DE", Sub() Type(Panel.NumericTextBox6, "2,5"))

        Dim Trigger As TriggerChunk = Saved(3, 0)
        Assert.Equal(New Vector3(1, 2, 3), Trigger.Position)
        Assert.Equal(New Vector3(10, 1000, 2.5), Trigger.Size)
    End Sub

    <Fact>
    Public Sub PhysicsPanelsEditTheirValues()
        ' The object at 6 and its three children each open their own panel. Edits in all four land
        ' in the same tree and are checked after one save.
        Dim PhysicsObject = Open(Of UIPhysicsObject)(6)
        Type(PhysicsObject.TextBox1, "metal")
        Type(PhysicsObject.NumericTextBox3, "3")
        Type(Open(Of UIPhysicsJoint)(6, 0).NumericTextBox3, "7.5")
        Type(Open(Of UIPhysicsVector)(6, 1).NumericTextBox2, "9")
        Type(Open(Of UIPhysicsInertiaMatrix)(6, 2).NumericTextBox5, "8")

        Dim Physics As PhysicsObjectChunk = Saved(6)
        Assert.Equal("metal", Physics.MaterialName)
        Assert.Equal(3UI, Physics.NumJoints)
        Assert.Equal(7.5F, CType(Physics.Children(0), PhysicsJointChunk).Stiffness)
        Assert.Equal(New Vector3(1, 9, 3), CType(Physics.Children(1), PhysicsVectorChunk).Vector)
        Assert.Equal(8.0F, CType(Physics.Children(2), PhysicsInertiaMatrixChunk).YZ)
    End Sub

    <Fact>
    Public Sub HistoryPanelEditsTheLines()
        Dim Panel = Open(Of UIHistory)(13)
        Assert.Equal({"a", "b"}, Panel.TextBox1.Lines)
        ' Setting Lines alone is not taken by the panel. Type writes the same text again and
        ' leaves the box.
        Panel.TextBox1.Lines = {"x", "y", "z"}
        Type(Panel.TextBox1, Panel.TextBox1.Text)
        Assert.Equal({"x", "y", "z"}, CType(Saved(13), HistoryChunk).History)
    End Sub

    <Fact>
    Public Sub ShaderPanelEditsTheHeaderAndEachKindOfParameter()
        Dim Panel = Open(Of UIShader)(1)
        Assert.Equal("simple", Panel.TextBox1.Text)
        ' The colour cell's formatted value shows red, green and blue as "1, 2, 3".
        Dim Rows = Panel.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(Row) Row.Cells(0).Value & "=" & Row.Cells(1).FormattedValue)
        Assert.Equal({"TEX=tex", "LIT=1", "SHIN=0.5", "DIFF=1, 2, 3"}, Rows)

        Type(Panel.TextBox1, "lit")
        ' The three numeric boxes map to HasTranslucency, VertexNeeds and VertexMask, in that
        ' order.
        Type(Panel.NumericTextBox1, "1")
        Type(Panel.NumericTextBox2, "5")
        Type(Panel.NumericTextBox3, "6")
        ' Each cell gets a value of its parameter's own type: a string, an unsigned integer, a
        ' single and a colour.
        Panel.DataGridView1.Rows(0).Cells(1).Value = "wall"
        Panel.DataGridView1.Rows(1).Cells(1).Value = 0UI
        Panel.DataGridView1.Rows(2).Cells(1).Value = 2.5F
        Panel.DataGridView1.Rows(3).Cells(1).Value = Color.FromArgb(255, 4, 5, 6)

        Dim Shader As ShaderChunk = Saved(1)
        Assert.Equal("lit", Shader.PddiShaderName)
        Assert.Equal({1UI, 5UI, 6UI}, {Shader.HasTranslucency, Shader.VertexNeeds, Shader.VertexMask})
        Assert.Equal("wall", Shader.GetTextureParam("TEX", Nothing))
        Assert.Equal(0UI, Shader.GetIntParam("LIT", 9))
        Assert.Equal(2.5F, Shader.GetFloatParam("SHIN", 0))
        Assert.Equal(Color.FromArgb(255, 4, 5, 6).ToArgb, Shader.GetColourParam("DIFF", Color.Empty).ToArgb)
        ' There are still four children, so the edits changed the existing parameters and added
        ' none.
        Assert.Equal(4, Shader.Children.Count)
    End Sub

    <Fact>
    Public Sub CarCameraPanelEditsEachValue()
        Dim Panel = Open(Of UICarCameraData)(7)
        Assert.Equal({2.0, 1.0, 2.0, 3.0, 0.0, 1.0, 0.0}, {Panel.NumericTextBox1.Value, Panel.NumericTextBox2.Value, Panel.NumericTextBox3.Value, Panel.NumericTextBox4.Value, Panel.NumericTextBox5.Value, Panel.NumericTextBox6.Value, Panel.NumericTextBox7.Value})
        Type(Panel.NumericTextBox1, "5")
        Type(Panel.NumericTextBox3, "4.5")
        Type(Panel.NumericTextBox7, "-2")

        Dim Camera As CarCameraDataChunk = Saved(7)
        Assert.Equal(5UI, Camera.Index)
        Assert.Equal(4.5F, Camera.Elevation)
        Assert.Equal(New Vector3(0, 1, -2), Camera.TargetOffset)
        ' The trailing bytes {9, 9} come through the edits unchanged.
        Assert.Equal(New Byte() {9, 9}, Camera.Data)
    End Sub

    <Fact>
    Public Sub LocatorPanelEditsThePosition()
        Dim Panel = Open(Of UIHitAndRunLocator)(3)
        Assert.Equal({1.0, 2.0, 3.0}, {Panel.NumericTextBox1.Value, Panel.NumericTextBox2.Value, Panel.NumericTextBox3.Value})
        ' Only Z changes, so the saved position keeps X and Y.
        Type(Panel.NumericTextBox3, "6")
        Assert.Equal(New Vector3(1, 2, 6), CType(Saved(3), HitAndRunLocatorChunk).Position)
    End Sub

    ''' <summary>
    ''' The grid's rows, labelled as the user sees them.
    ''' </summary>
    Private Shared Function Rows(ByVal Panel As UIData) As Dictionary(Of String, GridItem)
        ' DoEvents lets the grid finish laying out its items. The selected item's parent holds the
        ' rows, and ToDictionary throws if two share a label.
        Application.DoEvents()
        Return Panel.PropertyGrid1.SelectedGridItem.Parent.GridItems.Cast(Of GridItem).ToDictionary(Function(Item) Item.Label)
    End Function

    <Fact>
    Public Sub DataPanelShowsAndEditsFieldsUnderTheirDescription()
        Dim Panel = Open(Of UIData)(8)
        Dim Light = Rows(Panel)
        ' The light shows only Data and Name. Label1 stays hidden because the chunk was read
        ' without error.
        Assert.Equal({"Data", "Name"}, Light.Keys.OrderBy(Function(Label) Label))
        Assert.Equal(New Byte() {1, 2, 3}, Light("Data").Value)
        Assert.False(Panel.Label1.Visible)
        ' The value is set through the row's descriptor, as the grid itself does.
        Light("Name").PropertyDescriptor.SetValue(Panel.LoadedChunk, "lamp")
        Assert.Equal("lamp", CType(Saved(8), NamedChunk).Name)

        ' The path 0, 0, 0 leads from the texture down to its image data, which shows one row.
        Assert.Equal({"Image Data"}, Rows(Open(Of UIData)(0, 0, 0)).Keys)
        ' The count shown is the length of the Lights array, 1 here.
        Assert.Equal(1UI, Rows(Open(Of UIData)(15))("Number of Lights").Value)
        Dim Box = Rows(Open(Of UIData)(17))
        Assert.Equal("X: 4 Y: 5 Z: 6.5", Box("High").PropertyDescriptor.Converter.ConvertToString(Box("High").Value))
    End Sub

    <Fact>
    Public Sub DataPanelShowsWhyAChunkCouldNotBeRead()
        Dim Panel = Open(Of UIData)(16)
        Dim Unread As ErrorChunk = Panel.LoadedChunk
        Assert.True(Panel.Label1.Visible)
        ' The data panel shows the exception stored in the ErrorChunk, word for word.
        Assert.Equal(Unread.Exception.Message, Panel.Label1.Text)
    End Sub

    <Fact>
    Public Sub ViewTurnsWhileDraggedAndZoomsWithTheWheel()
        Dim View As _3DView = Open(Of UIMesh)(2)._3DView1
        Dim Raise = Sub(Method As String, Args As EventArgs) GetType(Control).GetMethod(Method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(View, {Args})
        ' Zoom and RotX are shared members of _3DView, so they are read through the type.
        Dim Zoom As Single = _3DView.Zoom
        Raise("OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 0, 0, 240))
        ' A wheel delta of 240 lowers Zoom by 0.2 times the radius.
        Assert.Equal(Zoom - View.Radius * 0.2F, _3DView.Zoom, 4)

        Dim RotX As Single = _3DView.RotX
        Cursor.Position = New Point(10, 10)
        Raise("OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        ' The cursor and the event both move 100 pixels right with the left button held, which
        ' lowers RotX by 1.
        Cursor.Position = New Point(110, 10)
        Raise("OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 100, 0, 0))
        Assert.Equal(RotX - 1, _3DView.RotX, 4)

        ' After the button is released, a further 100-pixel move leaves RotX unchanged.
        Raise("OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Cursor.Position = New Point(210, 10)
        Raise("OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 200, 0, 0))
        Assert.Equal(RotX - 1, _3DView.RotX, 4)
    End Sub

    <Fact>
    Public Sub ViewFramesAMeshByItsPositions()
        Dim Mesh As New MeshChunk(Nothing, Chunk._Identifier.Mesh) With {.Name = "quad"}
        Dim Group = TestFiles.AddChild(Mesh, New OldPrimGroupChunk(Mesh, 0, "shader", OldPrimGroupChunk._PrimitiveType.TriangleList))
        ' The quad spans 4 by 2, so its centre is (2, 1, 0). Its radius is sqrt(2² + 1²) = sqrt 5,
        ' and Zoom starts at three times that.
        Dim Positions = TestFiles.AddChild(Group, New PositionListChunk(Group, {New Vector3(0, 0, 0), New Vector3(4, 0, 0), New Vector3(4, 2, 0), New Vector3(0, 2, 0)}))
        TestFiles.AddChild(Group, New IndexListChunk(Group, {0UI, 1UI, 2UI, 0UI, 2UI, 3UI}))
        Using View As New _3DView With {.LoadedFile = Editor.LoadedFile}
            View.LoadModel(Mesh)
            Assert.Equal(2, View.Models.Single.PrimitiveCount)
            Assert.Equal(New Vector3(2, 1, 0), View.Centre)
            Assert.Equal(CSng(Math.Sqrt(5)), View.Radius, 4)
            Assert.Equal(3 * View.Radius, _3DView.Zoom)

            ' The same quad centred on the origin is framed by the same radius.
            Positions.Positions = Positions.Positions.Select(Function(P) P - New Vector3(2, 1, 0)).ToArray
            ' The radius is measured from the centre of the positions, so moving the quad leaves
            ' it at sqrt 5.
            View.LoadModel(Mesh)
            Assert.Equal(CSng(Math.Sqrt(5)), View.Radius, 4)
        End Using
    End Sub
End Class
