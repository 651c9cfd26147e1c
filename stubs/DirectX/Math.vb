' Stand-in for Managed DirectX 1.1 (Microsoft.DirectX): the vector and matrix math the editor uses,
' with Direct3D's row-vector, left-handed conventions.

Public Structure Vector2
    Public X As Single
    Public Y As Single

    Public Sub New(ByVal X As Single, ByVal Y As Single)
        Me.X = X
        Me.Y = Y
    End Sub
End Structure

Public Structure Vector3
    Public X As Single
    Public Y As Single
    Public Z As Single

    Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Me.X = X
        Me.Y = Y
        Me.Z = Z
    End Sub

    Public Function Length() As Single
        Return CSng(Math.Sqrt(X * X + Y * Y + Z * Z))
    End Function

    ''' <summary>
    ''' A zero vector stays zero.
    ''' </summary>
    Public Shared Function Normalize(ByVal v As Vector3) As Vector3
        If v.Length = 0 Then Return v
        Return (1 / v.Length) * v
    End Function

    Public Shared Operator +(ByVal a As Vector3, ByVal b As Vector3) As Vector3
        Return New Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
    End Operator

    Public Shared Operator -(ByVal a As Vector3, ByVal b As Vector3) As Vector3
        Return New Vector3(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
    End Operator

    Public Shared Operator -(ByVal v As Vector3) As Vector3
        Return New Vector3(-v.X, -v.Y, -v.Z)
    End Operator

    Public Shared Operator *(ByVal s As Single, ByVal v As Vector3) As Vector3
        Return New Vector3(s * v.X, s * v.Y, s * v.Z)
    End Operator

    Public Overrides Function ToString() As String
        Return String.Format("X: {0} Y: {1} Z: {2}", X, Y, Z)
    End Function
End Structure

Public Structure Quaternion
    Public X As Single
    Public Y As Single
    Public Z As Single
    Public W As Single

    Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single, ByVal W As Single)
        Me.X = X
        Me.Y = Y
        Me.Z = Z
        Me.W = W
    End Sub
End Structure

''' <summary>
''' Row-vector convention: a point is the row (x, y, z, 1) times the matrix, so the translation is
''' in M41..M43 and A * B applies A first.
''' </summary>
Public Structure Matrix
    Public M11, M12, M13, M14 As Single
    Public M21, M22, M23, M24 As Single
    Public M31, M32, M33, M34 As Single
    Public M41, M42, M43, M44 As Single

    Public Shared ReadOnly Property Identity As Matrix
        Get
            Dim m As New Matrix
            m.M11 = 1
            m.M22 = 1
            m.M33 = 1
            m.M44 = 1
            Return m
        End Get
    End Property

    Public Shared Function Translation(ByVal v As Vector3) As Matrix
        Dim m As Matrix = Identity
        m.M41 = v.X
        m.M42 = v.Y
        m.M43 = v.Z
        Return m
    End Function

    Public Shared Function RotationX(ByVal angle As Single) As Matrix
        Dim m As Matrix = Identity
        m.M22 = CSng(Math.Cos(angle))
        m.M23 = CSng(Math.Sin(angle))
        m.M32 = -m.M23
        m.M33 = m.M22
        Return m
    End Function

    Public Shared Function RotationY(ByVal angle As Single) As Matrix
        Dim m As Matrix = Identity
        m.M11 = CSng(Math.Cos(angle))
        m.M31 = CSng(Math.Sin(angle))
        m.M13 = -m.M31
        m.M33 = m.M11
        Return m
    End Function

    Public Shared Function PerspectiveFovLH(ByVal fieldOfViewY As Single, ByVal aspectRatio As Single, ByVal znearPlane As Single, ByVal zfarPlane As Single) As Matrix
        Dim m As New Matrix
        m.M22 = CSng(1 / Math.Tan(fieldOfViewY / 2))
        m.M11 = m.M22 / aspectRatio
        m.M33 = zfarPlane / (zfarPlane - znearPlane)
        m.M34 = 1
        m.M43 = -znearPlane * m.M33
        Return m
    End Function

    Public Shared Function LookAtLH(ByVal cameraPosition As Vector3, ByVal cameraTarget As Vector3, ByVal cameraUpVector As Vector3) As Matrix
        Dim z As Vector3 = Vector3.Normalize(cameraTarget - cameraPosition)
        Dim x As Vector3 = Vector3.Normalize(Cross(cameraUpVector, z))
        Dim y As Vector3 = Cross(z, x)
        Dim m As Matrix = Identity
        m.M11 = x.X : m.M12 = y.X : m.M13 = z.X
        m.M21 = x.Y : m.M22 = y.Y : m.M23 = z.Y
        m.M31 = x.Z : m.M32 = y.Z : m.M33 = z.Z
        m.M41 = -Dot(x, cameraPosition)
        m.M42 = -Dot(y, cameraPosition)
        m.M43 = -Dot(z, cameraPosition)
        Return m
    End Function

    Private Shared Function Cross(ByVal a As Vector3, ByVal b As Vector3) As Vector3
        Return New Vector3(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
    End Function

    Private Shared Function Dot(ByVal a As Vector3, ByVal b As Vector3) As Single
        Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
    End Function

    Public Shared Operator *(ByVal a As Matrix, ByVal b As Matrix) As Matrix
        Dim m As Matrix
        m.M11 = a.M11 * b.M11 + a.M12 * b.M21 + a.M13 * b.M31 + a.M14 * b.M41
        m.M12 = a.M11 * b.M12 + a.M12 * b.M22 + a.M13 * b.M32 + a.M14 * b.M42
        m.M13 = a.M11 * b.M13 + a.M12 * b.M23 + a.M13 * b.M33 + a.M14 * b.M43
        m.M14 = a.M11 * b.M14 + a.M12 * b.M24 + a.M13 * b.M34 + a.M14 * b.M44
        m.M21 = a.M21 * b.M11 + a.M22 * b.M21 + a.M23 * b.M31 + a.M24 * b.M41
        m.M22 = a.M21 * b.M12 + a.M22 * b.M22 + a.M23 * b.M32 + a.M24 * b.M42
        m.M23 = a.M21 * b.M13 + a.M22 * b.M23 + a.M23 * b.M33 + a.M24 * b.M43
        m.M24 = a.M21 * b.M14 + a.M22 * b.M24 + a.M23 * b.M34 + a.M24 * b.M44
        m.M31 = a.M31 * b.M11 + a.M32 * b.M21 + a.M33 * b.M31 + a.M34 * b.M41
        m.M32 = a.M31 * b.M12 + a.M32 * b.M22 + a.M33 * b.M32 + a.M34 * b.M42
        m.M33 = a.M31 * b.M13 + a.M32 * b.M23 + a.M33 * b.M33 + a.M34 * b.M43
        m.M34 = a.M31 * b.M14 + a.M32 * b.M24 + a.M33 * b.M34 + a.M34 * b.M44
        m.M41 = a.M41 * b.M11 + a.M42 * b.M21 + a.M43 * b.M31 + a.M44 * b.M41
        m.M42 = a.M41 * b.M12 + a.M42 * b.M22 + a.M43 * b.M32 + a.M44 * b.M42
        m.M43 = a.M41 * b.M13 + a.M42 * b.M23 + a.M43 * b.M33 + a.M44 * b.M43
        m.M44 = a.M41 * b.M14 + a.M42 * b.M24 + a.M43 * b.M34 + a.M44 * b.M44
        Return m
    End Operator
End Structure
