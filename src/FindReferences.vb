''' <summary>
''' Shows a list of found chunk references, where each display name in the list box sits at the same
''' index as its chunk in a parallel list, so the selected row maps straight to its chunk. Clicking
''' the button or double-clicking a row passes that chunk to GoToCallback when one is set, or passes
''' Nothing if no row is selected.
''' </summary>
Class FindReferences

    ''' <summary>
    ''' Must stay in step with ListBox1.Items. AddReference and Reset change both together, and
    ''' GetSelectedReference relies on that to index this list by the selected row.
    ''' </summary>
    Dim References As New List(Of P3D.Chunk)
    Public GoToCallback As Action(Of P3D.Chunk) = Nothing

    Public Sub AddReference(ByVal Reference As P3D.Chunk, ByVal Name As String)
        Me.ListBox1.Items.Add(Name)
        Me.References.Add(Reference)
    End Sub

    Public Sub Reset()
        Me.ListBox1.Items.Clear()
        Me.References.Clear()
    End Sub

    Public Function GetSelectedReference() As P3D.Chunk
        If Me.ListBox1.SelectedIndex < 0 Then Return Nothing
        Return Me.References.Item(Me.ListBox1.SelectedIndex)
    End Function

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Me.GoToCallback IsNot Nothing Then
            Me.GoToCallback.Invoke(Me.GetSelectedReference())
        End If
    End Sub

    Private Sub FindReferences_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub ListBox1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        If Me.GoToCallback IsNot Nothing Then
            Me.GoToCallback.Invoke(Me.GetSelectedReference())
        End If
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged

    End Sub

End Class
