''' <summary>
''' Edits a physics inertia matrix chunk through six numeric text boxes. LoadChunk keeps the chunk
''' in LoadedChunk and copies its values into the boxes, and each box's ValueChanged handler writes
''' its value back into the matching field. The handlers assume LoadChunk ran first.
''' </summary>
Class UIPhysicsInertiaMatrix
    ''' <summary>
    ''' Stays Nothing until LoadChunk runs, and all six handlers write through it.
    ''' </summary>
    Public LoadedChunk As P3D.PhysicsInertiaMatrixChunk = Nothing

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)
        ' Stored before the boxes are filled, so any ValueChanged raised while filling writes to
        ' this chunk and not a previously loaded one.
        LoadedChunk = Chunk
        ' Boxes 1 to 3 take the components of the vector X, and boxes 4 to 6 take YY, YZ and ZZ.
        NumericTextBox1.Value = LoadedChunk.X.X
        NumericTextBox2.Value = LoadedChunk.X.Y
        NumericTextBox3.Value = LoadedChunk.X.Z
        NumericTextBox4.Value = LoadedChunk.YY
        NumericTextBox5.Value = LoadedChunk.YZ
        NumericTextBox6.Value = LoadedChunk.ZZ
    End Sub

    Private Sub NumericTextBox1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericTextBox1.ValueChanged
        LoadedChunk.X.X = NumericTextBox1.Value
    End Sub
    Private Sub NumericTextBox2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericTextBox2.ValueChanged
        LoadedChunk.X.Y = NumericTextBox2.Value
    End Sub

    Private Sub NumericTextBox3_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericTextBox3.ValueChanged
        LoadedChunk.X.Z = NumericTextBox3.Value
    End Sub

    Private Sub NumericTextBox4_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericTextBox4.ValueChanged
        LoadedChunk.YY = NumericTextBox4.Value
    End Sub
    Private Sub NumericTextBox5_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericTextBox5.ValueChanged
        LoadedChunk.YZ = NumericTextBox5.Value
    End Sub

    Private Sub NumericTextBox6_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericTextBox6.ValueChanged
        LoadedChunk.ZZ = NumericTextBox6.Value
    End Sub
End Class
