''' <summary>
''' Panel for a whole Pure3D file chunk that shows a 3D preview and exports parts of it. LoadChunk
''' stores the chunk and refreshes the preview, and the Load handler gives the preview the editor's
''' loaded file. Button1 and Button2 export ground collision and static world meshes to OBJ, with
''' Button2 also writing an MTL. Button3 and Button4 save textures and sprites as PNG files into a
''' chosen folder.
''' </summary>
Friend Class UIPure3DFile : Inherits UI
    Public LoadedChunk As P3D.Pure3DFileChunk = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)
        LoadedChunk = Chunk
        UpdatePreview()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim SFD As New SaveFileDialog()
        SFD.Filter = "Wavefront OBJ Files (*.obj)|*.obj"

        If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim Model As New DalnoZo.Model()
            ' Every ground collision child goes into one shared Model under the group name
            ' "default", so all collision lands in a single OBJ.
            For Each Chunk In LoadedChunk.GetChildrenOfType(Of P3D.GroundCollisionChunk)(P3D.Chunk._Identifier.GroundCollision)
                Chunk.ConvertToOBJ(Model, "default")
            Next

            Model.SaveOBJ(SFD.FileName)
        End If
    End Sub

    Public Sub UpdatePreview()
        _3DView1.LoadModel(LoadedChunk)
    End Sub

    Private Sub UIPure3DFile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _3DView1.LoadedFile = GetPure3DEditor.LoadedFile
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim SFD As New SaveFileDialog()
        SFD.Filter = "Wavefront OBJ Files (*.obj)|*.obj"

        If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The MTL sits beside the OBJ with only the extension swapped, so "level.obj" gives
            ' "level.mtl".
            Dim MTLPath As String = IO.Path.ChangeExtension(SFD.FileName, "mtl")

            Dim Model As New DalnoZo.Model()
            For Each Chunk In LoadedChunk.GetChildrenOfType(Of P3D.StaticWorldMeshChunk)(P3D.Chunk._Identifier.StaticWorldMesh)
                ' Each world mesh's Mesh child supplies the prim groups, and each group is named
                ' after the world mesh chunk.
                For Each PrimGroup In Chunk.GetChildOfType(Of P3D.MeshChunk)(P3D.Chunk._Identifier.Mesh).GetOldPrimGroups
                    PrimGroup.ConvertToOBJ(Model, Chunk.Name)
                Next
            Next

            ' The MTL is written only after every prim group is in the Model, since it is built
            ' from the filled Model.
            Util.WriteMTLFile(MTLPath, LoadedChunk, Model)

            ' Normals are computed only when the Model lacks them, so existing normals are kept.
            If Model.HasVertexNormals(True, True, False, Nothing) = False Then
                Model.UpdateVertexNormals()
            End If

            ' Only the file name is stored, so the OBJ finds its MTL relative to its own folder.
            Model.MTLLib = IO.Path.GetFileName(MTLPath)
            Model.SaveOBJ(SFD.FileName)
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim FolderPath As String = Nothing
        If DalnoZo.Util.BrowseForFolder(Me, Nothing, Nothing, True, FolderPath, Nothing) = True Then
            For Each Chunk In LoadedChunk.GetChildrenOfType(Of P3D.TextureChunk)(P3D.Chunk._Identifier.Texture)
                Dim Texture As System.Drawing.Bitmap = Chunk.GetBitmap
                ' Each chunk name is filtered for use as a file name and ".png" is appended.
                ' Chunks with the same name overwrite one another, and each bitmap is disposed
                ' once saved.
                Texture.Save(IO.Path.Combine(FolderPath, DalnoZo.Util.FilterFileName(Chunk.Name, True) & ".png"), Drawing.Imaging.ImageFormat.Png)
                Texture.Dispose()
            Next
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim FolderPath As String = Nothing
        If DalnoZo.Util.BrowseForFolder(Me, Nothing, Nothing, True, FolderPath, Nothing) = True Then
            For Each Chunk In LoadedChunk.GetChildrenOfType(Of P3D.SpriteChunk)(P3D.Chunk._Identifier.Sprite)
                Dim Texture As System.Drawing.Bitmap = Chunk.GetBitmap
                Texture.Save(IO.Path.Combine(FolderPath, DalnoZo.Util.FilterFileName(Chunk.Name, True) & ".png"), Drawing.Imaging.ImageFormat.Png)
                Texture.Dispose()
            Next
        End If
    End Sub
End Class
