' Declares a camera contract. Its state is an orientation quaternion and a position, and view,
' projection, axis and direction values are read from it, while its methods aim, move, rotate,
' zoom and set a perspective projection.
Imports Microsoft.Xna.Framework

Public Interface ICamera

    Property Orientation() As Quaternion

    Property Position() As Vector3

    ReadOnly Property ProjectionMatrix() As Matrix

    ReadOnly Property ViewDirection() As Vector3

    ReadOnly Property ViewMatrix() As Matrix

    ReadOnly Property ViewProjectionMatrix() As Matrix

    ReadOnly Property XAxis() As Vector3

    ReadOnly Property YAxis() As Vector3

    ReadOnly Property ZAxis() As Vector3

    Sub LookAt(ByVal target As Vector3)

    Sub LookAt(ByVal eye As Vector3, ByVal target As Vector3, ByVal up As Vector3)

    Sub Move(ByVal dx As Single, ByVal dy As Single, ByVal dz As Single)

    Sub Move(ByVal direction As Vector3, ByVal distance As Vector3)

    Sub Perspective(ByVal fovx As Single, ByVal aspect As Single, ByVal znear As Single, ByVal zfar As Single)

    Sub Rotate(ByVal headingDegrees As Single, ByVal pitchDegrees As Single, ByVal rollDegrees As Single)

    ''' <summary>
    ''' Callers pass the zoom's lower and upper limits with each call; the interface declares no
    ''' properties for them.
    ''' </summary>
    Sub Zoom(ByVal zoom As Single, ByVal minZoom As Single, ByVal maxZoom As Single)

End Interface
