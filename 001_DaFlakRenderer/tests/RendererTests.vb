Imports Xunit

Public Class RendererTests
  Implements IDisposable

  ''' <summary>
  ''' A plain Control has no border, so its client area is the full 640 by 480 that the projection
  ''' checks rely on.
  ''' </summary>
  Private ReadOnly mobjControl As New Control With {.Size = New Size(640, 480)}
  Private ReadOnly mobjTextures() As Texture = Enumerable.Range(0, 6).Select(Function(i) New Texture(New Bitmap(1, 1))).ToArray()
  Private ReadOnly mobjRenderer As New SpriteProbe(mobjControl, Function(Index) mobjTextures(Index))

  ''' <summary>
  ''' Shows the Direct3D sprite handler that Renderer keeps for derived classes.
  ''' </summary>
  Private Class SpriteProbe
    Inherits DaFlakRenderer.Renderer

    Public Sub New(ByVal Ctrl As Control, ByVal Callback As TextureCallback)
      MyBase.New(Ctrl, Callback)
    End Sub

    Public ReadOnly Property SpriteHandler() As Direct3D.Sprite
      Get
        Return mobjSprite
      End Get
    End Property
  End Class

  Private Shared Function MakeSprite(ByVal TextureIndex As Integer, Optional ByVal Visible As Boolean = True) As DaFlak.Sprite
    Return New DaFlak.Sprite With {.TextureIndex = TextureIndex, .Visible = Visible, .ScaleX = 1, .ScaleY = 1,
      .Rectangle = New Rectangle(0, 0, 8, 8), .Color = Color.White}
  End Function

  Private Shared Function MakeLayer(ByVal Visible As Boolean, ByVal ParamArray Sprites() As DaFlak.Sprite) As DaFlak.Layer
    Dim objLayer As New DaFlak.Layer With {.Visible = Visible}
    For Each objSprite As DaFlak.Sprite In Sprites
      objLayer.Sprites.Add(objSprite)
    Next
    Return objLayer
  End Function

  ''' <summary>
  ''' Where the point (X, Y, 0) lands under Transform, as a row vector.
  ''' </summary>
  Private Shared Function Apply(ByVal Transform As Matrix, ByVal X As Single, ByVal Y As Single) As PointF
    ' Ignores the Z row and the fourth column, which is enough for the affine matrices checked
    ' here, including the orthographic projection.
    Return New PointF(X * Transform.M11 + Y * Transform.M21 + Transform.M41, X * Transform.M12 + Y * Transform.M22 + Transform.M42)
  End Function

  Private Function RenderOne(ByVal Sprite As DaFlak.Sprite, Optional ByVal Renderer As DaFlakRenderer.Renderer = Nothing) As DrawRecord
    Renderer = If(Renderer, mobjRenderer)
    Dim objScene As New DaFlak.DaFlak
    objScene.Layers.Add(MakeLayer(True, Sprite))
    Renderer.RenderScene(objScene)
    ' Assert.Single fails unless the frame recorded exactly one draw, and returns that draw.
    Return Assert.Single(Renderer.GetDevice().Draws)
  End Function

  ''' <summary>
  ''' xUnit creates a new instance for each test and disposes it afterwards, so no state carries
  ''' over between tests.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    mobjRenderer.Dispose()
    mobjControl.Dispose()
  End Sub

  <Fact>
  Public Sub RenderSceneClearsThenDrawsTheVisibleSpritesInLayerOrder()
    Dim objScene As New DaFlak.DaFlak
    ' Sprite 2 and the whole second layer are hidden, so sprite 4 is skipped though it is visible
    ' itself, leaving textures 1, 3 and 5.
    objScene.Layers.Add(MakeLayer(True, MakeSprite(1), MakeSprite(2, False), MakeSprite(3)))
    objScene.Layers.Add(MakeLayer(False, MakeSprite(4)))
    objScene.Layers.Add(MakeLayer(True, MakeSprite(5)))
    mobjRenderer.BackgroundColor = Color.Navy

    mobjRenderer.RenderScene(objScene)

    Dim objDevice As Device = mobjRenderer.GetDevice()
    Assert.Equal(Color.Navy, objDevice.ClearColor)
    Assert.Equal({mobjTextures(1), mobjTextures(3), mobjTextures(5)}, objDevice.Draws.Select(Function(Draw) Draw.Texture))
    Assert.All(objDevice.Draws, Sub(Draw) Assert.Equal(PrimitiveType.TriangleFan, Draw.PrimitiveType))
  End Sub

  <Fact>
  Public Sub DrawnSpriteIsScaledCentredRotatedAndPlacedInPixelSpace()
    Dim objSprite As DaFlak.Sprite = MakeSprite(4)
    objSprite.Rectangle = New Rectangle(0, 0, 32, 16)
    objSprite.ScaleX = 2
    objSprite.ScaleY = 2
    objSprite.CenterX = 16
    objSprite.CenterY = 8
    objSprite.PositionX = 100
    objSprite.PositionY = 50
    objSprite.Color = Color.Orange

    Dim objDraw As DrawRecord = RenderOne(objSprite)
    ' Size 32 by 16 times scale 2 gives 64 and 32; the offset is position minus scaled centre, 100
    ' - 16 * 2 = 68 and 50 - 8 * 2 = 34, so the centre lands on (100, 50).
    Assert.Equal(New Single() {64, 32, 68, 34}, {objDraw.World.M11, objDraw.World.M22, objDraw.World.M41, objDraw.World.M42})
    Assert.Same(mobjTextures(4), objDraw.Texture)
    ' By the device's recording rule, lighting off would give white, so orange means the tint
    ' arrived through the ambient light and the material.
    Assert.Equal(Color.Orange.ToArgb(), objDraw.VertexColor.ToArgb())
    ' Pixel Y grows downward, so the top left maps to (-1, 1).
    Assert.Equal(New PointF(-1, 1), Apply(objDraw.Projection, 0, 0))
    Assert.Equal(New PointF(1, -1), Apply(objDraw.Projection, 640, 480))

    ' A quarter turn about the centre takes the top right corner, 32 right and 16 up of the centre,
    ' to 16 right and 32 down of it.
    objSprite.Rotation = CSng(Math.PI / 2)
    ' Unit corner (1, 0) sits at (132, 34) before turning, offset (32, -16) from the centre; that
    ' offset becomes (16, 32), giving (116, 82), checked to three places for rounding.
    Dim objCorner As PointF = Apply(RenderOne(objSprite).World, 1, 0)
    Assert.Equal(116, objCorner.X, 3)
    Assert.Equal(82, objCorner.Y, 3)
  End Sub

  <Fact>
  Public Sub PixelSpaceIsTheClientAreaOfABorderedControl()
    ' The border makes ClientSize smaller than Size, so a projection built from Size would fail
    ' this check.
    Using objPanel As New Panel With {.Size = New Size(640, 480), .BorderStyle = BorderStyle.FixedSingle},
      objRenderer As New DaFlakRenderer.Renderer(objPanel, Function(Index) mobjTextures(Index))
      Dim objClient As Size = objPanel.ClientSize
      Assert.NotEqual(objPanel.Size, objClient)
      Assert.Equal(New PointF(1, -1), Apply(RenderOne(MakeSprite(0), objRenderer).Projection, objClient.Width, objClient.Height))
    End Using
  End Sub

  <Fact>
  Public Sub RenderSpriteOutsideAFrameDrawsNothingAndRenderLayerRejectsNothing()
    mobjRenderer.RenderSprite(MakeSprite(1))
    Assert.Empty(mobjRenderer.GetDevice().Draws)

    ' Assert.Throws wants this exact type, so an ArgumentNullException would not pass.
    Assert.Throws(Of ArgumentException)(Sub() mobjRenderer.RenderLayer(Nothing))
  End Sub

  <Fact>
  Public Sub SpriteRenderFlagsReachTheNextFrame()
    RenderOne(MakeSprite(0))
    Assert.Equal(SpriteFlags.AlphaBlend, mobjRenderer.SpriteHandler.Flags)

    ' Starting from the default AlphaBlend, a change shows up only at the next frame's Begin on
    ' the sprite handler.
    mobjRenderer.SpriteRenderFlags = 0
    RenderOne(MakeSprite(0))
    Assert.Equal(CType(0, SpriteFlags), mobjRenderer.SpriteHandler.Flags)
  End Sub

  <Fact>
  Public Sub ResizingToAnEmptyClientAreaKeepsTheBackBuffer()
    ' The device updates this same object on resize, so later reads see the new sizes.
    Dim objPresent As PresentParameters = mobjRenderer.GetDevice().PresentationParameters

    mobjControl.Size = New Size(640, 0)
    ' This holds only if the renderer's DeviceResizing handler cancels a resize to zero height.
    Assert.Equal({640, 480}, {objPresent.BackBufferWidth, objPresent.BackBufferHeight})

    mobjControl.Size = New Size(800, 600)
    Assert.Equal({800, 600}, {objPresent.BackBufferWidth, objPresent.BackBufferHeight})
  End Sub

  <Fact>
  Public Sub DisposeTwiceDoesNotThrow()
    mobjRenderer.Dispose()
    ' The class Dispose calls it again afterwards, making three calls in all.
    mobjRenderer.Dispose()
  End Sub
End Class
