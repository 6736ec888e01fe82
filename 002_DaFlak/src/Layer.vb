' A layer groups sprites in its own SpriteCollection, starts visible, and carries public position,
' center, rotation and scale fields for the whole layer.
Option Explicit On
Option Strict On

Public Class Layer
#Region "Data Section"
  Protected Friend mobjSprites As New SpriteCollection
  Protected Friend mblnVisible As Boolean = True
#End Region

#Region "Properties Section"
  Public ReadOnly Property Sprites() As SpriteCollection
    Get
      Return mobjSprites
    End Get
  End Property

  Public Property Visible() As Boolean
    Get
      Return mblnVisible
    End Get
    Set(ByVal Value As Boolean)
      mblnVisible = Value
    End Set
  End Property
#End Region

#Region "Transformation Data"
  Public PositionX, PositionY As Single
  Public CenterX, CenterY As Single
  Public Rotation As Single
  ''' <summary>
  ''' ScaleX and ScaleY start at zero, because nothing here sets them.
  ''' </summary>
  Public ScaleX, ScaleY As Single
#End Region
End Class
