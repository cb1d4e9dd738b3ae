Imports Microsoft.Xna.Framework
Imports Xunit

Public Class CameraTests

    ''' <summary>
    ''' Runs the editor with the step, which gets the camera that Game1 set up.
    ''' </summary>
    Private Shared Function RunCamera(ByVal stepAction As Action(Of CameraComponent, Game, Integer)) As CameraComponent
        ' Single throws unless exactly one CameraComponent is among the game's components.
        Dim game = EditorTests.RunEditor(
            Sub(editor, frame) stepAction(editor.Components.OfType(Of CameraComponent)().Single(), editor, frame))
        Return game.Components.OfType(Of CameraComponent)().Single()
    End Function

    <Fact>
    Public Sub LeftDragTurnsTheEyeAroundTheOriginAndAPlainMoveDoesNot()
        Dim afterMove As Vector3
        Dim camera = RunCamera(
            Sub(cam, game, frame)
                ' Frame 1 sets the pointer's baseline. The 100-pixel move at frame 3 has no button
                ' held, and the test expects the eye still at (0, 0, 8).
                If frame = 1 Then Script.Motion(10, 10)
                If frame = 3 Then Script.Motion(110, 10)
                If frame = 5 Then
                    afterMove = cam.Position
                    Script.Button(True, 110, 10)
                End If
                ' With the button held since frame 5, this 100-pixel drag gives 100 * 0.3 = 30
                ' degrees. The eye moves to x = -8 sin 30 = -4 and z = 8 cos 30.
                If frame = 7 Then Script.Motion(210, 10)
                If frame = 9 Then Script.Button(False, 210, 10)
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
                ' 100 notches ask for 50 units closer, well past the minimum. The later -200
                ' notches push 100 units out, past the maximum. The asserts expect limits of 0.5
                ' and 30.
                If frame = 1 Then Script.Wheel(100)
                If frame = 3 Then
                    nearest = cam.Position.Length()
                    Script.Wheel(-200)
                End If
                If frame = 5 Then game.Exit()
            End Sub)
        Assert.Equal(0.5F, nearest, 4)
        Assert.Equal(30.0F, camera.Position.Length(), 3)
    End Sub

End Class
