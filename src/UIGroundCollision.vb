''' <summary>
''' Displays a ground collision chunk in a 3D view and exports it as a Wavefront OBJ file. When the
''' form loads, the viewer gets the editor's loaded file. LoadChunk stores the chunk and passes it
''' to the viewer. The button converts that stored chunk into a new model and saves it.
''' </summary>
Friend Class UIGroundCollision
    Inherits UI

    Public LoadedChunk As P3D.GroundCollisionChunk = Nothing

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)
        LoadedChunk = Chunk
        _3DView1.LoadModel(LoadedChunk)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim SaveFileDialog As New SaveFileDialog()
        SaveFileDialog.Filter = "Wavefront OBJ Files (*.obj)|*.obj"
        If SaveFileDialog.ShowDialog() = DialogResult.OK Then
            Dim MyModel As New Model()
            ' LoadedChunk is set only by LoadChunk, so this export needs LoadChunk to have run
            ' first.
            LoadedChunk.ConvertToOBJ(MyModel, "default")
            MyModel.SaveOBJ(SaveFileDialog.FileName)
        End If
    End Sub

    Private Sub UIGroundCollision_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _3DView1.LoadedFile = GetPure3DEditor().LoadedFile
    End Sub
End Class
