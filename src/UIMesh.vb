' A panel for a mesh chunk, which can be a skin chunk. It shows the mesh in a 3D preview and lets
' the user edit a skin's skeleton name. It can export the mesh to OBJ plus MTL, rebuild it from an
' imported OBJ, and list chunks in the file that share its name. LoadChunk must run before any
' handler, because every handler works on the LoadedChunk it stores. The Load handler gives the
' preview the editor's open file.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Friend Class UIMesh
    Inherits UI

    Public LoadedChunk As P3D.MeshChunk = Nothing
    Public Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)

        LoadedChunk = Chunk

        ' The type test is exact, so only a chunk whose runtime type is SkinChunk itself enables
        ' the skeleton-name field.
        TextBox1.Enabled = LoadedChunk.GetType Is GetType(P3D.SkinChunk)
        Label1.Enabled = TextBox1.Enabled
        If LoadedChunk.GetType Is GetType(P3D.SkinChunk) Then
            TextBox1.Text = CType(LoadedChunk, P3D.SkinChunk).SkeletonName
        End If

        UpdatePreview()
    End Sub

    ''' <summary>
    ''' A disabled TextBox cannot take focus, so this only fires when the field was enabled, which
    ''' means the chunk is a SkinChunk and the cast succeeds.
    ''' </summary>
    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        CType(LoadedChunk, P3D.SkinChunk).SkeletonName = TextBox1.Text
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim sfd As New SaveFileDialog
        sfd.Filter = "Wavefront OBJ Files (*.obj)|*.obj"
        sfd.FileName = DalnoZo.Util.FilterFileName(LoadedChunk.Name, True) & ".obj"
        If sfd.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The MTL file goes next to the OBJ with the same base name, so "car.obj" gets
            ' "car.mtl".
            Dim MTLFile As String = IO.Path.ChangeExtension(sfd.FileName, "mtl")
            Dim OBJ As New Model
            LoadedChunk.ConvertToOBJ(OBJ)
            ' The MTL file is written from the model filled by ConvertToOBJ, before any normals
            ' are added.
            Util.WriteMTLFile(MTLFile, GetPure3DEditor.LoadedFile, OBJ)
            If OBJ.HasVertexNormals = False Then OBJ.UpdateVertexNormals()
            ' Only the file name is stored, so the OBJ finds its MTL relative to its own folder.
            OBJ.MTLLib = IO.Path.GetFileName(MTLFile)
            OBJ.SaveOBJ(sfd.FileName)
        End If
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim sfd As New OpenFileDialog
        sfd.FileName = DalnoZo.Util.FilterFileName(LoadedChunk.Name, True) & ".obj"
        sfd.Filter = "Wavefront OBJ Files (*.obj)|*.obj"
        If sfd.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim OBJ As New Model
            OBJ.LoadOBJ(sfd.FileName)
            If OBJ.HasVertexNormals = False Then OBJ.UpdateVertexNormals()
            LoadedChunk.LoadFromOBJ(OBJ)
            ' Refreshes the editor's view of the chunk's children, which LoadFromOBJ may have
            ' changed, before the preview is redrawn.
            GetPure3DEditor.ReloadChildren(LoadedChunk)
            UpdatePreview()
        End If
    End Sub

    ''' <summary>
    ''' Exceptions from the 3D view are swallowed, so a mesh it cannot draw does not stop the panel
    ''' from loading or importing.
    ''' </summary>
    Public Sub UpdatePreview()
        Try
            _3DView1.LoadModel(LoadedChunk)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub UIMesh_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        _3DView1.LoadedFile = GetPure3DEditor.LoadedFile
    End Sub

    ''' <summary>
    ''' A depth-first walk that starts at Parent and visits every descendant. It adds each composite
    ''' drawable prop, old scenegraph transform or composite drawable skin whose name equals the
    ''' loaded mesh's name. Other chunk types are only descended into.
    ''' </summary>
    Private Sub ScanChildren(ByVal Parent As P3D.Chunk, ByRef References As FindReferences, ByVal Editor As P3DEditor)
        Dim Drawable As P3D.CompositeDrawablePropChunk
        Dim Transform As P3D.OldScenegraphTransformChunk
        Dim Skin As P3D.CompositeDrawableSkinChunk

        If Parent.GetType Is GetType(P3D.CompositeDrawablePropChunk) Then
            Drawable = CType(Parent, P3D.CompositeDrawablePropChunk)
            If Drawable.Name = LoadedChunk.Name Then
                References.AddReference(Drawable, Editor.GetDisplayName(Drawable))
            End If
        ElseIf Parent.GetType Is GetType(P3D.OldScenegraphTransformChunk) Then
            Transform = CType(Parent, P3D.OldScenegraphTransformChunk)
            If Transform.Name = LoadedChunk.Name Then
                References.AddReference(Transform, Editor.GetDisplayName(Transform))
            End If
        ElseIf Parent.GetType Is GetType(P3D.CompositeDrawableSkinChunk) Then
            Skin = CType(Parent, P3D.CompositeDrawableSkinChunk)
            If Skin.Name = LoadedChunk.Name Then
                References.AddReference(Skin, Editor.GetDisplayName(Skin))
            End If
        End If

        For i As Integer = 0 To Parent.Children.Count - 1
            ScanChildren(Parent.Children.Item(i), References, Editor)
        Next
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        FindReferences.Reset()
        With GetPure3DEditor()
            ' Choosing a result in the references window selects that chunk in the editor.
            FindReferences.GoToCallback = Sub(ByVal a) .SelectChunk(a)
            ' The search starts at the root of the open file, so matches at any depth are found.
            ScanChildren(.LoadedFile, FindReferences, GetPure3DEditor)
            If FindReferences.Visible = True Then
                FindReferences.Focus()
            Else
                FindReferences.Show(Me)
            End If
        End With
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub
End Class
