' Abstract base for drawing a whole scene, one layer or one sprite, keeping a viewport rectangle
' and a scene offset for subclasses to use.
Option Explicit On
Option Strict On

Imports System.Drawing

Public MustInherit Class Renderer
#Region "Contextual Data"
  Protected Friend mobjViewport As RectangleF
  Protected Friend mobjSceneOffsetX, mobjSceneOffsetY As Single
#End Region

#Region "Methods Section"
  Public MustOverride Sub RenderSprite(ByVal Sprite As Sprite)
  Public MustOverride Sub RenderLayer(ByVal Layer As Layer)
  Public MustOverride Sub RenderScene(ByVal Scene As DaFlak)
#End Region
End Class
