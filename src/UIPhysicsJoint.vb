' Edits a physics joint chunk held by reference. LoadChunk stores the chunk and copies its six
' joint values into the numeric boxes. Each box's ValueChanged handler writes its value straight
' back into LoadedChunk, so LoadChunk must run before any edit, since LoadedChunk starts as
' Nothing.
Partial Class UIPhysicsJoint
    Public LoadedChunk As P3D.PhysicsJointChunk = Nothing
    Public Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)

        ' The implicit conversion throws InvalidCastException if the chunk is not a
        ' PhysicsJointChunk. The chunk is stored before the boxes are filled, so any ValueChanged
        ' raised while filling them finds a chunk to write to.
        LoadedChunk = Chunk

        NumericTextBox1.Value = LoadedChunk.Index
        NumericTextBox2.Value = LoadedChunk.Volume
        NumericTextBox3.Value = LoadedChunk.Stiffness
        NumericTextBox4.Value = LoadedChunk.MaxAngle
        NumericTextBox5.Value = LoadedChunk.MinAngle
        NumericTextBox6.Value = LoadedChunk.DOF
    End Sub

    Private Sub NumericTextBox1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox1.ValueChanged
        LoadedChunk.Index = NumericTextBox1.Value
    End Sub

    Private Sub NumericTextBox2_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox2.ValueChanged
        LoadedChunk.Volume = NumericTextBox2.Value
    End Sub

    Private Sub NumericTextBox3_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox3.ValueChanged
        LoadedChunk.Stiffness = NumericTextBox3.Value
    End Sub

    Private Sub NumericTextBox4_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox4.ValueChanged
        LoadedChunk.MaxAngle = NumericTextBox4.Value
    End Sub

    Private Sub NumericTextBox5_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox5.ValueChanged
        LoadedChunk.MinAngle = NumericTextBox5.Value
    End Sub

    Private Sub NumericTextBox6_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox6.ValueChanged
        LoadedChunk.DOF = NumericTextBox6.Value
    End Sub

    Private Sub UIPhysicsJoint_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
