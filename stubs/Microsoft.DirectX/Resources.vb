' A stand-in for Managed DirectX, which cannot run here: the resources that DaFlakRenderer creates
' on a Device. They hold no pixels or vertices, since nothing is drawn.
Namespace Microsoft.DirectX.Direct3D
  Public Class Texture
    Public Sub New(ByVal Image As Bitmap)
    End Sub
  End Class

  Public Structure Material
    Public Ambient, Diffuse As Color
  End Structure

  ''' <summary>
  ''' Draws nothing; keeps the flags of its last Begin.
  ''' </summary>
  Public Class Sprite
    Private mintFlags As SpriteFlags

    Public Sub New(ByVal Device As Device)
    End Sub

    Public ReadOnly Property Flags() As SpriteFlags
      Get
        Return mintFlags
      End Get
    End Property

    Public Sub Begin(ByVal Flags As SpriteFlags)
      mintFlags = Flags
    End Sub

    Public Sub [End]()
    End Sub

    Public Sub Dispose()
    End Sub
  End Class

  Public Class VertexBuffer
    Public ReadOnly Description As VertexBufferDescription

    Public Sub New(ByVal VertexType As Type, ByVal NumberOfVertices As Integer, ByVal Device As Device, ByVal Usage As Integer, ByVal VertexFormat As VertexFormats, ByVal Pool As Pool)
      Description.VertexFormat = VertexFormat
    End Sub

    Public Sub SetData(ByVal Data As Object, ByVal LockAtOffset As Integer, ByVal Flags As LockFlags)
    End Sub

    Public Sub Dispose()
    End Sub
  End Class

  Public Structure VertexBufferDescription
    Public VertexFormat As VertexFormats
  End Structure

  Public NotInheritable Class CustomVertex
    ''' <summary>
    ''' A vertex with a position and one pair of texture coordinates.
    ''' </summary>
    Public Structure PositionTextured
      Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Texture1

      Public X, Y, Z, Tu, Tv As Single

      Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single, ByVal Tu As Single, ByVal Tv As Single)
        Me.X = X
        Me.Y = Y
        Me.Z = Z
        Me.Tu = Tu
        Me.Tv = Tv
      End Sub
    End Structure
  End Class
End Namespace
