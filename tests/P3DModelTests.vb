Imports Microsoft.DirectX

Public Class P3DModelTests

    <Fact>
    Public Sub SavedFileLoadsBackWithTheSameBytesTreeAndFields()
        Dim Sample As P3D.Pure3DFileChunk = SampleFile()
        Dim Bytes As Byte() = WriteBytes(Sample)

        Dim Loaded As P3D.Chunk = LoadBytes(Bytes)

        AssertSameTree(Sample, Loaded)
        Assert.Equal(Bytes, WriteBytes(Loaded))
    End Sub

    <Fact>
    Public Sub EveryIdentifierCreatesAChunkOfItsRegisteredClass()
        ' GetValues covers every member of _Identifier, so an identifier without a matching class
        ' fails here.
        For Each Identifier As Chunk._Identifier In [Enum].GetValues(GetType(Chunk._Identifier))
            Dim Created As Chunk = P3D.CreateChunk(Nothing, Identifier)
            Assert.Same(P3D.GetChunkType(Identifier), Created.GetType)
            Assert.Equal(Identifier, Created.Identifier)
        Next
    End Sub

    <Fact>
    Public Sub WrongAndCompressedSignaturesAreRefused()
        ' The first four bytes are the signature. Throws(Of Exception) needs exactly that type,
        ' carrying the "Incorrect signature." message.
        Dim Wrong = Assert.Throws(Of Exception)(Function() LoadBytes({1, 2, 3, 4, 0, 0, 0, 0}))
        Assert.Equal("Incorrect signature.", Wrong.Message)
        ' Bytes that start with "P3DZ" are refused with NotSupportedException, not with the
        ' wrong-signature error. The dots only fill out the prefix.
        Assert.Throws(Of NotSupportedException)(Function() LoadBytes(Text.Encoding.ASCII.GetBytes("P3DZ....")))
    End Sub

    <Fact>
    Public Sub HeaderShorterThanTheChunkPrefixIsRefused()
        Dim Root As New P3D.Pure3DFileChunk(Nothing)
        ' Twelve bytes of header data make the child's chunk length 24: 12 for the prefix and 12
        ' for the data.
        AddChild(Root, New DataChunk(Root, Chunk._Identifier.WorldInfo, New Byte(11) {}))
        ' The root's header length, read at offset 4, is where the first child starts. That
        ' child's header length is its second uint, 4 bytes further on.
        Dim Bytes As Byte() = WriteBytes(Root)
        ' The child's header length becomes 0 while its chunk length stays 24.
        BitConverter.GetBytes(0UI).CopyTo(Bytes, BitConverter.ToInt32(Bytes, 4) + 4)

        ' ThrowsAny also accepts derived exception types, so only the message is pinned.
        Assert.Equal("Header length is shorter than the chunk prefix.", Assert.ThrowsAny(Of Exception)(Function() LoadBytes(Bytes)).Message)
    End Sub

    <Fact>
    Public Sub HeaderThatOverrunsItsChunkIsKeptAsErrorChunk()
        Dim Root As New P3D.Pure3DFileChunk(Nothing)
        ' A physics vector needs 12 header bytes; this one has 8, so reading runs into the next chunk.
        AddChild(Root, New DataChunk(Root, Chunk._Identifier.PhysicsVector, {1, 2, 3, 4, 5, 6, 7, 8}))
        ' The world info chunk follows directly, so the physics vector's read runs into it.
        AddChild(Root, New DataChunk(Root, Chunk._Identifier.WorldInfo, {9}))
        Dim Bytes As Byte() = WriteBytes(Root)

        ' Loading does not throw. The failed chunk keeps its identifier, its exception and its raw
        ' bytes, and the chunk after it is still read.
        Dim Loaded As P3D.Chunk = LoadBytes(Bytes)

        Dim Failed = Assert.IsType(Of ErrorChunk)(Loaded.Children(0))
        Assert.Equal(Chunk._Identifier.PhysicsVector, Failed.Identifier)
        Assert.NotNull(Failed.Exception)
        Assert.Equal(New Byte() {1, 2, 3, 4, 5, 6, 7, 8}, Failed.Data)
        Assert.Equal(New Byte() {9}, Assert.IsType(Of WorldInfoChunk)(Loaded.Children(1)).Data)
        ' Writing the ErrorChunk's raw bytes back reproduces the file exactly.
        Assert.Equal(Bytes, WriteBytes(Loaded))
    End Sub

    <Fact>
    Public Sub NamePaddedOtherwiseThanWrittenGivesAWarning()
        Dim Root As New P3D.Pure3DFileChunk(Nothing)
        ' "abc" written by WriteString takes 4 bytes; here it takes 8.
        AddChild(Root, New DataChunk(Root, Chunk._Identifier.Light, {8, 97, 98, 99, 0, 0, 0, 0, 0, 42}))

        ' A length byte of 8 covers "abc" and five zero bytes, so reading ends at the 42, which is
        ' left as data.
        Dim Light = Assert.IsType(Of NamedDataChunk)(LoadBytes(WriteBytes(Root)).Children(0))

        Assert.Equal("abc", Light.Name)
        Assert.Equal(New Byte() {42}, Light.Data)
        Assert.Equal({"String padding differs from expected."}, Light.Warnings)
    End Sub

    <Fact>
    Public Sub TriggerCountIsCountedOnWriteAndCheckedOnRead()
        Dim Locator As New HitAndRunLocatorChunk(Nothing, Chunk._Identifier.HitAndRunLocator) With {.Name = "loc"}
        AddChild(Locator, New TriggerChunk(Locator, Chunk._Identifier.Trigger) With {.Name = "t"})
        Dim Bytes As Byte() = WriteBytes(Locator)
        ' The header length sits at offset 4, and the trigger count is the last uint of the
        ' header. Here it counts the one child, 1.
        Dim HeaderLength As Integer = BitConverter.ToInt32(Bytes, 4)
        Assert.Equal(1UI, BitConverter.ToUInt32(Bytes, HeaderLength - 4))

        ' The same header without its trigger child.
        Dim Root As New P3D.Pure3DFileChunk(Nothing)
        ' Skip(12) drops the identifier, header length and chunk length, keeping the header data,
        ' count 1 included. The chunk is then written again with no trigger child.
        AddChild(Root, New DataChunk(Root, Chunk._Identifier.HitAndRunLocator, Bytes.Skip(12).Take(HeaderLength - 12).ToArray))
        Dim Loaded As P3D.Chunk = LoadBytes(WriteBytes(Root)).Children(0)

        Assert.Equal({"Number of triggers differs from expected when reading locator chunk header."}, Loaded.Warnings)
        ' On write the count comes from the children, not from the value that was read, so it
        ' becomes 0.
        Assert.Equal(0UI, BitConverter.ToUInt32(WriteBytes(Loaded), HeaderLength - 4))
    End Sub

    <Fact>
    Public Sub PrimitiveGroupGivesItsVerticesAndTrianglesToThePreview()
        ' Child 2 of the sample is the mesh. Its first group holds three vertices and one
        ' triangle, with the shader named "shader".
        Dim Group = DirectCast(SampleFile().Children(2).Children(0), OldPrimGroupChunk)

        Dim Vertices As P3D.Vertex() = Group.Vertices
        Assert.Equal(3, Vertices.Length)
        Assert.Equal(New Vector3(1, 0, 0), Vertices(1).Position)
        Assert.Equal({CByte(6), CByte(7), CByte(8), CByte(5)}, {Vertices(1).Colour.Red, Vertices(1).Colour.Green, Vertices(1).Colour.Blue, Vertices(1).Colour.Alpha})
        Assert.Equal({0.0F, 0.0F}, {Vertices(1).UV(0).U, Vertices(1).UV(0).V})
        Dim Face As uint16array3 = Assert.Single(Group.TriangleList.Faces)
        Assert.Equal({0US, 2US, 1US}, {Face.A, Face.B, Face.C})
        Assert.Equal("shader", Group.TriangleList.Shader)

        ' A strip without an index list takes the positions in order, one triangle per index after
        ' the second; without colours the vertices are opaque white.
        Group.Children.RemoveAll(Function(Child) Not TypeOf Child Is PositionListChunk)
        ' Only the position list remains, so there are no index, colour or UV lists. Four
        ' positions give 4 - 2 = 2 strip triangles.
        Group.GetPositionList.Positions = {New Vector3, New Vector3, New Vector3, New Vector3}
        Group.PrimitiveType = OldPrimGroupChunk._PrimitiveType.TriangleStrip
        Assert.Equal({0US, 1US, 2US, 1US, 2US, 3US}, Group.TriangleList.Faces.SelectMany(Function(F) {F.A, F.B, F.C}))
        Assert.Equal(Byte.MaxValue, Group.Vertices(3).Colour.Alpha)
        Assert.Equal(Byte.MaxValue, Group.Vertices(3).Colour.Red)
    End Sub

    <Fact>
    Public Sub GroundCollisionGivesEachVertexTheNormalOfItsTriangle()
        ' Two triangles with one normal each. Vertex 1 appears only in the first triangle, so it
        ' gets (0, 0, 1); vertex 3 appears only in the second, so it gets (1, 0, 0).
        Dim Ground As New GroundCollisionChunk(Nothing, Chunk._Identifier.GroundCollision) With {
            .Positions = {New Vector3(0, 0, 0), New Vector3(1, 0, 0), New Vector3(0, 1, 0), New Vector3(0, 0, 1)},
            .Indices = {0UI, 1UI, 2UI, 0UI, 2UI, 3UI},
            .Normals = {New Vector3(0, 0, 1), New Vector3(1, 0, 0)}}

        Assert.Equal(New Vector3(0, 0, 1), Ground.Vertices(1).Normal)
        Assert.Equal(New Vector3(1, 0, 0), Ground.Vertices(3).Normal)
        Assert.Equal(2, Ground.PrimGroup.Faces.Length)
        ' Six indices make two faces, and the second keeps its index order 0, 2, 3.
        Assert.Equal({0US, 2US, 3US}, {Ground.PrimGroup.Faces(1).A, Ground.PrimGroup.Faces(1).B, Ground.PrimGroup.Faces(1).C})
    End Sub

End Class
