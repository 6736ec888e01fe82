' Root of a scene: owns one LayerCollection, created with the object and handed out through
' Layers.
Option Explicit On
Option Strict On

Public Class DaFlak
#Region "Data Section"
  Protected Friend mobjLayers As New LayerCollection
#End Region

#Region "Properties Section"
  Public ReadOnly Property Layers() As LayerCollection
    Get
      Return mobjLayers
    End Get
  End Property
#End Region
End Class
