''' <summary>
''' Shows a chunk's transform as six number boxes (position X, Y, Z, then rotation X, Y, Z) and
''' writes edits back into it. LoadChunk casts the chunk and fills the boxes from the matrix. A
''' change in any box rebuilds the whole matrix from all six. The button copies a location read from
''' the game into the boxes and the matrix.
''' </summary>
Friend Class UIOldScenegraphTransform

    Inherits UI
    Public LoadedChunk As P3D.OldScenegraphTransformChunk = Nothing
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)

        ' CType throws if the chunk is not an OldScenegraphTransformChunk.
        LoadedChunk = CType(Chunk, P3D.OldScenegraphTransformChunk)

        Dim position = LoadedChunk.Transform.GetPosition
        Dim rotation = LoadedChunk.Transform.GetRotation

        NumericTextBox1.Value = position.X
        NumericTextBox2.Value = position.Y
        NumericTextBox3.Value = position.Z

        NumericTextBox4.Value = rotation.X
        NumericTextBox5.Value = rotation.Y
        NumericTextBox6.Value = rotation.Z
    End Sub

    ''' <summary>
    ''' Reads all six boxes rather than only the sender, so each edit replaces the full matrix;
    ''' LoadedChunk must already be set by LoadChunk.
    ''' </summary>
    Private Sub NumericTextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox1.ValueChanged, NumericTextBox2.ValueChanged, NumericTextBox3.ValueChanged, NumericTextBox4.ValueChanged, NumericTextBox5.ValueChanged, NumericTextBox6.ValueChanged
        LoadedChunk.Transform = DalnoZo.Util.CreateMatrix(New Microsoft.DirectX.Vector3(NumericTextBox1.Value, NumericTextBox2.Value, NumericTextBox3.Value), New Microsoft.DirectX.Vector3(NumericTextBox4.Value, NumericTextBox5.Value, NumericTextBox6.Value))
    End Sub

    Private Sub UIOldScenegraphTransform_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim pos, rot As Microsoft.DirectX.Vector3
        ' The boxes and the matrix are changed only when the game lookup returns True.
        If Util.GetLocationFromGame(pos, rot) Then
            NumericTextBox1.Value = pos.X
            NumericTextBox2.Value = pos.Y
            NumericTextBox3.Value = pos.Z
            NumericTextBox4.Value = rot.X
            NumericTextBox5.Value = rot.Y
            NumericTextBox6.Value = rot.Z
            LoadedChunk.Transform = DalnoZo.Util.CreateMatrix(New Microsoft.DirectX.Vector3(NumericTextBox1.Value, NumericTextBox2.Value, NumericTextBox3.Value), New Microsoft.DirectX.Vector3(NumericTextBox4.Value, NumericTextBox5.Value, NumericTextBox6.Value))
        End If
    End Sub

    Private Sub NumericTextBox4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericTextBox4.TextChanged

    End Sub
End Class
