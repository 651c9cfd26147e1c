''' <summary>
''' Base of every chunk panel. P3DEditor shows the panel registered for the selected chunk's type
''' and calls LoadChunk when it is shown, ApplyChunk before a save, copy or switch, and
''' UnloadChunk when it is dropped. Each panel declares its own LoadedChunk.
''' </summary>
Friend Class UI
    Inherits UserControl

    Public Overridable Sub LoadChunk(ByVal Chunk As P3D.Chunk)
    End Sub

    Public Overridable Sub ApplyChunk()
    End Sub

    Public Overridable Sub UnloadChunk()
    End Sub

    ''' <summary>
    ''' The editor form that hosts this panel.
    ''' </summary>
    Public Function GetPure3DEditor() As P3DEditor
        Return FindForm()
    End Function
End Class
