Imports System.ComponentModel

''' <summary>
''' The panel of every chunk type without one of its own. The grid lists the chunk's public fields
''' and properties, except those every chunk has, under their Description text where one is
''' given, and edits them in place.
''' </summary>
Friend Class UIData
    Inherits UI

    Public LoadedChunk As P3D.Chunk = Nothing

    Public Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)

        LoadedChunk = Chunk

        ' A chunk that failed to read also shows why.
        Dim ErrorChunk As P3D.ErrorChunk = TryCast(Chunk, P3D.ErrorChunk)
        Label1.Visible = ErrorChunk IsNot Nothing
        If ErrorChunk IsNot Nothing Then Label1.Text = ErrorChunk.Exception.Message

        PropertyGrid1.SelectedObject = New ChunkMembers(Chunk)
    End Sub

    ''' <summary>
    ''' What the grid sees instead of the chunk: its fields as well as its properties.
    ''' </summary>
    Private Class ChunkMembers
        Inherits CustomTypeDescriptor

        Private Chunk As P3D.Chunk

        Public Sub New(ByVal Chunk As P3D.Chunk)
            Me.Chunk = Chunk
        End Sub

        Public Overrides Function GetProperties(ByVal Attributes() As Attribute) As PropertyDescriptorCollection
            Dim Members As New List(Of PropertyDescriptor)
            For Each Field As Reflection.FieldInfo In Chunk.GetType.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                If Field.DeclaringType IsNot GetType(P3D.Chunk) Then Members.Add(New FieldDescriptor(Field))
            Next
            For Each [Property] As PropertyDescriptor In TypeDescriptor.GetProperties(Chunk, Attributes)
                If [Property].Description <> "" Then [Property] = TypeDescriptor.CreateProperty(Chunk.GetType, [Property], New DisplayNameAttribute([Property].Description))
                Members.Add([Property])
            Next
            Return New PropertyDescriptorCollection(Members.ToArray)
        End Function

        Public Overrides Function GetPropertyOwner(ByVal Descriptor As PropertyDescriptor) As Object
            Return Chunk
        End Function
    End Class

    ''' <summary>
    ''' A public field shown and edited as a property.
    ''' </summary>
    Private Class FieldDescriptor
        Inherits PropertyDescriptor

        Private Field As Reflection.FieldInfo

        Public Sub New(ByVal Field As Reflection.FieldInfo)
            MyBase.New(Field.Name, Attribute.GetCustomAttributes(Field))
            Me.Field = Field
        End Sub

        Public Overrides ReadOnly Property DisplayName() As String
            Get
                If Description <> "" Then Return Description
                Return Name
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return Field.DeclaringType
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return Field.IsInitOnly
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return Field.FieldType
            End Get
        End Property

        Public Overrides Function GetValue(ByVal Component As Object) As Object
            Return Field.GetValue(Component)
        End Function

        Public Overrides Sub SetValue(ByVal Component As Object, ByVal Value As Object)
            Field.SetValue(Component, Value)
        End Sub

        Public Overrides Function CanResetValue(ByVal Component As Object) As Boolean
            Return False
        End Function

        Public Overrides Sub ResetValue(ByVal Component As Object)
        End Sub

        Public Overrides Function ShouldSerializeValue(ByVal Component As Object) As Boolean
            Return False
        End Function
    End Class
End Class
