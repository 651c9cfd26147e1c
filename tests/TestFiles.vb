Imports Microsoft.DirectX

''' <summary>
''' Builds chunk trees and .p3d bytes for the tests, through the program's own chunk classes.
''' </summary>
Friend Module TestFiles

    ''' <summary>
    ''' Serialises the whole tree under Chunk into memory, so a test can get a file's bytes without
    ''' touching disk.
    ''' </summary>
    Function WriteBytes(ByVal Chunk As P3D.Chunk) As Byte()
        Using Stream As New IO.MemoryStream
            Chunk.Write(Stream)
            Return Stream.ToArray
        End Using
    End Function

    ''' <summary>
    ''' Reads bytes made by WriteBytes back into a tree through the program's own loader, which
    ''' gives the other half of a write-then-read round trip.
    ''' </summary>
    Function LoadBytes(ByVal Bytes As Byte()) As P3D.Chunk
        Return P3D.LoadFile(New IO.MemoryStream(Bytes))
    End Function

    ''' <summary>
    ''' Returns the child with its own type T, so a caller can keep it as a parent for further
    ''' children or call its members, as the shader line below does with SetTextureParam. The parent
    ''' given to the child's constructor is separate from this Children.Add call.
    ''' </summary>
    Function AddChild(Of T As P3D.Chunk)(ByVal Parent As P3D.Chunk, ByVal Child As T) As T
        Parent.Children.Add(Child)
        Return Child
    End Function

    ''' <summary>
    ''' A file with a texture and its image, a shader, a mesh with a primitive group, a locator with a
    ''' trigger and a matrix, a scenegraph transform, a skeleton joint, physics data, car camera data,
    ''' and chunks kept as raw bytes, named and unnamed.
    ''' </summary>
    Function SampleFile() As P3D.Pure3DFileChunk
        ' The root has no parent, so Nothing is passed.
        Dim Root As New P3D.Pure3DFileChunk(Nothing)
        AddChild(Root, New TextureChunk(Root, New Bitmap(4, 4), "tex"))
        ' "tex" matches the texture chunk's name above, so the shader's texture parameter points
        ' at a chunk that is in the file.
        AddChild(Root, New ShaderChunk(Root, Chunk._Identifier.Shader) With {.Name = "shader", .PddiShaderName = "simple"}).SetTextureParam("TEX", "tex")

        Dim Mesh = AddChild(Root, New MeshChunk(Root, Chunk._Identifier.Mesh) With {.Name = "mesh"})
        ' The group names its shader as "shader", the name given to the shader chunk above.
        Dim Group = AddChild(Mesh, New OldPrimGroupChunk(Mesh, 0, "shader", OldPrimGroupChunk._PrimitiveType.TriangleList))
        AddChild(Group, New PositionListChunk(Group, {New Vector3(0, 0, 0), New Vector3(1, 0, 0), New Vector3(0, 1, 0)}))
        AddChild(Group, New ColourListChunk(Group, {Color.FromArgb(1, 2, 3, 4), Color.FromArgb(5, 6, 7, 8), Color.FromArgb(9, 10, 11, 12)}))
        ' The indices 0, 2, 1 stay within the three positions and colours, in a different order
        ' from the vertices.
        AddChild(Group, New IndexListChunk(Group, {0UI, 2UI, 1UI}))

        Dim Locator = AddChild(Root, New HitAndRunLocatorChunk(Root, Chunk._Identifier.HitAndRunLocator) With {.Name = "locator", .LocatorType = 3, .Position = New Vector3(1, 2, 3)})
        Locator.Data.AddRange({7UI, 8UI})
        AddChild(Locator, New TriggerChunk(Locator, Chunk._Identifier.Trigger) With {.Name = "trigger", .TriggerType = 1, .Size = New Vector3(4, 5, 6), .Matrix = Matrix.RotationY(1), .Position = New Vector3(7, 8, 9)})
        AddChild(Locator, New Locator2MatrixChunk(Locator, Chunk._Identifier.Locator2Matrix) With {.Matrix = Matrix.Translation(New Vector3(1, 2, 3))})

        Dim Transform = AddChild(Root, New OldScenegraphTransformChunk(Root, Chunk._Identifier.OldScenegraphTransform) With {.Name = "transform", .Transform = Matrix.RotationX(2)})
        AddChild(Transform, New OldScenegraphDrawableChunk(Transform, Chunk._Identifier.OldScenegraphDrawable) With {.Name = "drawable", .Data = {1, 0, 0, 0}})
        ' An empty Data array checks that zero-length data survives the round trip.
        Dim Skeleton = AddChild(Root, New SkeletonChunk(Root, Chunk._Identifier.Skeleton) With {.Name = "skeleton", .Data = {}})
        ' TwistAxis is negative, so a signed value is also covered.
        AddChild(Skeleton, New SkeletonJointChunk(Skeleton, Chunk._Identifier.SkeletonJoint) With {.Name = "joint", .Parent = 1, .DOF = 2, .FreeAxis = 3, .PrimaryAxis = 4, .SecondaryAxis = 5, .TwistAxis = -6, .RestPose = Matrix.Translation(New Vector3(3, 2, 1))})

        Dim Physics = AddChild(Root, New PhysicsObjectChunk(Root, Chunk._Identifier.PhysicsObject) With {.Name = "physics", .Version = 1, .MaterialName = "wood", .NumJoints = 1, .Volume = 2.5, .RestingSensitivity = 0.5})
        AddChild(Physics, New PhysicsJointChunk(Physics, Chunk._Identifier.PhysicsJoint) With {.Index = 1, .Volume = 2, .Stiffness = 3, .MaxAngle = 4, .MinAngle = 5, .DOF = 6})
        AddChild(Physics, New PhysicsVectorChunk(Physics, Chunk._Identifier.PhysicsVector) With {.Vector = New Vector3(1, 2, 3)})
        AddChild(Physics, New PhysicsInertiaMatrixChunk(Physics, Chunk._Identifier.PhysicsInertiaMatrix) With {.X = New Vector3(1, 2, 3), .YY = 4, .YZ = 5, .ZZ = 6})

        AddChild(Root, New CarCameraDataChunk(Root, Chunk._Identifier.CarCameraData) With {.Index = 2, .Rotation = 1, .Elevation = 2, .Magnitude = 3, .TargetOffset = New Vector3(0, 1, 0), .Data = {9, 9}})
        ' A light chunk kept as named raw bytes, while the world info below is unnamed raw bytes.
        AddChild(Root, New NamedDataChunk(Root, Chunk._Identifier.Light) With {.Name = "light", .Data = {1, 2, 3}})
        AddChild(Root, New WorldInfoChunk(Root, Chunk._Identifier.WorldInfo) With {.Data = {4, 5}})
        Return Root
    End Function

    ''' <summary>
    ''' Runs Action with the thread's culture set to Name, then puts the old culture back.
    ''' </summary>
    Sub InCulture(ByVal Name As String, ByVal Action As Action)
        ' The culture is saved first so the Finally block can restore it even when Action throws,
        ' and no culture change leaks into later code on the same thread.
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' If Name is not a known culture, this line throws before the Try, and the thread keeps
        ' its old culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(Name)
        Try
            Action()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
    End Sub

    ''' <summary>
    ''' Asserts that two trees have the same classes, identifiers and public field values, and that
    ''' reading Actual gave no warnings.
    ''' </summary>
    Sub AssertSameTree(ByVal Expected As P3D.Chunk, ByVal Actual As P3D.Chunk)
        Assert.Equal(Expected.GetType, Actual.GetType)
        Assert.Equal(Expected.Identifier, Actual.Identifier)
        ' Only Actual is checked for warnings, because Expected was built in code and not read
        ' from bytes.
        Assert.Empty(Actual.Warnings)
        For Each Field In Expected.GetType.GetFields
            ' Fields declared on P3D.Chunk itself are skipped, so only fields added by subclasses
            ' are compared.
            If Field.DeclaringType IsNot GetType(P3D.Chunk) Then
                Dim E As Object = Field.GetValue(Expected)
                Dim A As Object = Field.GetValue(Actual)
                ' Arrays and lists are compared item by item, because plain Equals on them
                ' compares references. A String is also IEnumerable but is excluded, so it is
                ' still compared as one value.
                If TypeOf E Is IEnumerable AndAlso TypeOf E IsNot String Then
                    Assert.Equal(CType(E, IEnumerable).Cast(Of Object), CType(A, IEnumerable).Cast(Of Object))
                Else
                    Assert.Equal(E, A)
                End If
            End If
        Next
        ' The counts must match before the loop, so Actual.Children(I) stays in range. Children
        ' are then matched by position, so order matters as well.
        Assert.Equal(Expected.Children.Count, Actual.Children.Count)
        For I As Integer = 0 To Expected.Children.Count - 1
            AssertSameTree(Expected.Children(I), Actual.Children(I))
        Next
    End Sub

End Module
