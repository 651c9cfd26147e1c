Friend Class UIHistory
    Inherits UI

    Public LoadedChunk As P3D.HistoryChunk = Nothing

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)
        ' Any chunk other than a HistoryChunk throws InvalidCastException here.
        LoadedChunk = Chunk

        TextBox1.Lines = LoadedChunk.History

    End Sub

    Private Sub TextBox1_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        ' Edits reach the chunk only when the box loses focus, not on each keystroke.
        LoadedChunk.History = TextBox1.Lines
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub
End Class
