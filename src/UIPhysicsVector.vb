''' <summary>
''' Edits the X, Y and Z of a physics vector chunk through three numeric boxes. LoadChunk keeps the
''' chunk and copies its components into the boxes. Each box's ValueChanged handler writes its value
''' back into the chunk's Vector, so edits change the loaded chunk directly.
''' </summary>
Friend Class UIPhysicsVector : Inherits UI
    Public LoadedChunk As P3D.PhysicsVectorChunk = Nothing

    Public Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)

        LoadedChunk = Chunk
        NumericTextBox1.Value = LoadedChunk.Vector.X
        NumericTextBox2.Value = LoadedChunk.Vector.Y
        NumericTextBox3.Value = LoadedChunk.Vector.Z
    End Sub

#Region "Events"
    ''' <summary>
    ''' These handlers read LoadedChunk, so a value change before LoadChunk has run would meet
    ''' Nothing.
    ''' </summary>
    Private Sub NumericTextBox1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericTextBox1.ValueChanged
        LoadedChunk.Vector.X = NumericTextBox1.Value
    End Sub
    Private Sub NumericTextBox2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericTextBox2.ValueChanged
        LoadedChunk.Vector.Y = NumericTextBox2.Value
    End Sub
    Private Sub NumericTextBox3_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericTextBox3.ValueChanged
        LoadedChunk.Vector.Z = NumericTextBox3.Value
    End Sub
#End Region
End Class
