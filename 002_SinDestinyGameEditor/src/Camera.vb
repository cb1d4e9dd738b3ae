Imports Microsoft.Xna.Framework

''' <summary>
''' Orbit camera. Orientation is the view's rotation; the view matrix adds the eye's position, and
''' the axes are the view matrix's first three columns (ZAxis points from the target to the eye).
''' </summary>
Public Class Camera
    Implements ICamera

    Public Enum Behavior
        Orbit
    End Enum

    Private m_orientation As Quaternion = Quaternion.Identity
    Private m_eye As Vector3
    Private m_target As Vector3
    Private m_viewMatrix As Matrix = Matrix.Identity
    Private m_projMatrix As Matrix = Matrix.Identity

    Public Property CurrentBehavior As Behavior

    ''' <summary>
    ''' The eye's distance from the target, kept by Rotate and set by Zoom.
    ''' </summary>
    Public Property OrbitOffsetDistance As Single

    Public Property Orientation() As Quaternion Implements ICamera.Orientation
        Get
            Return m_orientation
        End Get
        Set(ByVal value As Quaternion)
            m_orientation = Quaternion.Normalize(value)
            UpdateViewMatrix(False)
        End Set
    End Property

    Public Property Position() As Vector3 Implements ICamera.Position
        Get
            Return m_eye
        End Get
        Set(ByVal value As Vector3)
            m_eye = value
            UpdateViewMatrix(False)
        End Set
    End Property

    Public ReadOnly Property ProjectionMatrix() As Matrix Implements ICamera.ProjectionMatrix
        Get
            Return m_projMatrix
        End Get
    End Property

    Public ReadOnly Property ViewDirection() As Vector3 Implements ICamera.ViewDirection
        Get
            Return -ZAxis
        End Get
    End Property

    Public ReadOnly Property ViewMatrix() As Matrix Implements ICamera.ViewMatrix
        Get
            Return m_viewMatrix
        End Get
    End Property

    Public ReadOnly Property ViewProjectionMatrix() As Matrix Implements ICamera.ViewProjectionMatrix
        Get
            Return m_viewMatrix * m_projMatrix
        End Get
    End Property

    Public ReadOnly Property XAxis() As Vector3 Implements ICamera.XAxis
        Get
            Return New Vector3(m_viewMatrix.M11, m_viewMatrix.M21, m_viewMatrix.M31)
        End Get
    End Property

    Public ReadOnly Property YAxis() As Vector3 Implements ICamera.YAxis
        Get
            Return New Vector3(m_viewMatrix.M12, m_viewMatrix.M22, m_viewMatrix.M32)
        End Get
    End Property

    Public ReadOnly Property ZAxis() As Vector3 Implements ICamera.ZAxis
        Get
            Return New Vector3(m_viewMatrix.M13, m_viewMatrix.M23, m_viewMatrix.M33)
        End Get
    End Property

    Public Sub LookAt(ByVal target As Vector3) Implements ICamera.LookAt
        LookAt(m_eye, target, YAxis)
    End Sub

    Public Sub LookAt(ByVal eye As Vector3, ByVal target As Vector3, ByVal up As Vector3) Implements ICamera.LookAt
        m_eye = eye
        m_target = target
        Orientation = Quaternion.CreateFromRotationMatrix(Matrix.CreateLookAt(eye, target, up))
    End Sub

    ''' <summary>
    ''' Moves the eye along the camera's right, up and view directions.
    ''' </summary>
    Public Sub Move(ByVal dx As Single, ByVal dy As Single, ByVal dz As Single) Implements ICamera.Move
        Position = m_eye + XAxis * dx + YAxis * dy + ViewDirection * dz
    End Sub

    Public Sub Move(ByVal direction As Vector3, ByVal distance As Vector3) Implements ICamera.Move
        Position = m_eye + New Vector3(direction.X * distance.X, direction.Y * distance.Y, direction.Z * distance.Z)
    End Sub

    Public Sub Perspective(ByVal fovx As Single, ByVal aspect As Single, ByVal znear As Single, ByVal zfar As Single) Implements ICamera.Perspective
        ' The projection takes the vertical field of view that gives fovx across at this aspect.
        Dim fovy As Double = 2 * Math.Atan(Math.Tan(MathHelper.ToRadians(fovx) / 2) / aspect)
        m_projMatrix = Matrix.CreatePerspectiveFieldOfView(CSng(fovy), aspect, znear, zfar)
    End Sub

    ''' <summary>
    ''' Turns the view by heading about the world's up axis and by pitch about the camera's own x
    ''' axis; the eye follows, around the target at OrbitOffsetDistance. Roll is not used in orbit.
    ''' </summary>
    Public Sub Rotate(ByVal headingDegrees As Single, ByVal pitchDegrees As Single, ByVal rollDegrees As Single) Implements ICamera.Rotate
        Dim heading = Quaternion.CreateFromAxisAngle(Vector3.Up, -MathHelper.ToRadians(headingDegrees))
        Dim pitch = Quaternion.CreateFromAxisAngle(New Vector3(1, 0, 0), -MathHelper.ToRadians(pitchDegrees))
        m_orientation = Quaternion.Normalize(pitch * m_orientation * heading)
        UpdateViewMatrix(True)
    End Sub

    Public Sub Zoom(ByVal zoom As Single, ByVal minZoom As Single, ByVal maxZoom As Single) Implements ICamera.Zoom
        OrbitOffsetDistance = Math.Min(Math.Max(zoom, minZoom), maxZoom)
        UpdateViewMatrix(True)
    End Sub

    Private Sub UpdateViewMatrix(ByVal orbit As Boolean)
        m_viewMatrix = Matrix.CreateFromQuaternion(m_orientation)
        If orbit Then m_eye = m_target + ZAxis * OrbitOffsetDistance
        m_viewMatrix.M41 = -Vector3.Dot(XAxis, m_eye)
        m_viewMatrix.M42 = -Vector3.Dot(YAxis, m_eye)
        m_viewMatrix.M43 = -Vector3.Dot(ZAxis, m_eye)
    End Sub

End Class
