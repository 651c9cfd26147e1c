''' <summary>
''' A panel that edits one image chunk. LoadChunk stores the chunk and a filtered name, enables the
''' buttons the chunk supports and refreshes the preview. Import writes a checked PNG into the chunk
''' and has the editor reload its children. Export saves the chunk's bitmap as a PNG. Search lists
''' the shaders whose texture parameters name this chunk, and picking one selects it in the editor.
''' </summary>
Class UITexture
    Inherits UI

    ' Texture stuff
    Public LoadedChunk As P3D.IImageChunk = Nothing
    Public LoadedName As String = ""

    Private Sub UpdatePreview()

        ' Disposes the old preview before replacing it, so repeated updates don't keep old bitmaps
        ' alive.
        If Not FixedPanel1.Image Is Nothing Then
            FixedPanel1.Image.Dispose()
            FixedPanel1.Image = Nothing
        End If

        If Not LoadedChunk Is Nothing Then

            Dim bmp As Bitmap = LoadedChunk.GetBitmap()
            If Not bmp Is Nothing Then
                FixedPanel1.Image = bmp
            End If

        End If

    End Sub

    Public Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)

        LoadedChunk = Chunk
        ' A Nothing chunk keeps the previous LoadedName. The cast assumes any chunk given is a
        ' NamedChunk.
        If Not Chunk Is Nothing Then LoadedName = DalnoZo.Util.FilterFileName(CType(Chunk, P3D.NamedChunk).Name, True)

        ' With no chunk the whole panel is disabled, and the button states are left as they were.
        Enabled = (Not LoadedChunk Is Nothing)
        If Enabled Then

            Button1.Enabled = True
            Button2.Enabled = LoadedChunk.CanGetBitmap()

            ' This is an exact type match, so subclasses of these types don't enable the search.
            Button3.Enabled = (Chunk.GetType() Is GetType(P3D.TextureChunk) OrElse Chunk.GetType() Is GetType(P3D.SpriteChunk))

            FixedPanel1.Enabled = Button2.Enabled

        End If

        UpdatePreview()
    End Sub

    ' Import
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim ofd As New OpenFileDialog
        ofd.Filter = "Portable Network Graphics (*.png)|*.png"
        ofd.FileName = DalnoZo.Util.FilterFileName(LoadedName, True)
        ofd.DefaultExt = "png"
        If ofd.ShowDialog() = DialogResult.OK Then
            Dim NewBitmap As Bitmap = System.Drawing.Image.FromFile(ofd.FileName)
            ' An image that fails the dimension check is not applied. It is disposed on both
            ' paths.
            If Util.CheckDimensions(NewBitmap, True) Then

                LoadedChunk.SetBitmap(NewBitmap)
                ' The children are reloaded before the preview, so the preview shows the new data.
                GetPure3DEditor().ReloadChildren(LoadedChunk)
                UpdatePreview()

            End If
            NewBitmap.Dispose()
        End If
        ofd.Dispose()
    End Sub

    ' Export
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim sfd As New SaveFileDialog
        sfd.FileName = DalnoZo.Util.FilterFileName(LoadedName, True)
        If LoadedChunk.CanGetBitmap() Then
            sfd.Filter = "Portable Network Graphics (*.png)|*.png"
            sfd.DefaultExt = "png"
            If sfd.ShowDialog() = DialogResult.OK Then

                Dim Bitmap As Bitmap = LoadedChunk.GetBitmap()
                Bitmap.Save(sfd.FileName)
                Bitmap.Dispose()

            End If
        End If
        sfd.Dispose()
    End Sub

    ' Search
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Clears earlier results before the new search.
        FindReferences.Reset()

        With GetPure3DEditor()
            FindReferences.GoToCallback = AddressOf .SelectChunk
            ' Only direct children of the loaded file are scanned.
            For I = 0 To .LoadedFile.Children.Count - 1
                If .LoadedFile.Children(I).GetType() Is GetType(P3D.ShaderChunk) Then

                    Dim Shader As P3D.ShaderChunk = .LoadedFile.Children(I)
                    ' OrElse adds a shader once, even when both TEX and REFL match.
                    If Shader.GetTextureParam("TEX", Nothing) = CType(LoadedChunk, P3D.NamedChunk).Name OrElse _
                        Shader.GetTextureParam("REFL", Nothing) = CType(LoadedChunk, P3D.NamedChunk).Name Then

                        FindReferences.AddReference(Shader, .GetDisplayName(Shader))

                    End If

                End If
            Next
        End With

        ' An already open window is focused rather than shown again.
        If FindReferences.Visible Then
            FindReferences.Focus()
        Else
            FindReferences.Show(Me)
        End If
    End Sub

    Private Sub UITexture_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
