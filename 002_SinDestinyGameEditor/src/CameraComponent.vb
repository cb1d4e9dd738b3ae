Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Input

''' <summary>
''' A game component that turns its orbit camera with the mouse and zooms it with the wheel. Each
''' ICamera member is handed to the camera.
''' </summary>
Public Class CameraComponent
    Inherits GameComponent
    Implements ICamera

    ' Degrees of turn for each pixel the mouse moves, and orbit distance for each wheel notch.
    Private Const MouseRotationSpeed As Single = 0.3F
    Private Const WheelZoomSpeed As Single = 0.5F

    ''' <summary>
    ''' The component creates and keeps this one camera, so the orbit distance, orientation and
    ''' matrices persist between frames in the same object.
    ''' </summary>
    Private ReadOnly m_camera As New Camera()
    ''' <summary>
    ''' Last frame's mouse state: Update compares against it for the pointer move, the left button
    ''' held over both frames, and the wheel change.
    ''' </summary>
    Private m_previousMouse As MouseState

    Public Property ClickAndDragMouseRotation As Boolean
    ''' <summary>
    ''' Update passes these bounds to Zoom for wheel input only; if both are left at 0,
    ''' Math.Min(Math.Max(z, 0), 0) holds every wheel zoom at distance 0.
    ''' </summary>
    Public Property OrbitMinZoom As Single
    Public Property OrbitMaxZoom As Single

    Public Sub New(ByVal game As Game)
        MyBase.New(game)
    End Sub

    Public Property CurrentBehavior() As Camera.Behavior
        Get
            Return m_camera.CurrentBehavior
        End Get
        Set(ByVal value As Camera.Behavior)
            m_camera.CurrentBehavior = value
        End Set
    End Property

    ''' <summary>
    ''' Camera's OrbitOffsetDistance is a plain property, so setting it here does not move the eye;
    ''' the next Rotate or Zoom places the eye at the new distance.
    ''' </summary>
    Public Property OrbitOffsetDistance() As Single
        Get
            Return m_camera.OrbitOffsetDistance
        End Get
        Set(ByVal value As Single)
            m_camera.OrbitOffsetDistance = value
        End Set
    End Property

    ''' <summary>
    ''' The value passes through Camera's setter, which normalizes it and rebuilds the view without
    ''' orbiting, so the eye position is kept.
    ''' </summary>
    Public Property Orientation() As Quaternion Implements ICamera.Orientation
        Get
            Return m_camera.Orientation
        End Get
        Set(ByVal value As Quaternion)
            m_camera.Orientation = value
        End Set
    End Property

    Public Property Position() As Vector3 Implements ICamera.Position
        Get
            Return m_camera.Position
        End Get
        Set(ByVal value As Vector3)
            m_camera.Position = value
        End Set
    End Property

    Public ReadOnly Property ProjectionMatrix() As Matrix Implements ICamera.ProjectionMatrix
        Get
            Return m_camera.ProjectionMatrix
        End Get
    End Property

    Public ReadOnly Property ViewDirection() As Vector3 Implements ICamera.ViewDirection
        Get
            Return m_camera.ViewDirection
        End Get
    End Property

    Public ReadOnly Property ViewMatrix() As Matrix Implements ICamera.ViewMatrix
        Get
            Return m_camera.ViewMatrix
        End Get
    End Property

    Public ReadOnly Property ViewProjectionMatrix() As Matrix Implements ICamera.ViewProjectionMatrix
        Get
            Return m_camera.ViewProjectionMatrix
        End Get
    End Property

    Public ReadOnly Property XAxis() As Vector3 Implements ICamera.XAxis
        Get
            Return m_camera.XAxis
        End Get
    End Property

    Public ReadOnly Property YAxis() As Vector3 Implements ICamera.YAxis
        Get
            Return m_camera.YAxis
        End Get
    End Property

    Public ReadOnly Property ZAxis() As Vector3 Implements ICamera.ZAxis
        Get
            Return m_camera.ZAxis
        End Get
    End Property

    ''' <summary>
    ''' The camera keeps its current eye and uses its current YAxis as the up vector.
    ''' </summary>
    Public Sub LookAt(ByVal target As Vector3) Implements ICamera.LookAt
        m_camera.LookAt(target)
    End Sub

    Public Sub LookAt(ByVal eye As Vector3, ByVal target As Vector3, ByVal up As Vector3) Implements ICamera.LookAt
        m_camera.LookAt(eye, target, up)
    End Sub

    Public Sub Move(ByVal dx As Single, ByVal dy As Single, ByVal dz As Single) Implements ICamera.Move
        m_camera.Move(dx, dy, dz)
    End Sub

    Public Sub Move(ByVal direction As Vector3, ByVal distance As Vector3) Implements ICamera.Move
        m_camera.Move(direction, distance)
    End Sub

    Public Sub Perspective(ByVal fovx As Single, ByVal aspect As Single, ByVal znear As Single, ByVal zfar As Single) Implements ICamera.Perspective
        m_camera.Perspective(fovx, aspect, znear, zfar)
    End Sub

    Public Sub Rotate(ByVal headingDegrees As Single, ByVal pitchDegrees As Single, ByVal rollDegrees As Single) Implements ICamera.Rotate
        m_camera.Rotate(headingDegrees, pitchDegrees, rollDegrees)
    End Sub

    Public Sub Zoom(ByVal zoom As Single, ByVal minZoom As Single, ByVal maxZoom As Single) Implements ICamera.Zoom
        m_camera.Zoom(zoom, minZoom, maxZoom)
    End Sub

    Public Overrides Sub Initialize()
        ' Records the starting mouse state, so the first Update measures only movement made after
        ' start-up and not a jump from the origin.
        m_previousMouse = Mouse.GetState()
    End Sub

    ''' <summary>
    ''' The mouse's move since the last frame turns the camera (with ClickAndDragMouseRotation,
    ''' only while the left button stays held, so a move that ends in a press is no drag): the
    ''' scene turns the way the mouse moves. The wheel's change zooms, wheel up closer.
    ''' </summary>
    Public Overrides Sub Update(ByVal gameTime As GameTime)
        Dim current = Mouse.GetState()
        ' These are integer pixel deltas since the previous Update, not absolute positions.
        Dim dx = current.X - m_previousMouse.X
        Dim dy = current.Y - m_previousMouse.Y
        ' The button must be down in both states, so the frame that presses it cannot rotate; only
        ' later frames can.
        Dim dragging = current.LeftButton = ButtonState.Pressed AndAlso m_previousMouse.LeftButton = ButtonState.Pressed
        If (dx <> 0 OrElse dy <> 0) AndAlso (Not ClickAndDragMouseRotation OrElse dragging) Then
            ' The deltas are negated because Camera.Rotate negates its angles again. For example,
            ' dx = 100 gives a heading of -30 degrees.
            Rotate(-dx * MouseRotationSpeed, -dy * MouseRotationSpeed, 0)
        End If
        ' MonoGame counts 120 per wheel notch, and dividing by 120.0F yields a Single. A change of
        ' +240 gives 2 notches, and the distance then drops by 2 * 0.5 = 1.
        Dim notches = (current.ScrollWheelValue - m_previousMouse.ScrollWheelValue) / 120.0F
        If notches <> 0 Then
            ' Wheel up gives positive notches and shortens the distance; Zoom then clamps it to
            ' the limits and moves the eye.
            Zoom(OrbitOffsetDistance - notches * WheelZoomSpeed, OrbitMinZoom, OrbitMaxZoom)
        End If
        ' The state is saved only after both the turn and the zoom have read it, so each change is
        ' applied exactly once.
        m_previousMouse = current
        MyBase.Update(gameTime)
    End Sub

End Class
