' A stand-in for Managed DirectX's Direct3D device, which cannot run here. It draws nothing: it
' keeps what a caller asked of it, so that the caller can see what would have been drawn.
Namespace Microsoft.DirectX.Direct3D
  ''' <summary>
  ''' What the device held when DrawPrimitives was called.
  ''' </summary>
  Public Structure DrawRecord
    Public Texture As Texture
    Public World, Projection As Matrix
    Public Material As Material
    Public PrimitiveType As PrimitiveType
    Public PrimitiveCount As Integer
    ''' <summary>
    ''' The colour each vertex takes into texturing. The vertex formats here carry no colour, so it
    ''' is white with lighting off; with lighting on and no lights, it is the ambient light times
    ''' the material's ambient colour, with the material's diffuse alpha.
    ''' </summary>
    Public VertexColor As Color
  End Structure

  Public Class Device
    Private WithEvents mobjWindow As Control
    Private mobjPresent As PresentParameters
    Private mobjClearColor As Color
    Private mobjTextures As New Dictionary(Of Integer, Texture)
    Private mobjSamplers As New Dictionary(Of Integer, SamplerStates)
    Private mobjDraws As New List(Of DrawRecord)

    Public ReadOnly Transform As New DeviceTransforms
    Public ReadOnly RenderState As New DeviceRenderStates
    Public Material As Material
    Public VertexFormat As VertexFormats

    ''' <summary>
    ''' Raised when the render window is resized; a handler that cancels it keeps the back buffer size.
    ''' </summary>
    Public Event DeviceResizing As CancelEventHandler

    Public Sub New(ByVal Adapter As Integer, ByVal DeviceType As DeviceType, ByVal RenderWindow As Control, ByVal BehaviorFlags As CreateFlags, ByVal PresentationParameters As PresentParameters)
      mobjWindow = RenderWindow
      mobjPresent = PresentationParameters
    End Sub

    Public ReadOnly Property PresentationParameters() As PresentParameters
      Get
        Return mobjPresent
      End Get
    End Property

    ''' <summary>
    ''' The colour of the last Clear.
    ''' </summary>
    Public ReadOnly Property ClearColor() As Color
      Get
        Return mobjClearColor
      End Get
    End Property

    ''' <summary>
    ''' One record for each DrawPrimitives since the last BeginScene, in call order.
    ''' </summary>
    Public ReadOnly Property Draws() As IReadOnlyList(Of DrawRecord)
      Get
        Return mobjDraws
      End Get
    End Property

    Public ReadOnly Property SamplerState(ByVal Stage As Integer) As SamplerStates
      Get
        If Not mobjSamplers.ContainsKey(Stage) Then mobjSamplers(Stage) = New SamplerStates
        Return mobjSamplers(Stage)
      End Get
    End Property

    Public Sub Clear(ByVal Flags As ClearFlags, ByVal Color As Color, ByVal ZDepth As Single, ByVal Stencil As Integer)
      mobjClearColor = Color
    End Sub

    Public Sub BeginScene()
      mobjDraws.Clear()
    End Sub

    Public Sub EndScene()
    End Sub

    ''' <summary>
    ''' There is no screen to show the frame on.
    ''' </summary>
    Public Sub Present()
    End Sub

    Public Sub SetTexture(ByVal Stage As Integer, ByVal Texture As Texture)
      mobjTextures(Stage) = Texture
    End Sub

    ''' <summary>
    ''' Nothing is drawn, so the vertices are never read.
    ''' </summary>
    Public Sub SetStreamSource(ByVal StreamNumber As Integer, ByVal StreamData As VertexBuffer, ByVal OffsetInBytes As Integer)
    End Sub

    Public Sub DrawPrimitives(ByVal PrimitiveType As PrimitiveType, ByVal StartVertex As Integer, ByVal PrimitiveCount As Integer)
      Dim objRecord As New DrawRecord With {.World = Transform.World, .Projection = Transform.Projection,
        .Material = Material, .PrimitiveType = PrimitiveType, .PrimitiveCount = PrimitiveCount}
      mobjTextures.TryGetValue(0, objRecord.Texture)
      objRecord.VertexColor = Color.White
      If RenderState.Lighting Then
        Dim objLight As Color = RenderState.Ambient, objAmbient As Color = Material.Ambient
        objRecord.VertexColor = Color.FromArgb(Material.Diffuse.A, CInt(objLight.R) * objAmbient.R \ 255,
          CInt(objLight.G) * objAmbient.G \ 255, CInt(objLight.B) * objAmbient.B \ 255)
      End If
      mobjDraws.Add(objRecord)
    End Sub

    ''' <summary>
    ''' Unless a DeviceResizing handler cancels it, the back buffer takes the window's new client size.
    ''' </summary>
    Private Sub mobjWindow_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles mobjWindow.Resize
      Dim objArgs As New CancelEventArgs
      RaiseEvent DeviceResizing(Me, objArgs)
      If objArgs.Cancel Then Return

      mobjPresent.BackBufferWidth = mobjWindow.ClientSize.Width
      mobjPresent.BackBufferHeight = mobjWindow.ClientSize.Height
    End Sub

    ''' <summary>
    ''' Stops following the render window's resizes.
    ''' </summary>
    Public Sub Dispose()
      mobjWindow = Nothing
    End Sub
  End Class

  Public Class PresentParameters
    Public MultiSample As MultiSampleType
    Public MultiSampleQuality As Integer
    Public Windowed As Boolean
    Public EnableAutoDepthStencil As Boolean
    Public AutoDepthStencilFormat As DepthFormat
    Public BackBufferWidth, BackBufferHeight, BackBufferCount As Integer
    Public SwapEffect As SwapEffect
    Public PresentationInterval As PresentInterval
    Public DeviceWindow As Control
  End Class

  Public Class DeviceTransforms
    Public World, View, Projection As Matrix
  End Class

  Public Class DeviceRenderStates
    Public FillMode As FillMode
    Public ZBufferEnable As Boolean
    Public CullMode As Cull
    Public Lighting As Boolean
    Public AlphaBlendEnable As Boolean
    Public SourceBlend, DestinationBlend As Blend
    Public Ambient As Color
  End Class

  Public Class SamplerStates
    Public MinFilter, MagFilter, MipFilter As TextureFilter
  End Class
End Namespace
