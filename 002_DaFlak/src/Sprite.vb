' A value type holding one sprite's transform, rectangle, texture index, color and visibility;
' edits to a copy must be written back to be kept.
Option Explicit On
Option Strict On

Imports System.Drawing

Public Structure Sprite
#Region "Transformation Data"
  Public PositionX, PositionY As Single
  Public CenterX, CenterY As Single
  Public Rotation As Single
  Public ScaleX, ScaleY As Single
#End Region

#Region "Presentation Data"
  Public Rectangle As Rectangle
  Public Visible As Boolean
  Public TextureIndex As Integer
  Public Color As Color
#End Region
End Structure
