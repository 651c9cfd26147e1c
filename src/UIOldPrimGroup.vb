''' <summary>
''' A panel for an old primitive-group chunk. It shows the chunk's shader name and primitive type,
''' previews the chunk, and lets the user edit the shader name. It exports the chunk to OBJ plus
''' MTL, or rebuilds it from an OBJ after removing its existing primitive-group children. It can
''' also list top-level shader chunks whose name matches the shader field. LoadChunk stores
''' LoadedChunk, which every other handler uses, and the Load handler gives the preview the editor's
''' open file.
''' </summary>
Friend Class UIOldPrimGroup
    Inherits UI

    Public LoadedChunk As P3D.OldPrimGroupChunk = Nothing
    Public Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)

        LoadedChunk = Chunk

        TextBox1.Text = LoadedChunk.ShaderName
        ' 1 is shown as "Triangle strip" and 0 as "Triangle list". Any other value is shown as its
        ' number, so 4 appears as "4".
        TextBox2.Text = If(LoadedChunk.PrimitiveType = 1, _
            "Triangle strip", If(LoadedChunk.PrimitiveType = 0, _
                "Triangle list", LoadedChunk.PrimitiveType.ToString))

        UpdatePreview()
    End Sub

    Public Sub UpdatePreview()
        Try
            _3DView1.LoadModel(LoadedChunk)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TextureUI_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        _3DView1.LoadedFile = GetPure3DEditor.LoadedFile
    End Sub

    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        LoadedChunk.ShaderName = TextBox1.Text
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim sfd As New SaveFileDialog
        sfd.Filter = "Wavefront OBJ Files (*.obj)|*.obj"
        If sfd.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim MTLFile As String = IO.Path.ChangeExtension(sfd.FileName, "mtl")
            Dim OBJ As New Model
            ' Unlike the mesh export, this passes a one-element array holding "default" and
            ' suggests no file name.
            LoadedChunk.ConvertToOBJ(OBJ, New String() {"default"})
            Util.WriteMTLFile(MTLFile, GetPure3DEditor.LoadedFile, OBJ)
            OBJ.MTLLib = IO.Path.GetFileName(MTLFile)
            If OBJ.HasVertexNormals = False Then OBJ.UpdateVertexNormals()
            OBJ.SaveOBJ(sfd.FileName)
        End If
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim sfd As New OpenFileDialog
        sfd.Filter = "Wavefront OBJ Files (*.obj)|*.obj"
        If sfd.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim OBJ As New Model
            ' If the OBJ fails to load or to get normals, the error is shown and the handler
            ' returns before any child of the chunk is touched.
            Try
                OBJ.LoadOBJ(sfd.FileName)
                If OBJ.HasVertexNormals = False Then OBJ.UpdateVertexNormals()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
                Return
            End Try
            Dim i As Integer = 0
            ' The index only advances when nothing is removed, because removal shifts later items
            ' down. For [A, PG, PG, B]: i=0 keeps A; i=1 removes PG, giving [A, PG, B]; i=1
            ' removes PG, giving [A, B]; i=1 keeps B, and the loop ends.
            While i < LoadedChunk.Children.Count
                If LoadedChunk.Children.Item(i).GetType Is GetType(P3D.OldPrimGroupChunk) Or _
                LoadedChunk.Children.Item(i).GetType Is GetType(P3D.PrimGroupChunk) Then
                    LoadedChunk.Children.Remove(LoadedChunk.Children.Item(i))
                Else
                    i += 1
                End If
            End While
            LoadedChunk.LoadFromOBJ(OBJ, False, Nothing)
            GetPure3DEditor.ReloadChildren(LoadedChunk)
            UpdatePreview()
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        FindReferences.Reset()
        With GetPure3DEditor()
            FindReferences.GoToCallback = Sub(ByVal a) .SelectChunk(a)
            ' Only direct children of the file root are checked, and the match uses the field's
            ' current text, which may differ from ShaderName until the field loses focus.
            For i As Integer = 0 To .LoadedFile.Children.Count - 1
                If .LoadedFile.Children.Item(i).GetType Is GetType(P3D.ShaderChunk) Then
                    Dim Shader As P3D.ShaderChunk = .LoadedFile.Children.Item(i)
                    If Shader.Name = TextBox1.Text Then
                        FindReferences.AddReference(Shader, .GetDisplayName(Shader))
                    End If
                End If
            Next
            If FindReferences.Visible = True Then
                FindReferences.Focus()
            Else
                FindReferences.Show(Me)
            End If
        End With
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        ' An empty shader name leaves nothing to search for, so the find button is disabled.
        Button3.Enabled = TextBox1.Text.Length > 0
    End Sub

End Class
