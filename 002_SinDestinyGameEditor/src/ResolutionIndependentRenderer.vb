Option Strict On

Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

Public Class ResolutionIndependentRenderer

    Private ReadOnly _game As Game
    Private _viewport As Viewport
    Private _ratioX As Single
    Private _ratioY As Single
    Private _virtualMousePosition As Vector2 = New Vector2()
    Public BackgroundColor As Color = Color.Black
    Public VirtualHeight As Integer
    Public VirtualWidth As Integer
    Public ScreenWidth As Integer
    Public ScreenHeight As Integer
    Public RenderingToScreenIsFinished As Boolean

    Private Shared _scaleMatrix As Matrix
    Private _dirtyMatrix As Boolean = True

    Public Sub New(ByVal game As Game)
        _game = game

        VirtualWidth = 1920
        VirtualHeight = 1080
        ScreenWidth = _game.GraphicsDevice.DisplayMode.Width
        ScreenHeight = _game.GraphicsDevice.DisplayMode.Height
    End Sub

    Public Sub Initialize()
        SetupVirtualScreenViewport()
        ' The ratios compare the fitted viewport with the virtual size. For example, 960 / 1920
        ' gives 0.5.
        _ratioX = CType(_viewport.Width, Single) / VirtualWidth
        _ratioY = CType(_viewport.Height, Single) / VirtualHeight
        _dirtyMatrix = True
    End Sub

    Public Sub SetupFullViewport()
        Dim vp As Viewport = _game.GraphicsDevice.Viewport
        vp.X = 0
        vp.Y = 0
        vp.Width = ScreenWidth
        vp.Height = ScreenHeight
        _game.GraphicsDevice.Viewport = vp
        ' Any viewport change marks the scale matrix for rebuilding on its next read.
        _dirtyMatrix = True
    End Sub

    Public Sub BeginDraw()


        ' The full screen is cleared first so the bars around the viewport get BackgroundColor.
        ' Drawing is then narrowed to the virtual area.
        SetupFullViewport()
        _game.GraphicsDevice.Clear(BackgroundColor)
        SetupVirtualScreenViewport()
    End Sub

    Public Function GetTransformationMatrix() As Matrix
        If _dirtyMatrix Then RecreateScaleMatrix()

        Return _scaleMatrix
    End Function

    Private Sub RecreateScaleMatrix()
        _dirtyMatrix = False
        ' Both axes use the fitted viewport's width ratio, so the scale is uniform and keeps the
        ' aspect. For example, 960 / 1920 gives 0.5.
        Matrix.CreateScale(CType(_viewport.Width, Single) / VirtualWidth, CType(_viewport.Width, Single) / VirtualWidth, 1, _scaleMatrix)
    End Sub


    Public Sub SetupVirtualScreenViewport()
        Dim targetAspectRatio As Single = CType(VirtualWidth, Single) / VirtualHeight
        ' if scaling the width to fit the screen made the height too large, scale to fit the
        ' screen height instead
        Dim width As Integer = ScreenWidth
        ' The viewport fits the screen width first and keeps the virtual aspect ratio. The height
        ' is rounded to the nearest integer.
        Dim height As Integer = CType((width / targetAspectRatio + 0.5F), Integer)
        height = CType((width / targetAspectRatio), Integer)

        ' If the screen is too short, the height is fitted instead. For example, a 1000x500 screen
        ' gives height 500 and width 889.
        If height > ScreenHeight Then
            height = ScreenHeight
            width = CType((height * targetAspectRatio + 0.5F), Integer)
            width = CType((height * targetAspectRatio), Integer)
        End If

        ' set up the new viewport centered in the backbuffer
        _viewport = New Viewport() With {
            .X = CType(ScreenWidth / 2 - width / 2, Int32),
            .Y = CType(ScreenHeight / 2 - height / 2, Int32),
            .Width = width,
            .Height = height
        }
        ' MaxDepth is kept from the current viewport so that depth testing keeps its range.
        _viewport.MaxDepth = _game.GraphicsDevice.Viewport.MaxDepth
        _game.GraphicsDevice.Viewport = _viewport
    End Sub

    Public ReadOnly Property ViewPort As Viewport
        Get
            Return _viewport
        End Get
    End Property

    Public ReadOnly Property Ratio As Single
        Get
            Return _ratioX
        End Get
    End Property

    Public Sub InitializeResolutionIndependence(ByVal realScreenWidth As Integer, ByVal realScreenHeight As Integer)
        VirtualWidth = 1920
        VirtualHeight = 1080

        ScreenWidth = realScreenWidth
        ScreenHeight = realScreenHeight
        Initialize()
    End Sub
End Class
