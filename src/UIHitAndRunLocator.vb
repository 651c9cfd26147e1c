''' <summary>
''' Edits a locator chunk's position, which is shown in three numeric boxes.
''' </summary>
Friend Class UIHitAndRunLocator
    Inherits UI

    Public LoadedChunk As P3D.HitAndRunLocatorChunk = Nothing

    Public Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)

        ' Assigned before the boxes are set, because the ValueChanged handler writes into
        ' LoadedChunk.
        LoadedChunk = Chunk
        NumericTextBox1.Value = LoadedChunk.Position.X
        NumericTextBox2.Value = LoadedChunk.Position.Y
        NumericTextBox3.Value = LoadedChunk.Position.Z
    End Sub

    Private Sub NumericTextBox1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NumericTextBox1.ValueChanged, NumericTextBox2.ValueChanged, NumericTextBox3.ValueChanged
        LoadedChunk.Position.X = NumericTextBox1.Value
        LoadedChunk.Position.Y = NumericTextBox2.Value
        LoadedChunk.Position.Z = NumericTextBox3.Value
    End Sub
End Class
