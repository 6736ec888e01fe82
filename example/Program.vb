''' <summary>
''' Builds a small scene, moves one sprite with a Velocity and prints what each frame drew.
''' </summary>
Module Program
  ''' <summary>
  ''' Centring at half the size makes the position the sprite's middle; Width / 2 is floating
  ''' division, so odd sizes keep their half.
  ''' </summary>
  Private Function MakeSprite(ByVal TextureIndex As Integer, ByVal X As Single, ByVal Y As Single, ByVal Width As Integer, ByVal Height As Integer, ByVal Color As Color, ByVal Visible As Boolean) As DaFlak.Sprite
    Return New DaFlak.Sprite With {.TextureIndex = TextureIndex, .PositionX = X, .PositionY = Y,
      .Rectangle = New Rectangle(0, 0, Width, Height), .ScaleX = 1, .ScaleY = 1,
      .CenterX = Width / 2, .CenterY = Height / 2, .Color = Color, .Visible = Visible}
  End Function

  Sub Main()
    Dim objTextures() As Texture = {New Texture(New Bitmap(8, 8)), New Texture(New Bitmap(8, 8)), New Texture(New Bitmap(8, 8))}
    Dim objControl As New Control With {.ClientSize = New Size(320, 240)}
    Dim objRenderer As New DaFlakRenderer.Renderer(objControl, Function(Index) objTextures(Index))

    Dim objScene As New DaFlak.DaFlak
    Dim objStage As New DaFlak.Layer
    ' A 320 by 240 sprite centred at (160, 120) fills the client area.
    objStage.Sprites.Add(MakeSprite(0, 160, 120, 320, 240, Color.SteelBlue, True))
    objStage.Sprites.Add(MakeSprite(1, 300, 20, 16, 16, Color.Red, False))
    objStage.Sprites.Add(MakeSprite(2, 40, 200, 16, 16, Color.Gold, True))
    ' This hidden layer and the hidden red sprite are skipped, so each frame draws only textures 0
    ' and 2.
    Dim objOverlay As New DaFlak.Layer With {.Visible = False}
    objOverlay.Sprites.Add(MakeSprite(1, 160, 20, 64, 16, Color.White, True))
    objScene.Layers.Add(objStage)
    objScene.Layers.Add(objOverlay)

    Dim objVelocity As New AutoAni.Velocity With {.Position = New AutoAni.Vector(40, 200, 0),
      .Direction = New AutoAni.Vector(280, 40, 0), .Speed = 0.5F}

    For intFrame As Integer = 1 To 3
      objVelocity.Update()
      ' Sprites come back as copies, so the moved one must be written back to take effect.
      Dim objMover As DaFlak.Sprite = objStage.Sprites(2)
      objMover.PositionX = objVelocity.Position.X
      objMover.PositionY = objVelocity.Position.Y
      objStage.Sprites(2) = objMover

      objRenderer.RenderScene(objScene)

      Console.WriteLine("Frame {0}:", intFrame)
      ' BeginScene clears the record list, so this lists the current frame only.
      For Each objDraw As DrawRecord In objRenderer.GetDevice().Draws
        ' M41 and M42 are the top left corner, position minus centre at scale 1, so the background
        ' prints (0, 0) and size 320 x 240.
        Console.WriteLine("  texture {0} at ({1}, {2}), size {3} x {4}, colour {5}",
          Array.IndexOf(objTextures, objDraw.Texture), objDraw.World.M41, objDraw.World.M42,
          objDraw.World.M11, objDraw.World.M22, objDraw.Material.Diffuse.Name)
      Next
    Next

    objRenderer.Dispose()
  End Sub
End Module
