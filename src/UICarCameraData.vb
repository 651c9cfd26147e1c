''' <summary>
''' Edits a car camera data chunk's values, each in its own numeric box.
''' </summary>
Friend Class UICarCameraData
    Inherits UI

    Public LoadedChunk As P3D.CarCameraDataChunk = Nothing

    Public Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)

        ' Assigned before the boxes are set, because the ValueChanged handler writes into
        ' LoadedChunk.
        LoadedChunk = Chunk
        NumericTextBox1.Value = LoadedChunk.Index
        NumericTextBox2.Value = LoadedChunk.Rotation
        NumericTextBox3.Value = LoadedChunk.Elevation
        NumericTextBox4.Value = LoadedChunk.Magnitude
        NumericTextBox5.Value = LoadedChunk.TargetOffset.X
        NumericTextBox6.Value = LoadedChunk.TargetOffset.Y
        NumericTextBox7.Value = LoadedChunk.TargetOffset.Z
    End Sub

    ''' <summary>
    ''' A change in any one box writes all seven values back to the chunk.
    ''' </summary>
    Private Sub NumericTextBox1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NumericTextBox1.ValueChanged, NumericTextBox2.ValueChanged, NumericTextBox3.ValueChanged, NumericTextBox4.ValueChanged, NumericTextBox5.ValueChanged, NumericTextBox6.ValueChanged, NumericTextBox7.ValueChanged
        LoadedChunk.Index = NumericTextBox1.Value
        LoadedChunk.Rotation = NumericTextBox2.Value
        LoadedChunk.Elevation = NumericTextBox3.Value
        LoadedChunk.Magnitude = NumericTextBox4.Value
        LoadedChunk.TargetOffset.X = NumericTextBox5.Value
        LoadedChunk.TargetOffset.Y = NumericTextBox6.Value
        LoadedChunk.TargetOffset.Z = NumericTextBox7.Value
    End Sub
End Class
