Imports System.Windows.Forms
Imports Microsoft.Win32

Imports DaFlak

Imports System.Threading

Imports System.ComponentModel

Imports System.Drawing.Imaging

Imports System.Drawing

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Imports DaFlak.Utility

Public Class Renderer
  Inherits DaFlak.Renderer
  Implements IDisposable

#Region "Declarations"

    Private Enum RenderingState
        None = 0
        SceneRender = 1
        LayerRender = 2
        SpriteRender = 3
    End Enum

    'Function pointer for telling the renderer on how to get a texture surface
#Region "Function"
    ''' <summary>
    ''' Called once for each sprite drawn, with Sprite.TextureIndex. The texture it returns is bound
    ''' to stage 0.
    ''' </summary>
    Public Delegate Function TextureCallback(ByVal Index As Integer) As Microsoft.DirectX.Direct3D.Texture
#End Region

    'The 3D device
    Protected Friend WithEvents mobjGFX As Device

    'The texture callback function
    Protected Friend mobjTexCB As TextureCallback

    ''' <summary>
    ''' Passed to mobjSprite.Begin at the start of every frame, so a change takes effect on the next
    ''' RenderScene.
    ''' </summary>
    Protected Friend mintSpriteRenderFlags As SpriteFlags

    '3D device settings
    Protected Friend mobjPresent As New PresentParameters

    'Sprite handler = efficient sprite management
    Protected Friend mobjSprite As Microsoft.DirectX.Direct3D.Sprite

    'The Vertex Buffer of a plane
    Private mobjVB As VertexBuffer

    Private mblnSpriteBeginCalled As Boolean = False
    Private mintRenderState As RenderingState = RenderingState.None

    Private mobjTarget As Control

    Private disposed As Boolean = False

#End Region

