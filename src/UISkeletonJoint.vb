' Edits a skeleton joint's rest pose and parent index through seven numeric boxes. LoadChunk
' copies the position, rotation and parent into the boxes, and any box change rebuilds the whole
' pose from boxes one to six and writes the parent back.
Imports Microsoft.DirectX

Friend Class UISkeletonJoint
    Inherits UI

    Public LoadedChunk As P3D.SkeletonJointChunk = Nothing

    Public Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)

        ' This is set before the boxes are filled, so any change handler fired by the fills
        ' already finds a chunk.
        LoadedChunk = Chunk

        ' Both vectors are read once up front, so a handler that rewrites RestPose during the fill
        ' cannot alter the values still to be copied.
        Dim Position As Vector3 = LoadedChunk.RestPose.GetPosition
        Dim Rotation As Vector3 = LoadedChunk.RestPose.GetRotation

        NumericTextBox1.Value = Position.X
        NumericTextBox2.Value = Position.Y
        NumericTextBox3.Value = Position.Z

        NumericTextBox4.Value = Rotation.X
        NumericTextBox5.Value = Rotation.Y
        NumericTextBox6.Value = Rotation.Z

        NumericTextBox7.Value = LoadedChunk.Parent
    End Sub

    ''' <summary>
    ''' Despite its name, this handler runs on every value change of all seven boxes.
    ''' </summary>
    Private Sub NumericTextBox1_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles NumericTextBox4.ValueChanged, NumericTextBox3.ValueChanged, NumericTextBox2.ValueChanged, NumericTextBox1.ValueChanged, NumericTextBox5.ValueChanged, NumericTextBox6.ValueChanged, NumericTextBox7.ValueChanged
        LoadedChunk.RestPose = DalnoZo.Util.CreateMatrix( _
            New Vector3(NumericTextBox1.Value, NumericTextBox2.Value, NumericTextBox3.Value), _
            New Vector3(NumericTextBox4.Value, NumericTextBox5.Value, NumericTextBox6.Value))
        LoadedChunk.Parent = CType(NumericTextBox7.Value, UInteger)
    End Sub

    Private Sub UISkeletonJoint_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

    End Sub
End Class
