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

    ''' <summary>
    ''' Reads a pixel of the window's SDL_Surface (64-bit layout: w at 16, pitch at 24, pixels at
    ''' 32) as RGB, after checking that the surface has the back buffer's width.
    ''' </summary>
    Private Shared Function WindowPixel(ByVal game As Game1, ByVal x As Integer, ByVal y As Integer) As Integer
        Dim surface = SDL2.SDL.SDL_GetWindowSurface(game.Window.Handle)
        Assert.Equal(game.GraphicsDevice.PresentationParameters.BackBufferWidth, Marshal.ReadInt32(surface, 16))
        Return Marshal.ReadInt32(Marshal.ReadIntPtr(surface, 32), Marshal.ReadInt32(surface, 24) * y + x * 4) And &HFFFFFF
    End Function

    <Fact>
    Public Sub StartingOpensAtHalfTheDisplayAndDrawsAFrame()
        Dim viewportAtStart As Viewport
        Dim game = RunEditor(
            Sub(editor, frame)
                If frame = 0 Then viewportAtStart = Game1.resolutionIndependence.ViewPort
                If frame = 4 Then editor.Exit()
            End Sub)
        Dim display = GraphicsAdapter.DefaultAdapter.CurrentDisplayMode
        Dim parameters = game.GraphicsDevice.PresentationParameters
        Assert.Equal(display.Width \ 2, parameters.BackBufferWidth)
        Assert.Equal(display.Height \ 2, parameters.BackBufferHeight)
        ' Initialize fits the virtual screen into the back buffer, before any resize event.
        Assert.Equal(parameters.BackBufferWidth, viewportAtStart.Width)
        ' OnResize takes the viewport that ApplyChanges gave the window.
        Assert.Equal(display.Width \ 2, Game1.resolutionIndependence.ScreenWidth)
        Assert.Equal(display.Height \ 2, Game1.resolutionIndependence.ScreenHeight)
        Assert.Equal(&H6495ED, WindowPixel(game, parameters.BackBufferWidth \ 2, parameters.BackBufferHeight \ 2))
        ' The shared built-in sampler state is left as it was.
        Assert.Equal(0F, SamplerState.AnisotropicClamp.MipMapLevelOfDetailBias)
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
        Dim game As Game1
        System.Console.SetOut(output)
        Try
            game = RunEditor(
                Sub(editor, frame)
                    If frame = 2 Then SDL2.SDL.SDL_SetWindowSize(editor.Window.Handle, 640, 480)
                    If frame = 5 Then editor.Exit()
                End Sub)
        Finally
            System.Console.SetOut(console)
        End Try
        Assert.Contains("Finestra ridimensionata: 640x480", output.ToString())
        Assert.Equal(640, Game1.resolutionIndependence.ScreenWidth)
        Assert.Equal(480, Game1.resolutionIndependence.ScreenHeight)
        ' The letterbox bar above the 640x360 virtual screen is cleared too.
        Assert.Equal(&H6495ED, WindowPixel(game, 0, 0))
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