#Region "Accessors"
    ''' <summary>
    ''' Every frame is cleared to this colour before any layer is drawn.
    ''' </summary>
    Protected Friend mobjBackgroundColor As System.Drawing.Color = Drawing.Color.Black

    Public Property BackgroundColor() As System.Drawing.Color
        Get
            Return mobjBackgroundColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            mobjBackgroundColor = value
        End Set

    End Property

    Public Function GetDevice() As Microsoft.DirectX.Direct3D.Device
        Return mobjGFX
    End Function

#End Region

#Region "Scene & Layer Rendering"

    ''' <summary>
    ''' Renders the layer
    ''' </summary>
    ''' <param name="Layer">Layer to render</param>
    ''' <remarks>A frame will only be rendered if the layer is visible</remarks>
    Public Overrides Sub RenderLayer(ByVal Layer As DaFlak.Layer)

        ' A null layer is rejected. A hidden layer draws none of its sprites, whatever their own
        ' Visible flags are.
        If Layer Is Nothing Then Throw New ArgumentException
        If Layer.Visible = False Then Return

        'Render all sprites

        Dim intSprite As Integer

        For intSprite = 0 To Layer.Sprites.Count - 1
            Me.RenderSprite(Layer.Sprites.Item(intSprite))
        Next

    End Sub

    Public Overrides Sub RenderScene(ByVal Scene As DaFlak.DaFlak)

        Dim intLayer As Integer

        ' RenderSprite checks this state to know it is inside a frame.
        mintRenderState = RenderingState.SceneRender

        With mobjGFX

            'Clear the offscreen buffer

            .Clear(ClearFlags.Target Or ClearFlags.ZBuffer, mobjBackgroundColor, 1.0F, 0)

            'Begin rendering

            .BeginScene()

            'Start sprite rendering
            mobjSprite.Begin(mintSpriteRenderFlags)
            mblnSpriteBeginCalled = True

            'Render all layers with overlapping

            For intLayer = 0 To Scene.Layers.Count - 1

                ' Layers are drawn in index order, so later layers draw over earlier ones.
                If Scene.Layers(intLayer).Visible Then Me.RenderLayer(Scene.Layers(intLayer))

            Next

            'Stop sprite rendering
            mobjSprite.End()
            mblnSpriteBeginCalled = False

            .EndScene()

            'Copy the offscreen buffer into the onscreen buffer

            .Present()

        End With

        mintRenderState = RenderingState.None

    End Sub


    Public Overrides Sub RenderSprite(ByVal Sprite As DaFlak.Sprite)

        Dim objDimensions As SizeF

        Dim objWorldMat As Matrix

        Dim objMaterial As Material

        'Render sprite only if visible

        If Sprite.Visible = False Then Return

        ' Sprites are drawn only between BeginScene and EndScene, so a call from outside
        ' RenderScene does nothing.
        If mintRenderState = RenderingState.None Then Return

        'Get the sprite boundary after stretching

        objDimensions.Width = (Sprite.Rectangle.Width * Sprite.ScaleX)
        ' The quad is 1x1, so scaling by these sizes gives pixels: a width of 32 with ScaleX 2
        ' draws 64 wide. Multiply appends each matrix, so the steps below run in order: scale,
        ' move the scaled centre to the origin, rotate about it, then place it at the position.
        objDimensions.Height = (Sprite.Rectangle.Height * Sprite.ScaleY)

        'Create world matrix - transformations

        objWorldMat = Matrix.Identity

        'Stretching the sprite

        objWorldMat.Multiply(Matrix.Scaling(objDimensions.Width, objDimensions.Height, 0))

        'Centering the sprite

        objWorldMat.Multiply(Matrix.Translation(-(Sprite.CenterX * Sprite.ScaleX), -(Sprite.CenterY * Sprite.ScaleY), 0))

        'Rotating the sprite

        objWorldMat.Multiply(Matrix.RotationYawPitchRoll(0, 0, Sprite.Rotation))

        'Translating the sprite

        objWorldMat.Multiply(Matrix.Translation(Sprite.PositionX, Sprite.PositionY, 0))

        'Apply the world matrix settings

        mobjGFX.Transform.World = objWorldMat

        ' Replaces the perspective projection from the constructor with a pixel space that has its
        ' origin at the top left and y pointing down. It uses the control's current client size, the
        ' back buffer's size, so a 640x480 client area maps sprite positions 0..640 and 0..480.
        mobjGFX.Transform.Projection = Matrix.OrthoOffCenterLH(0, mobjTarget.ClientSize.Width, mobjTarget.ClientSize.Height, 0, 0, 1000)

        'Apply material color settings

        objMaterial.Ambient = Sprite.Color
        objMaterial.Diffuse = Sprite.Color

        mobjGFX.Material = objMaterial

        'Assign texture, stream and format
        mobjGFX.SetTexture(0, mobjTexCB.Invoke(Sprite.TextureIndex))
        mobjGFX.SetStreamSource(0, mobjVB, 0)
        ' Binds the 4-vertex unit quad built in the constructor; a fan of 2 triangles covers the
        ' whole quad.
        mobjGFX.VertexFormat = mobjVB.Description.VertexFormat

        'Render the sprite - invoke DrawPrimitives()
        mobjGFX.DrawPrimitives(PrimitiveType.TriangleFan, 0, 2)

    End Sub

