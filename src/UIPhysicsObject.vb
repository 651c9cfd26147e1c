' Shows a physics object chunk's material name, volume, resting sensitivity and joint count.
' LoadChunk stores the chunk and fills the boxes, then each control's handler writes edits back
' into LoadedChunk. Because of this, LoadChunk must be called before any edit.
Partial Class UIPhysicsObject
    Public LoadedChunk As P3D.PhysicsObjectChunk = Nothing
    Public Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)

        ' Stored before the controls are filled, so handlers fired during filling have a chunk to
        ' write to.
        LoadedChunk = Chunk

        TextBox1.Text = LoadedChunk.MaterialName
        NumericTextBox1.Value = LoadedChunk.Volume
        NumericTextBox2.Value = LoadedChunk.RestingSensitivity
        NumericTextBox3.Value = LoadedChunk.NumJoints
    End Sub

    ''' <summary>
    ''' The name is written back only when the box loses focus, not on each keystroke.
    ''' </summary>
    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        LoadedChunk.MaterialName = TextBox1.Text
    End Sub

    Private Sub NumericTextBox1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox1.ValueChanged
        LoadedChunk.Volume = NumericTextBox1.Value
    End Sub

    Private Sub NumericTextBox2_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox2.ValueChanged
        LoadedChunk.RestingSensitivity = NumericTextBox2.Value
    End Sub

    Private Sub NumericTextBox3_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox3.ValueChanged
        LoadedChunk.NumJoints = NumericTextBox3.Value
    End Sub

    Private Sub UIPhysicsObject_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
