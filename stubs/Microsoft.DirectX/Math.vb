' A stand-in for Managed DirectX, which cannot run here: the math types that DaFlakRenderer calls.
Namespace Microsoft.DirectX
  ''' <summary>
  ''' A 4x4 matrix in Direct3D's row-vector convention: a point is a row vector on the left, so a
  ''' translation sits in M41 to M43 and A * B applies A first.
  ''' </summary>
  Public Structure Matrix
    Public M11, M12, M13, M14 As Single
    Public M21, M22, M23, M24 As Single
    Public M31, M32, M33, M34 As Single
    Public M41, M42, M43, M44 As Single

    Public Shared ReadOnly Property Identity() As Matrix
      Get
        Return FromNumerics(Numerics.Matrix4x4.Identity)
      End Get
    End Property

    ''' <summary>
    ''' Appends Other: this matrix becomes this * Other, so Other's step runs after the earlier ones.
    ''' </summary>
    Public Sub Multiply(ByVal Other As Matrix)
      Assign(ToNumerics() * Other.ToNumerics())
    End Sub

    Public Shared Function Scaling(ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As Matrix
      Return FromNumerics(Numerics.Matrix4x4.CreateScale(X, Y, Z))
    End Function

    Public Shared Function Translation(ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As Matrix
      Return FromNumerics(Numerics.Matrix4x4.CreateTranslation(X, Y, Z))
    End Function

    ''' <summary>
    ''' Rotates about Z by Roll, then about X by Pitch, then about Y by Yaw.
    ''' </summary>
    Public Shared Function RotationYawPitchRoll(ByVal Yaw As Single, ByVal Pitch As Single, ByVal Roll As Single) As Matrix
      Return FromNumerics(Numerics.Matrix4x4.CreateFromYawPitchRoll(Yaw, Pitch, Roll))
    End Function

    ''' <summary>
    ''' Left-handed orthographic projection: Left to Right and Bottom to Top map to -1 to 1, ZNear to
    ''' ZFar to 0 to 1.
    ''' </summary>
    Public Shared Function OrthoOffCenterLH(ByVal Left As Single, ByVal Right As Single, ByVal Bottom As Single, ByVal Top As Single, ByVal ZNear As Single, ByVal ZFar As Single) As Matrix
      Dim objResult As Matrix = Identity
      objResult.M11 = 2 / (Right - Left)
      objResult.M22 = 2 / (Top - Bottom)
      objResult.M33 = 1 / (ZFar - ZNear)
      objResult.M41 = (Left + Right) / (Left - Right)
      objResult.M42 = (Top + Bottom) / (Bottom - Top)
      objResult.M43 = ZNear / (ZNear - ZFar)
      Return objResult
    End Function

    ''' <summary>
    ''' Left-handed perspective projection with a vertical field of view in radians.
    ''' </summary>
    Public Shared Function PerspectiveFovLH(ByVal FieldOfViewY As Single, ByVal AspectRatio As Single, ByVal ZNear As Single, ByVal ZFar As Single) As Matrix
      Dim sngYScale As Single = CSng(1 / Math.Tan(FieldOfViewY / 2))
      Dim objResult As Matrix
      objResult.M11 = sngYScale / AspectRatio
      objResult.M22 = sngYScale
      objResult.M33 = ZFar / (ZFar - ZNear)
      objResult.M34 = 1
      objResult.M43 = -ZNear * ZFar / (ZFar - ZNear)
      Return objResult
    End Function

    ''' <summary>
    ''' Left-handed view matrix: the camera at Eye looks along +Z towards At, with Up giving +Y.
    ''' </summary>
    Public Shared Function LookAtLH(ByVal Eye As Vector3, ByVal At As Vector3, ByVal Up As Vector3) As Matrix
      Dim objEye As Numerics.Vector3 = Eye.ToNumerics()
      Dim objZ As Numerics.Vector3 = Numerics.Vector3.Normalize(At.ToNumerics() - objEye)
      Dim objX As Numerics.Vector3 = Numerics.Vector3.Normalize(Numerics.Vector3.Cross(Up.ToNumerics(), objZ))
      Dim objY As Numerics.Vector3 = Numerics.Vector3.Cross(objZ, objX)
      Return FromNumerics(New Numerics.Matrix4x4(
        objX.X, objY.X, objZ.X, 0,
        objX.Y, objY.Y, objZ.Y, 0,
        objX.Z, objY.Z, objZ.Z, 0,
        -Numerics.Vector3.Dot(objX, objEye), -Numerics.Vector3.Dot(objY, objEye), -Numerics.Vector3.Dot(objZ, objEye), 1))
    End Function

    Private Function ToNumerics() As Numerics.Matrix4x4
      Return New Numerics.Matrix4x4(M11, M12, M13, M14, M21, M22, M23, M24, M31, M32, M33, M34, M41, M42, M43, M44)
    End Function

    Private Sub Assign(ByVal Value As Numerics.Matrix4x4)
      M11 = Value.M11 : M12 = Value.M12 : M13 = Value.M13 : M14 = Value.M14
      M21 = Value.M21 : M22 = Value.M22 : M23 = Value.M23 : M24 = Value.M24
      M31 = Value.M31 : M32 = Value.M32 : M33 = Value.M33 : M34 = Value.M34
      M41 = Value.M41 : M42 = Value.M42 : M43 = Value.M43 : M44 = Value.M44
    End Sub

    Private Shared Function FromNumerics(ByVal Value As Numerics.Matrix4x4) As Matrix
      Dim objResult As Matrix
      objResult.Assign(Value)
      Return objResult
    End Function
  End Structure

  Public Structure Vector3
    Public X, Y, Z As Single

    Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
      Me.X = X
      Me.Y = Y
      Me.Z = Z
    End Sub

    Friend Function ToNumerics() As Numerics.Vector3
      Return New Numerics.Vector3(X, Y, Z)
    End Function
  End Structure

  Public NotInheritable Class Geometry
    Public Shared Function DegreeToRadian(ByVal Degree As Single) As Single
      Return CSng(Degree * Math.PI / 180)
    End Function
  End Class
End Namespace
