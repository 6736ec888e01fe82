Imports Xunit

Public Class LayerCollectionTests
  ''' <summary>
  ''' Four distinct instances; IndexOf compares by reference, so a new Layer with the same state is
  ''' not found.
  ''' </summary>
  Private ReadOnly mobjA As New Layer, mobjB As New Layer, mobjC As New Layer, mobjD As New Layer

  ''' <summary>
  ''' A scene whose layers are A B C D, added in that order.
  ''' </summary>
  Private Function MakeScene() As DaFlak
    Dim objScene As New DaFlak
    For Each objLayer As Layer In {mobjA, mobjB, mobjC, mobjD}
      objScene.Layers.Add(objLayer)
    Next
    Return objScene
  End Function

  ''' <summary>
  ''' Reads through the indexer, so order checks test indexing; enumeration is checked on its own
  ''' below.
  ''' </summary>
  Private Shared Function ByIndex(ByVal Layers As LayerCollection) As Layer()
    Return Enumerable.Range(0, Layers.Count).Select(Function(i) Layers(i)).ToArray()
  End Function

  <Fact>
  Public Sub SwapItemExchangesTwoLayersAndIgnoresEqualIndexes()
    Dim objLayers As LayerCollection = MakeScene().Layers

    objLayers.SwapItem(1, 3)
    ' Indexes 1 and 3 hold B and D, giving A D C B.
    Assert.Equal({mobjA, mobjD, mobjC, mobjB}, ByIndex(objLayers))

    objLayers.SwapItem(2, 2)
    Assert.Equal({mobjA, mobjD, mobjC, mobjB}, ByIndex(objLayers))
  End Sub

  <Fact>
  Public Sub SwapItemRejectsEitherIndexOutsideTheCollection()
    Dim objLayers As LayerCollection = MakeScene().Layers

    Assert.Equal("Index1", Assert.Throws(Of ArgumentOutOfRangeException)(Sub() objLayers.SwapItem(-1, 0)).ParamName)
    ' ParamName names the failing argument; 4 equals Count, so the upper bound is exclusive, and
    ' neither failed call changes the order.
    Assert.Equal("Index2", Assert.Throws(Of ArgumentOutOfRangeException)(Sub() objLayers.SwapItem(0, 4)).ParamName)
    Assert.Equal({mobjA, mobjB, mobjC, mobjD}, ByIndex(objLayers))
  End Sub

  <Fact>
  Public Sub ForEachVisitsLayersInIndexOrder()
    Dim objVisited As New List(Of Layer)
    For Each objLayer As Layer In MakeScene().Layers
      objVisited.Add(objLayer)
    Next

    Assert.Equal({mobjA, mobjB, mobjC, mobjD}, objVisited)
  End Sub

  <Fact>
  Public Sub IndexOfFindsOnlyTheSameInstance()
    Dim objLayers As LayerCollection = MakeScene().Layers

    Assert.Equal(2, objLayers.IndexOf(mobjC))
    Assert.Equal(-1, objLayers.IndexOf(New Layer))
  End Sub

  <Fact>
  Public Sub RemoveWithIndexAndCountRemovesThatRange()
    Dim objLayers As LayerCollection = MakeScene().Layers

    ' Starts at index 1 and removes two layers, B and C.
    objLayers.Remove(1, 2)

    Assert.Equal({mobjA, mobjD}, ByIndex(objLayers))
  End Sub
End Class

Public Class SpriteCollectionTests
  Private Shared Function MakeSprite(ByVal TextureIndex As Integer) As Sprite
    ' Sprite is a structure, so Dim gives a zeroed value whose fields can be set without New.
    Dim objSprite As Sprite
    objSprite.TextureIndex = TextureIndex
    objSprite.Visible = True
    Return objSprite
  End Function

  <Fact>
  Public Sub ItemReturnsACopyThatCountsOnlyOnceAssignedBack()
    Dim objLayer As New Layer
    objLayer.Sprites.Add(MakeSprite(1))

    ' The indexer returns a copy of the value, so edits stay local until written back.
    Dim objSprite As Sprite = objLayer.Sprites(0)
    objSprite.PositionX = 5
    Assert.Equal(0, objLayer.Sprites(0).PositionX)

    objLayer.Sprites(0) = objSprite
    Assert.Equal(5, objLayer.Sprites(0).PositionX)
  End Sub

  <Fact>
  Public Sub IndexOfAndRemoveMatchByFieldValuesAndRemoveTakesTheFirstMatch()
    Dim objSprites As New SpriteCollection
    objSprites.Add(MakeSprite(1))
    objSprites.Add(MakeSprite(2))
    objSprites.Add(MakeSprite(1))

    ' A fresh MakeSprite(2) equals the stored one field by field, so IndexOf finds it at 1.
    Assert.Equal(1, objSprites.IndexOf(MakeSprite(2)))
    Assert.Equal(-1, objSprites.IndexOf(MakeSprite(3)))

    ' Two sprites match; only the first, at index 0, goes, leaving textures 2 then 1.
    objSprites.Remove(MakeSprite(1))

    Assert.Equal({2, 1}, {objSprites(0).TextureIndex, objSprites(1).TextureIndex})
  End Sub
End Class