#End Region

    Public Sub New(ByVal Ctrl As Control, ByVal Callback As TextureCallback)

        'Store the texture callback method
        mobjTexCB = Callback

        'Set default sprite render flags
        mintSpriteRenderFlags = SpriteFlags.AlphaBlend

        'On init setup, render state modification 
        'is slow and should be done once

        With mobjPresent

            'Multisampling for smoothing
            .MultiSample = MultiSampleType.None
            .MultiSampleQuality = 0

            .Windowed = True

            'Enable Z-buffer - a single Zbuffer handles all layers
            .EnableAutoDepthStencil = True
            .AutoDepthStencilFormat = DepthFormat.D16

            'Workaround here: sync size to parent size
            'By default, the back buffer is as large as the render target
            .BackBufferWidth = Ctrl.ClientSize.Width
            ' The back buffer takes the client size at construction time.
            .BackBufferHeight = Ctrl.ClientSize.Height

            'Front- and backbuffer happens here
            .BackBufferCount = 1

            'Final buffer handling is done here
            .SwapEffect = SwapEffect.Copy

            'Vsync disabled
            .PresentationInterval = PresentInterval.Immediate

            'Directly render into the windowsforms control
            .DeviceWindow = Ctrl

        End With

        'Finally initialize the 3D device

        Me.mobjGFX = New Device(0, DeviceType.Hardware, Ctrl, _
          CreateFlags.HardwareVertexProcessing, mobjPresent)

        With mobjGFX

            'Set renderstates

            'Enable fillmode in default view
            .RenderState.FillMode = FillMode.Solid

            .RenderState.ZBufferEnable = True

            'Disable culling - surfaces inwards/outwards/both views/directions
            .RenderState.CullMode = Cull.None

            'Enable lighting, so the material colour set in RenderSprite reaches the vertices
            .RenderState.Lighting = True

            'Enable alphablending
            .RenderState.AlphaBlendEnable = True
            .RenderState.SourceBlend = Blend.SourceAlpha
            .RenderState.DestinationBlend = Blend.InvSourceAlpha

            'Set texture filtering and mipmapping
            .SamplerState(0).MinFilter = TextureFilter.None
            .SamplerState(0).MagFilter = TextureFilter.None
            .SamplerState(0).MipFilter = TextureFilter.None

            'Set ambient light properties - white keeps the material's ambient colour as it is
            .RenderState.Ambient = Drawing.Color.White

            'Field of view, aspect, zNearClippingPlane, zFarClippingPlane

            Dim fAspectRatio As Single = Ctrl.ClientSize.Width / Ctrl.ClientSize.Height
            ' Dividing by a height of 0 gives no error here. Later frames replace this projection
            ' in RenderSprite.
            .Transform.Projection = Matrix.PerspectiveFovLH(Geometry.DegreeToRadian(90), fAspectRatio, 0.0F, 1000.0F)
            .Transform.View = Matrix.LookAtLH( _
              New Vector3(0.0F, 0.0F, -(Ctrl.ClientSize.Width) / 2), _
              New Vector3(), New Vector3(0, 1, 0))

        End With

        'Create the VB with a 4 vertex buffer
        'A surface is rendered as a two-sided plane as
        'triangle fan.

        Dim Vertices(3) As CustomVertex.PositionTextured

        'First triangle
        Vertices(0) = New CustomVertex.PositionTextured(0.0F, 0.0F, 0.0F, 0.0F, 0.0F)
        ' Texture coordinates match the positions, so the texture's corners map onto the quad's
        ' corners.
        Vertices(1) = New CustomVertex.PositionTextured(1.0F, 0.0F, 0.0F, 1.0F, 0.0F)
        Vertices(2) = New CustomVertex.PositionTextured(1.0F, 1.0F, 0.0F, 1.0F, 1.0F)

        'Second triangle
        Vertices(3) = New CustomVertex.PositionTextured(0.0F, 1.0F, 0.0F, 0.0F, 1.0F)

        'Init
        mobjVB = New VertexBuffer(Vertices(0).GetType(), 4, mobjGFX, _
          0, CustomVertex.PositionTextured.Format, Pool.Managed)

        'Final fill
        mobjVB.SetData(Vertices, 0, LockFlags.None)

        Vertices = Nothing

        'Init the sprite handler
        mobjSprite = New Microsoft.DirectX.Direct3D.Sprite(mobjGFX)

        ' Used by RenderSprite for the projection size and by the resize handler.
        mobjTarget = Ctrl

    End Sub

    Public Property SpriteRenderFlags() As SpriteFlags
        Get
            Return mintSpriteRenderFlags
        End Get
        Set(ByVal value As SpriteFlags)
            mintSpriteRenderFlags = value
        End Set
    End Property

    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Calls after the first do nothing.
        If Not Me.disposed Then
            If disposing Then
                ' Call the Dispose method of the objects used by this class.
                mobjSprite.Dispose()
                ' The sprite handler and the vertex buffer are released before the device they
                ' were created on.
                mobjSprite = Nothing
                mobjVB.Dispose()
                mobjVB = Nothing
                mobjPresent = Nothing
                mobjGFX.Dispose()
                mobjGFX = Nothing
                mobjTarget = Nothing
                mobjTexCB = Nothing
            End If

            ' Note that this is not thread safe.
            Me.disposed = True
        End If
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Dispose of the managed and unmanaged resources.
        Me.Dispose(True)

        ' Tell the System.GC to not call the finalizer
        ' because all the resources that need to be
        ' freed has been disposed of just above.
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Cancels the device resize while the client area has a width or height below 1, so the back
    ''' buffer is never resized to zero.
    ''' </summary>
    Private Sub mobjGFX_DeviceResizing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mobjGFX.DeviceResizing
        'Cancel resizing && set state to error
        If mobjTarget.ClientSize.Width < 1 Then e.Cancel = True

        If mobjTarget.ClientSize.Height < 1 Then e.Cancel = True

    End Sub

End Class
