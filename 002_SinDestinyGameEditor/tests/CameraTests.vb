Imports Microsoft.Xna.Framework
Imports Xunit

Public Class CameraTests

    ''' <summary>
    ''' Runs a game whose camera is set up as the editor sets it, with the step after it.
    ''' </summary>
    Private Shared Function RunCamera(ByVal stepAction As Action(Of CameraComponent, Game, Integer)) As CameraComponent
        Dim game As New Game()
        Dim graphics As New GraphicsDeviceManager(game)
        Dim camera As New CameraComponent(game)
        camera.ClickAndDragMouseRotation = True
        camera.LookAt(New Vector3(0, 0, 8), New Vector3(), Vector3.Up)
        camera.OrbitMinZoom = 0.5F
        camera.OrbitMaxZoom = 30
        camera.OrbitOffsetDistance = 8
        game.Components.Add(camera)
        game.Components.Add(New Script(game, Sub(frame) stepAction(camera, game, frame)))
        game.Run()
        Return camera
    End Function

    <Fact>
    Public Sub LeftDragTurnsTheEyeAroundTheOriginAndAPlainMoveDoesNot()
        Dim afterMove As Vector3
        Dim camera = RunCamera(
            Sub(cam, game, frame)
                If frame = 1 Then Script.Motion(100, 100)
                If frame = 3 Then Script.Motion(200, 100)
                If frame = 5 Then
                    afterMove = cam.Position
                    Script.Button(True, 200, 100)
                End If
                If frame = 7 Then Script.Motion(300, 100)
                If frame = 9 Then Script.Button(False, 300, 100)
                If frame = 11 Then game.Exit()
            End Sub)
        Assert.Equal(New Vector3(0, 0, 8), afterMove)
        ' 100 pixels to the right turn the scene 30 degrees right: the eye goes left.
        Assert.Equal(-4, camera.Position.X, 3)
        Assert.Equal(0, camera.Position.Y, 3)
        Assert.Equal(8 * Math.Cos(Math.PI / 6), camera.Position.Z, 3)
    End Sub

    <Fact>
    Public Sub WheelZoomIsHeldBetweenTheOrbitLimits()
        Dim nearest As Single
        Dim camera = RunCamera(
            Sub(cam, game, frame)
                If frame = 1 Then Script.Wheel(100)
                If frame = 3 Then
                    nearest = cam.Position.Length()
                    Script.Wheel(-200)
                End If
                If frame = 5 Then game.Exit()
            End Sub)
        Assert.Equal(0.5F, nearest, 4)
        Assert.Equal(30.0F, camera.OrbitOffsetDistance)
        Assert.Equal(30.0F, camera.Position.Length(), 3)
    End Sub

    <Fact>
    Public Sub TheEditorProjectionSpansEightUnitsEachSideAtTheOrigin()
        Dim camera As New Camera()
        camera.LookAt(New Vector3(0, 0, 8), New Vector3(), Vector3.Up)
        camera.Perspective(90, 16.0F / 9.0F, 0.1F, 200)
        Dim toScreen = Function(point As Vector3) As Single
                           Dim m = camera.ViewProjectionMatrix
                           Dim w = point.X * m.M14 + point.Y * m.M24 + point.Z * m.M34 + m.M44
                           Return (Vector3.Transform(point, m).X / w + 1) * 480
                       End Function
        Assert.Equal(480.0F, toScreen(New Vector3()), 3)
        Assert.Equal(480.0F + 960 / 16, toScreen(New Vector3(1, 0, 0)), 3)
    End Sub

End Class
