Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Xna.Framework.Graphics
Imports Xunit

Public Class EditorTests

    ''' <summary>
    ''' Starts Game1 in the test's folder, which holds a copy of Content/, with no export left
    ''' from an earlier run, and runs the step each frame until it exits.
    ''' </summary>
    Friend Shared Function RunEditor(ByVal stepAction As Action(Of Game1, Integer)) As Game1
        Directory.SetCurrentDirectory(AppContext.BaseDirectory)
        For Each png In Directory.GetFiles(".", "renderTarget_*.png")
            File.Delete(png)
        Next
        Dim game As New Game1()
        game.Components.Add(New Script(game, Sub(frame) stepAction(game, frame)))
        game.Run()
        Return game
    End Function

    ''' <summary>
    ''' Moves to a point of the viewport in use, presses and releases there, then exits.
    ''' </summary>
    Private Shared Function ClickAt(ByVal dx As Integer, ByVal dy As Integer) As Game1
        Dim x, y As Integer
        Return RunEditor(
            Sub(game, frame)
                Dim viewport = game.GraphicsDevice.Viewport
                If frame = 2 Then
                    x = viewport.X + dx * viewport.Width \ 2
                    y = viewport.Y + dy * viewport.Height \ 2
                    Script.Motion(x, y)
                End If
                If frame = 4 Then Script.Button(True, x, y)
                If frame = 6 Then Script.Button(False, x, y)
                If frame = 8 Then game.Exit()
            End Sub)
    End Function

    <Fact>
    Public Sub StartingOpensAtHalfTheDisplayAndDrawsAFrame()
        Dim game = RunEditor(Sub(editor, frame) If frame = 4 Then editor.Exit())
        Dim display = GraphicsAdapter.DefaultAdapter.CurrentDisplayMode
        Dim parameters = game.GraphicsDevice.PresentationParameters
        Assert.Equal(display.Width \ 2, parameters.BackBufferWidth)
        Assert.Equal(display.Height \ 2, parameters.BackBufferHeight)
        ' OnResize takes the viewport that ApplyChanges gave the window.
        Assert.Equal(display.Width \ 2, Game1.resolutionIndependence.ScreenWidth)
        Assert.Equal(display.Height \ 2, Game1.resolutionIndependence.ScreenHeight)
        ' The window's SDL_Surface (64-bit layout): w at 16, pitch at 24, pixels at 32, as XRGB.
        Dim surface = SDL2.SDL.SDL_GetWindowSurface(game.Window.Handle)
        Assert.Equal(parameters.BackBufferWidth, Marshal.ReadInt32(surface, 16))
        Dim centre = Marshal.ReadInt32(surface, 24) * (parameters.BackBufferHeight \ 2) + parameters.BackBufferWidth * 2
        Assert.Equal(&H6495ED, Marshal.ReadInt32(Marshal.ReadIntPtr(surface, 32), centre) And &HFFFFFF)
    End Sub

    <Fact>
    Public Sub AClickOverASkeletonExportsThreeHalfSizeImages()
        Dim game = ClickAt(1, 1)
        Dim parameters = game.GraphicsDevice.PresentationParameters
        For i = 0 To 2
            Using stream = File.OpenRead("renderTarget_" & i & ".png")
                Dim image = Texture2D.FromStream(game.GraphicsDevice, stream)
                Assert.Equal(parameters.BackBufferWidth \ 2, image.Width)
                Assert.Equal(parameters.BackBufferHeight \ 2, image.Height)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub AClickOverEmptySpaceExportsNothing()
        ClickAt(0, 0)
        Assert.Empty(Directory.GetFiles(".", "renderTarget_*.png"))
    End Sub

    <Fact>
    Public Sub AWindowSizeChangeReachesOnResizeAndTheRenderer()
        Dim output As New StringWriter()
        Dim console = System.Console.Out
        System.Console.SetOut(output)
        Try
            RunEditor(
                Sub(game, frame)
                    If frame = 2 Then SDL2.SDL.SDL_SetWindowSize(game.Window.Handle, 640, 360)
                    If frame = 5 Then game.Exit()
                End Sub)
        Finally
            System.Console.SetOut(console)
        End Try
        Assert.Contains("Finestra ridimensionata: 640x360", output.ToString())
        Assert.Equal(640, Game1.resolutionIndependence.ScreenWidth)
        Assert.Equal(360, Game1.resolutionIndependence.ScreenHeight)
    End Sub

    <Fact>
    Public Sub ExitEndsRun()
        Dim exiting = False
        RunEditor(
            Sub(game, frame)
                If frame = 1 Then
                    AddHandler game.Exiting, Sub() exiting = True
                    game.Exit()
                End If
            End Sub)
        Assert.True(exiting)
    End Sub

End Class
