Imports System.IO
Imports Microsoft.DirectX

''' <summary>
''' The work that rests on the replacement library in stubs/DalnoZo, through the program's own code.
''' </summary>
Public Class LibraryTests

    <Fact>
    Public Sub NamesWrittenWithWriteStringReadBackWithoutWarning()
        ' From no padding (lengths 0, 4 and 8) to three bytes of it (length 5).
        For Each Name In {"", "a", "abc", "abcd", "abcde", "abcdefgh"}
            Using Stream As New MemoryStream
                P3D.WriteString(New BinaryWriter(Stream), Name)
                Assert.Equal(CLng(1 + ((Name.Length + 3) \ 4) * 4), Stream.Length)
                Stream.Position = 0
                Dim Warnings As New List(Of String)

                Assert.Equal(Name, P3D.ReadString(New BinaryReader(Stream), Warnings))
                Assert.Empty(Warnings)
                Assert.Equal(Stream.Length, Stream.Position)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub MeshExportedAsOBJAndImportedAgainKeepsItsGeometry()
        Dim Mesh As New MeshChunk(Nothing, Chunk._Identifier.Mesh) With {.Name = "mesh"}
        Dim Group As New OldPrimGroupChunk(Mesh, 0, "shader", OldPrimGroupChunk._PrimitiveType.TriangleList)
        Mesh.Children.Add(Group)
        Dim Positions = {New Vector3(0, 0, 0), New Vector3(1.5, 0, 0), New Vector3(1.5, 2, 0.25F), New Vector3(0, 2, -3)}
        Dim UVs = {New Vector2(0, 0), New Vector2(1, 0), New Vector2(1, 1), New Vector2(0.1F, 1)}
        Dim Normals = {New Vector3(0, 0, 1), New Vector3(0, 1, 0), New Vector3(1, 0, 0), New Vector3(0.6F, 0.8F, 0)}
        Dim Indices = {0UI, 1UI, 2UI, 0UI, 2UI, 3UI}
        Group.Children.Add(New PositionListChunk(Group, Positions))
        Group.Children.Add(New UVListChunk(Group, 0, UVs))
        Group.Children.Add(New NormalListChunk(Group, Normals))
        Group.Children.Add(New IndexListChunk(Group, Indices))
        Dim Path As String = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString & ".obj")

        Try
            ' As the mesh panel's Export OBJ and Import OBJ do.
            Dim Exported As New DalnoZo.Model
            Mesh.ConvertToOBJ(Exported)
            Exported.MTLLib = "mesh.mtl"
            Exported.SaveOBJ(Path)
            ' Its MTL gives the shader's colour with decimal points, whatever the culture.
            Dim Root As New Pure3DFileChunk(Nothing)
            Root.Children.Add(New ShaderChunk(Root, Chunk._Identifier.Shader) With {.Name = "shader"})
            CType(Root.Children(0), ShaderChunk).SetColourParam("DIFF", Color.FromArgb(255, 255, 51, 0))
            Dim MTL As New StringWriter
            TestFiles.InCulture("de-DE", Sub() Util.WriteMTLFile(MTL, Root, Exported))
            Assert.Contains("Kd 1 0.2 0", MTL.ToString)
            Dim Imported As New DalnoZo.Model
            Imported.LoadOBJ(Path)
            Assert.True(Imported.HasVertexNormals)
            Mesh.LoadFromOBJ(Imported)
        Finally
            File.Delete(Path)
        End Try

        ' The import gives an unindexed triangle list with the same corners in the same order.
        Dim Loaded As OldPrimGroupChunk = Assert.Single(Mesh.GetOldPrimGroups)
        Assert.Equal("shader", Loaded.ShaderName)
        Assert.Equal(Indices.Select(Function(I) Positions(I)), Loaded.GetPositionList.Positions)
        Assert.Equal(Indices.Select(Function(I) UVs(I)), Loaded.GetUVList.UVs)
        Assert.Equal(Indices.Select(Function(I) Normals(I)), Loaded.GetNormalList.Normals)
    End Sub

    <Fact>
    Public Sub OrdinaryOBJImportsAsTrianglesPerMaterialWithComputedNormals()
        Dim Path As String = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString & ".obj")
        File.WriteAllLines(Path, {"# a square without material, then a triangle of metal", "v 0 0 0", "v 1 0 0", "v 1 1 0", "v 0 1 0", "vt 0.5 0.25",
                                  "f 1/1 2/1 3/1 4/1", "usemtl metal", "f 1 3 4"})
        Dim Mesh As New MeshChunk(Nothing, Chunk._Identifier.Mesh) With {.Name = "mesh"}

        Try
            ' As the mesh panel's Import OBJ does.
            Dim OBJ As New DalnoZo.Model
            OBJ.LoadOBJ(Path)
            If OBJ.HasVertexNormals = False Then OBJ.UpdateVertexNormals()
            Mesh.LoadFromOBJ(OBJ)
        Finally
            File.Delete(Path)
        End Try

        Dim Groups As OldPrimGroupChunk() = Mesh.GetOldPrimGroups
        Assert.Equal({"", "metal"}, Groups.Select(Function(G) G.ShaderName))
        ' The square becomes the triangles 1 2 3 and 1 3 4, each turned round and mirrored in X.
        Assert.Equal({-1.0F, -1, 0, 0, -1, 0}, Groups(0).GetPositionList.Positions.Select(Function(P) P.X))
        Assert.Equal({1.0F, 0, 0, 1, 1, 0}, Groups(0).GetPositionList.Positions.Select(Function(P) P.Y))
        Assert.All(Groups(0).GetUVList.UVs, Sub(UV) Assert.Equal({0.5F, 0.25F}, {UV.X, UV.Y}))
        Assert.Null(Groups(1).GetUVList)
        ' Counter-clockwise in the XY plane, so every normal points along Z.
        Assert.All(Groups.SelectMany(Function(G) G.GetNormalList.Normals), Sub(Normal) Assert.Equal({0.0F, 0, 1}, {Normal.X, Normal.Y, Normal.Z}))
        Assert.Equal(3, Groups(1).GetNormalList.Normals.Length)
    End Sub

    <Fact>
    Public Sub DXT1ImageDataGivesABitmapOfItsColours()
        Dim Data As New ImageDataChunk(Nothing, Chunk._Identifier.ImageData) With {.ImageData = MakeDXT1()}

        Using Bitmap As Bitmap = Data.GetBitmap
            Assert.Equal(New Size(4, 4), Bitmap.Size)
            Assert.Equal(Color.Red.ToArgb, Bitmap.GetPixel(2, 0).ToArgb)
            Assert.Equal(Color.Blue.ToArgb, Bitmap.GetPixel(1, 1).ToArgb)
            Assert.Equal(Color.Red.ToArgb, Bitmap.GetPixel(3, 3).ToArgb)
        End Using
    End Sub

    ''' <summary>
    ''' A 4x4 .dds of one DXT1 block: red (the first colour) with its second row blue (the second).
    ''' </summary>
    Private Shared Function MakeDXT1() As Byte()
        Using Stream As New MemoryStream, Writer As New BinaryWriter(Stream)
            Writer.Write(Text.Encoding.ASCII.GetBytes("DDS "))
            ' Header size, flags (caps, height, width, pixel format, linear size), height, width, linear size.
            For Each Value In {124, &H81007, 4, 4, 8}
                Writer.Write(Value)
            Next
            Writer.Write(New Byte(13 * 4 - 1) {})
            ' Pixel format: size, flags (four CC), "DXT1", then no bit count or masks.
            Writer.Write(32)
            Writer.Write(4)
            Writer.Write(Text.Encoding.ASCII.GetBytes("DXT1"))
            Writer.Write(New Byte(5 * 4 - 1) {})
            ' Caps (texture), then the other caps and the reserved field.
            Writer.Write(&H1000)
            Writer.Write(New Byte(4 * 4 - 1) {})
            ' The block: red and blue as R5G6B5, then two index bits a pixel, one byte a row.
            Writer.Write(CUShort(&HF800))
            Writer.Write(CUShort(&H1F))
            Writer.Write(New Byte() {0, &H55, 0, 0})
            Writer.Flush()
            Return Stream.ToArray
        End Using
    End Function

    <Fact>
    Public Sub TransformPanelShowsBackTheRotationItsMatrixWasMadeWith()
        ' Y and Z over their whole range, X within a quarter turn either way.
        For Each Rotation In {New Vector3(0.5, -2.5, 3), New Vector3(-1.5, 3.1, -3.1F), New Vector3(0, 0, 0)}
            Dim Transform As New OldScenegraphTransformChunk(Nothing, Chunk._Identifier.OldScenegraphTransform) With {.Transform = DalnoZo.Util.CreateMatrix(New Vector3(1, -2, 3), Rotation)}

            Using Panel As New UIOldScenegraphTransform
                Panel.LoadChunk(Transform)

                Dim Shown = {Panel.NumericTextBox1, Panel.NumericTextBox2, Panel.NumericTextBox3, Panel.NumericTextBox4, Panel.NumericTextBox5, Panel.NumericTextBox6}.Select(Function(Box) Box.Value).ToArray
                Dim Typed = {1, -2, 3, Rotation.X, Rotation.Y, Rotation.Z}
                For I As Integer = 0 To 5
                    Assert.Equal(Typed(I), Shown(I), 5)
                Next
            End Using
        Next
    End Sub

End Class
