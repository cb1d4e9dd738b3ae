Option Strict On

Imports System.IO
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input
Imports Spine

Public Class Game1
    Inherits Microsoft.Xna.Framework.Game
    Private graphics As GraphicsDeviceManager
    Private spriteBatch As SpriteBatch
    Private renderTarget As RenderTarget2D
    Dim mouseStateOld As MouseState
    Private spine1 As Skeleton
    Private spine2 As Skeleton
    Private spine3 As Skeleton

    Private spineSelected As Skeleton
    Private skeletonRenderer As SkeletonRenderer
    Private listSpine As New List(Of Skeleton)
    Private cameraComponent As CameraComponent
    Private cameraStartPosition As Vector3
    Public SpineEffect As Effect
    Const UnitScale As Single = 0.0046880348F
    Private _screenMousePos As Vector2
    Public Shared resolutionIndependence As ResolutionIndependentRenderer
    Private Const AspectRatio As Single = 16.0F / 9.0F ' Definisce il rapporto tra larghezza e altezza richiesto (ad es., 16:9)

    Public Sub New()
        graphics = New GraphicsDeviceManager(Me)
        Content.RootDirectory = "content"
        Window.AllowUserResizing = True
        Window.IsBorderlessEXT = False
        IsMouseVisible = True
        Me.IsFixedTimeStep = True 'per controllare il frame rate quando è true
        graphics.SynchronizeWithVerticalRetrace = True 'blocca il frame rate al monitor
        Content.RootDirectory = "Content"
        AddHandler Window.ClientSizeChanged, AddressOf OnResize

    End Sub

    Protected Overrides Sub Initialize()
        ' Chiamare qui per inizializzare graphics.GraphicsDevice
        graphics.PreferredDepthStencilFormat = DepthFormat.Depth24Stencil8
        ' The window starts at half the display size. For example, a 1920x1080 display gives
        ' 960x540.
        graphics.PreferredBackBufferWidth = CInt(GraphicsAdapter.DefaultAdapter.CurrentDisplayMode.Width / 2)
        graphics.PreferredBackBufferHeight = CInt(GraphicsAdapter.DefaultAdapter.CurrentDisplayMode.Height / 2)

        graphics.PreferMultiSampling = True

        ' The built-in states are shared, so the state changed below is a new one of its own.
        graphics.GraphicsDevice.SamplerStates(0) = New SamplerState()
        graphics.GraphicsDevice.SamplerStates(0).MipMapLevelOfDetailBias = -1.0F

        graphics.GraphicsDevice.SamplerStates(0).Filter = TextureFilter.Anisotropic
        graphics.GraphicsDevice.DepthStencilState = DepthStencilState.DepthRead
        graphics.PreferredDepthStencilFormat = DepthFormat.Depth24Stencil8

        ' The preferred sizes and formats above take effect only when ApplyChanges runs.
        graphics.ApplyChanges()

        resolutionIndependence = New ResolutionIndependentRenderer(Me)
        resolutionIndependence.ScreenWidth = GraphicsDevice.PresentationParameters.BackBufferWidth
        resolutionIndependence.ScreenHeight = GraphicsDevice.PresentationParameters.BackBufferHeight
        ' Both the virtual and screen sizes are rebuilt from the back buffer's size, replacing the
        ' display-mode size read in the constructor.
        resolutionIndependence.InitializeResolutionIndependence(GraphicsDevice.PresentationParameters.BackBufferWidth, GraphicsDevice.PresentationParameters.BackBufferHeight)
        resolutionIndependence.BackgroundColor = Color.CornflowerBlue
        resolutionIndependence.Initialize()

        ' The camera must exist before its matrices are pushed into the effect below.
        SetupCamera3D()


        skeletonRenderer = New SkeletonRenderer(GraphicsDevice)
        skeletonRenderer.PremultipliedAlpha = False

        ' Carica l'effetto dallo Shader.fx compilato
        SpineEffect = Content.Load(Of Effect)("SpineEffect")

        skeletonRenderer.Effect = SpineEffect

        skeletonRenderer.Effect.Parameters("View").SetValue(cameraComponent.ViewMatrix)
        skeletonRenderer.Effect.Parameters("World").SetValue(Matrix.Identity)
        skeletonRenderer.Effect.Parameters("Projection").SetValue(cameraComponent.ProjectionMatrix)
        MyBase.Initialize()
    End Sub


    Protected Overrides Sub LoadContent()
        Dim atlas1 = New Atlas(Content.RootDirectory & "/" & "spine1.atlas", New XnaTextureLoader(Me.graphics.GraphicsDevice, False, ""))
        Dim atlas2 = New Atlas(Content.RootDirectory & "/" & "spine2.atlas", New XnaTextureLoader(Me.graphics.GraphicsDevice, False, ""))
        Dim atlas3 = New Atlas(Content.RootDirectory & "/" & "spine3.atlas", New XnaTextureLoader(Me.graphics.GraphicsDevice, False, ""))

        Dim serializer1 = New SkeletonJson(New Atlas() {atlas1})
        ' Skeleton data is scaled into camera world units, so the X offsets 0, 1 and 2 set below
        ' are in those same units.
        serializer1.Scale = UnitScale
        Dim serializer1Data = serializer1.ReadSkeletonData(Me.Content.RootDirectory & "/" & "spine1.json")
        spine1 = New Skeleton(serializer1Data)
        spine1.X = 0
        spine1.Y = 0
        spine1.UpdateWorldTransform(Skeleton.Physics.None)

        Dim serializer2 = New SkeletonJson(New Atlas() {atlas2})
        serializer2.Scale = UnitScale
        Dim serializer2Data = serializer2.ReadSkeletonData(Me.Content.RootDirectory & "/" & "spine2.json")
        spine2 = New Skeleton(serializer2Data)
        spine2.X = 1
        spine2.Y = 0
        spine2.UpdateWorldTransform(Skeleton.Physics.None)

        Dim serializer3 = New SkeletonJson(New Atlas() {atlas3})
        serializer3.Scale = UnitScale
        Dim serializer3Data = serializer3.ReadSkeletonData(Me.Content.RootDirectory & "/" & "spine3.json")
        spine3 = New Skeleton(serializer3Data)
        spine3.X = 2
        spine3.Y = 0
        spine3.UpdateWorldTransform(Skeleton.Physics.None)

        ' List order sets draw order and the numbers in the export file names.
        listSpine.Add(spine1)
        listSpine.Add(spine2)
        listSpine.Add(spine3)

        ' The export target is half the back buffer on each side, which is a quarter of the
        ' display size in each dimension.
        renderTarget = New RenderTarget2D(
                GraphicsDevice,
                CInt(Me.GraphicsDevice.PresentationParameters.BackBufferWidth / 2),
                CInt(Me.GraphicsDevice.PresentationParameters.BackBufferHeight / 2),
                False,
                GraphicsDevice.PresentationParameters.BackBufferFormat,
                DepthFormat.Depth24)
    End Sub

    Private Function IsMouseOver(ByVal mouse As MouseState, ByVal texture As Texture2D, ByVal position As Vector2) As Boolean
        ' A 1x1 rectangle at the cursor. When nothing overlaps, the function falls through and
        ' returns the default False.
        Dim _mouseRect As New Rectangle(mouse.X, mouse.Y, 1, 1)
        Dim _textureRect As New Rectangle(CInt(position.X), CInt(position.Y), texture.Width, texture.Height)
        If _mouseRect.Intersects(_textureRect) Then
            Return True
        End If

    End Function

    Protected Overrides Sub Update(ByVal gameTime As GameTime)

        _screenMousePos = New Vector2(Mouse.GetState.X, Mouse.GetState.Y)
        Dim currentMouseState = Mouse.GetState()
        ' A click counts on the release edge: this frame released, last frame pressed. This only
        ' works because mouseStateOld is stored every frame below.
        If currentMouseState.LeftButton = ButtonState.Released AndAlso mouseStateOld.LeftButton = ButtonState.Pressed Then
            ' The first skeleton hit wins, but any hit exports all three skeletons.
            If Intersects(spine1) Then
                DrawToRenderTarget()
            ElseIf Intersects(spine2) Then
                DrawToRenderTarget()
            ElseIf Intersects(spine3) Then
                DrawToRenderTarget()
            End If
        End If

        mouseStateOld = currentMouseState
        MyBase.Update(gameTime)
    End Sub
    Private Sub DrawToRenderTarget()
        For i As Integer = 0 To listSpine.Count - 1
            ' Imposta il RenderTarget come target di rendering
            GraphicsDevice.SetRenderTarget(renderTarget)
            GraphicsDevice.Clear(Color.Transparent)
            ' Disegna qualcosa sul RenderTarget
            skeletonRenderer.Begin()
            ' Only one skeleton is drawn per pass, so each PNG holds exactly one character on a
            ' transparent background.
            skeletonRenderer.Draw(listSpine(i))
            skeletonRenderer.End()
            ' Ripristina il RenderTarget di default (lo schermo)
            GraphicsDevice.SetRenderTarget(Nothing)

            ' Salva il RenderTarget come immagine
            If File.Exists("renderTarget_" & CStr(i) & ".png") Then
                File.Delete("renderTarget_" & CStr(i) & ".png")
            End If
            ' The file for index i is overwritten on every export. Its number follows the order of
            ' listSpine.
            Using outputStream As Stream = File.Create("renderTarget_" + CStr(i) + ".png")
                renderTarget.SaveAsPng(outputStream, renderTarget.Width, renderTarget.Height)
            End Using
        Next
    End Sub
    Protected Overrides Sub Draw(ByVal gameTime As GameTime)
        resolutionIndependence.BeginDraw()

        GraphicsDevice.SamplerStates(0) = SamplerState.AnisotropicClamp
        GraphicsDevice.DepthStencilState = DepthStencilState.DepthRead
        ' The orbit camera moves every frame, so View and Projection are sent again before each
        ' draw.
        skeletonRenderer.Effect.Parameters("View").SetValue(cameraComponent.ViewMatrix)
        skeletonRenderer.Effect.Parameters("World").SetValue(Matrix.Identity)
        skeletonRenderer.Effect.Parameters("Projection").SetValue(cameraComponent.ProjectionMatrix)

        graphics.GraphicsDevice.SamplerStates(0) = SamplerState.LinearWrap

        GraphicsDevice.Clear(Color.CornflowerBlue)

        skeletonRenderer.Begin()
        For i As Integer = 0 To listSpine.Count - 1
            ' Bones are updated before drawing so that each frame shows the current pose.
            listSpine(i).UpdateWorldTransform(Skeleton.Physics.None)
            skeletonRenderer.Draw(listSpine(i))
        Next
        skeletonRenderer.End()


        MyBase.Draw(gameTime)
    End Sub



    Public Sub SetupCamera3D()

        ' Create camera
        cameraComponent = New CameraComponent(Me)
        Me.Components.Add(cameraComponent)
        cameraComponent.CurrentBehavior = Camera.Behavior.Orbit
        cameraComponent.ClickAndDragMouseRotation = True
        Dim ViewportWidth As Integer = Me.GraphicsDevice.Viewport.Width
        Dim ViewportHeight As Integer = Me.GraphicsDevice.Viewport.Height
        ' The aspect ratio comes from the viewport in effect at setup time. Resizing does not
        ' change this projection.
        cameraComponent.Perspective(90, CSng(ViewportWidth / ViewportHeight), 0.1F, 200)


        ' Camera position
        Dim posi As New Vector3(0, 0, 8)

        cameraStartPosition = posi
        Dim targ As New Vector3(0, 0, 0)
        cameraComponent.LookAt(posi, targ, Vector3.Up)

        cameraComponent.OrbitMinZoom = 0.5F
        cameraComponent.OrbitMaxZoom = 30
        ' The orbit distance starts at the camera's distance from the origin, here 8.
        cameraComponent.OrbitOffsetDistance = cameraComponent.Position.Length()
    End Sub


    Public Function Intersects(spine As Skeleton) As Boolean
        Dim boundingRect As New System.Drawing.RectangleF()
        Dim AABB As New BoundingBox
        spine.UpdateWorldTransform(Skeleton.Physics.None)

        ' VB passes these RectangleF properties through temporaries and copies the values back
        ' after the call. The bounds are in world units because the world transform was updated
        ' just before.
        spine.GetBounds(boundingRect.X, boundingRect.Y, boundingRect.Width, boundingRect.Height, Nothing, Nothing)
        AABB.Min.X = boundingRect.X
        AABB.Min.Y = boundingRect.Y
        AABB.Max.X = (boundingRect.Width + boundingRect.X)
        AABB.Max.Y = (boundingRect.Height + boundingRect.Y)
        ' Min.Z and Max.Z are both 0, so the box is flat on the z = 0 plane where the skeletons
        ' are drawn. A ray parallel to that plane cannot hit it.
        AABB.Min.Z = 0
        AABB.Max.Z = 0

        Dim worldPosition = New Vector3(spine1.X, spine1.Y, 0)

        Dim mouseNear = New Vector3(_screenMousePos, 0)
        ' Depth 0 unprojects onto the near clip plane and depth 1 onto the far one. The segment
        ' between them is the pick ray.
        Dim mouseFar = New Vector3(_screenMousePos, 1)
        ' Genera un vettore 3D con x = x dello spazio schermo, y = y dello spazio schermo e z = 0;
        Dim nearPoint As Vector3 = graphics.GraphicsDevice.Viewport.Unproject(mouseNear, cameraComponent.ProjectionMatrix, cameraComponent.ViewMatrix, Matrix.Identity)
        ' Genera un vettore 3D con x = x dello spazio schermo, y = y dello spazio schermo e z = 1;
        Dim farPoint As Vector3 = Me.GraphicsDevice.Viewport.Unproject(mouseFar, cameraComponent.ProjectionMatrix, cameraComponent.ViewMatrix, Matrix.Identity)

        ' Sottrai i due punti. Otterrai un vettore che indica il cammino di un raggio
        ' dal tuo occhio a frontale.
        Dim direction As Vector3 = farPoint - nearPoint
        direction.Normalize()

        ' Crea un raggio partendo dalla posizione della telecamera e puntando verso la direzione calcolata
        Dim pickRay As New Ray(nearPoint, direction)
        Dim worldMatrix = Matrix.CreateWorld(worldPosition, Vector3.Forward, Vector3.Up)
        ' Regola il raggio rispetto alla matrice mondiale dell'oggetto.
        pickRay.Direction = Vector3.TransformNormal(pickRay.Direction, Matrix.Invert(worldMatrix))
        pickRay.Position = Vector3.Transform(pickRay.Position, Matrix.Invert(worldMatrix))
        ' Intersects returns Nothing on a miss, so the comparison is not True and the If fails. A
        ' hit at distance 0, with the ray starting inside the box, also counts as no hit.
        If pickRay.Intersects(AABB) <> 0 Then
            Return True
        End If

        Return False
    End Function

    Public Function GetMouseWorldPosition(ByVal objectPosition As Vector3, ByVal mouselocation As Vector2, ByVal camera As CameraComponent) As Vector3

        Dim mouseNear = New Vector3(mouselocation.X, mouselocation.Y, 0)
        Dim mouseFar = New Vector3(mouselocation.X, mouselocation.Y, 1)
        ' Genera un vettore 3D con x = x dello spazio schermo, y = y dello spazio schermo e z = 0;
        Dim nearPoint As Vector3 = graphics.GraphicsDevice.Viewport.Unproject(mouseNear, camera.ProjectionMatrix, camera.ViewMatrix, Matrix.Identity)
        ' Genera un vettore 3D con x = x dello spazio schermo, y = y dello spazio schermo e z = 1;
        Dim farPoint As Vector3 = graphics.GraphicsDevice.Viewport.Unproject(mouseFar, camera.ProjectionMatrix, camera.ViewMatrix, Matrix.Identity)

        ' Sottrai i due punti. Otterrai un vettore che indica il cammino di un raggio
        ' dal tuo occhio a frontale.
        Dim direzione As Vector3 = farPoint - nearPoint
        direzione.Normalize()

        ' Crea un raggio partendo dalla posizione della telecamera e puntando verso la direzione calcolata
        Dim raggio As New Ray(nearPoint, direzione)

        ' Crea un piano oggetto per accoppiare con il mouse.
        Dim vettoreNormale As New Vector3(0, 0, 1) '90 gradi verso l'alto
        ' This is the z = 0 plane, the plane the skeletons lie in.
        Dim piano As New Plane(vettoreNormale, 0) ' 0 è y nel caso del piano utile per rimanere allo stesso livello

        ' Ora con la distanza del piano, siamo in grado di risolvere per la posizione 3D, dove il raycast della telecamera interseca il livello dell'oggetto.
        Dim rayPlaneIntersectionDistance As Single? = raggio.Intersects(piano)

        ' There is no value when the ray is parallel to the plane or points away from it. In that
        ' case the caller's position is returned.
        If rayPlaneIntersectionDistance.HasValue Then
            ' Raggio tocca il piano posteriore nel punto distanza tra la telecamera e il piano
            Return raggio.Position + (raggio.Direction * rayPlaneIntersectionDistance.Value)

        Else
            ' Non ci ha preso ... restituisci semplicemente origine dell'oggetto originale.
            Return objectPosition
        End If
    End Function

    Private Sub OnResize(ByVal sender As Object, ByVal e As EventArgs)
        ' Reagisce alla modifica delle dimensioni della finestra
        ' Ottiene la nuova larghezza e altezza della finestra
        Dim newWidth = GraphicsDevice.Viewport.Width
        Dim newHeight = GraphicsDevice.Viewport.Height

        ' Simula il reagire alle nuove dimensioni
        Console.WriteLine($"Finestra ridimensionata: {newWidth}x{newHeight}")

        ' Storing the new size and reinitialising makes the letterboxed viewport follow the window
        ' at once.
        resolutionIndependence.ScreenWidth = newWidth
        resolutionIndependence.ScreenHeight = newHeight

        resolutionIndependence.InitializeResolutionIndependence(newWidth, newHeight)
    End Sub

End Class
