' Stand-in for Managed DirectX (namespace Microsoft.DirectX): the vector and matrix types that
' MineLin calls, with the real Direct3D arithmetic (row vectors, left-handed).
Namespace Microsoft.DirectX

    Public Structure Vector3
        Public X, Y, Z As Single

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Structure

    Public Structure Matrix
        Public M11, M12, M13, M14, M21, M22, M23, M24, M31, M32, M33, M34, M41, M42, M43, M44 As Single

        ''' <summary>
        ''' Private in this stub; the real Matrix offers Identity as a public shared member, so code
        ''' built against this stub cannot reach it.
        ''' </summary>
        Private Shared Function Identity() As Matrix
            Dim m As New Matrix
            m.M11 = 1 : m.M22 = 1 : m.M33 = 1 : m.M44 = 1
            Return m
        End Function

        Public Shared Function Translation(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
            Dim m As Matrix = Identity()
            m.M41 = x : m.M42 = y : m.M43 = z
            Return m
        End Function

        Public Shared Function Scaling(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
            Dim m As New Matrix
            m.M11 = x : m.M22 = y : m.M33 = z : m.M44 = 1
            Return m
        End Function

        Public Shared Function Multiply(ByVal left As Matrix, ByVal right As Matrix) As Matrix
            Dim a As Single(,) = left.ToArray(), b As Single(,) = right.ToArray(), c(3, 3) As Single
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    For k As Integer = 0 To 3
                        c(i, j) += a(i, k) * b(k, j)
                    Next
                Next
            Next
            Return FromArray(c)
        End Function

        ''' <summary>Rotation by angle radians about axis, clockwise looking from the axis towards the origin.</summary>
        Public Shared Function RotationAxis(ByVal axis As Vector3, ByVal angle As Single) As Matrix
            Dim v As Vector3 = Normalize(axis)
            Dim c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle)), t As Single = 1 - c
            Dim m As Matrix = Identity()
            m.M11 = t * v.X * v.X + c : m.M12 = t * v.X * v.Y + s * v.Z : m.M13 = t * v.X * v.Z - s * v.Y
            m.M21 = t * v.X * v.Y - s * v.Z : m.M22 = t * v.Y * v.Y + c : m.M23 = t * v.Y * v.Z + s * v.X
            m.M31 = t * v.X * v.Z + s * v.Y : m.M32 = t * v.Y * v.Z - s * v.X : m.M33 = t * v.Z * v.Z + c
            Return m
        End Function

        Public Shared Function LookAtLH(ByVal eye As Vector3, ByVal target As Vector3, ByVal up As Vector3) As Matrix
            Dim zAxis As Vector3 = Normalize(New Vector3(target.X - eye.X, target.Y - eye.Y, target.Z - eye.Z))
            Dim xAxis As Vector3 = Normalize(Cross(up, zAxis))
            Dim yAxis As Vector3 = Cross(zAxis, xAxis)
            Dim m As Matrix = Identity()
            m.M11 = xAxis.X : m.M12 = yAxis.X : m.M13 = zAxis.X
            m.M21 = xAxis.Y : m.M22 = yAxis.Y : m.M23 = zAxis.Y
            m.M31 = xAxis.Z : m.M32 = yAxis.Z : m.M33 = zAxis.Z
            m.M41 = -Dot(xAxis, eye) : m.M42 = -Dot(yAxis, eye) : m.M43 = -Dot(zAxis, eye)
            Return m
        End Function

        Public Shared Function PerspectiveFovLH(ByVal fieldOfView As Single, ByVal aspect As Single, ByVal near As Single, ByVal far As Single) As Matrix
            Dim yScale As Single = CSng(1 / Math.Tan(fieldOfView / 2))
            Dim m As New Matrix
            m.M11 = yScale / aspect : m.M22 = yScale
            m.M33 = far / (far - near) : m.M34 = 1
            m.M43 = -near * far / (far - near)
            Return m
        End Function

        Private Function ToArray() As Single(,)
            Return New Single(,) {{M11, M12, M13, M14}, {M21, M22, M23, M24}, {M31, M32, M33, M34}, {M41, M42, M43, M44}}
        End Function

        Private Shared Function FromArray(ByVal c As Single(,)) As Matrix
            Dim m As New Matrix
            m.M11 = c(0, 0) : m.M12 = c(0, 1) : m.M13 = c(0, 2) : m.M14 = c(0, 3)
            m.M21 = c(1, 0) : m.M22 = c(1, 1) : m.M23 = c(1, 2) : m.M24 = c(1, 3)
            m.M31 = c(2, 0) : m.M32 = c(2, 1) : m.M33 = c(2, 2) : m.M34 = c(2, 3)
            m.M41 = c(3, 0) : m.M42 = c(3, 1) : m.M43 = c(3, 2) : m.M44 = c(3, 3)
            Return m
        End Function

        ''' <summary>
        ''' Cross, Dot and Normalize are private helpers of Matrix in this stub; the real library
        ''' offers them as public shared members of Vector3.
        ''' </summary>
        Private Shared Function Cross(ByVal a As Vector3, ByVal b As Vector3) As Vector3
            Return New Vector3(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
        End Function

        Private Shared Function Dot(ByVal a As Vector3, ByVal b As Vector3) As Single
            Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
        End Function

        Private Shared Function Normalize(ByVal a As Vector3) As Vector3
            Dim l As Single = CSng(Math.Sqrt(Dot(a, a)))
            Return New Vector3(a.X / l, a.Y / l, a.Z / l)
        End Function
    End Structure

End Namespace
