' A stand-in for Managed DirectX, which cannot run here: the enum members that DaFlakRenderer names.
Namespace Microsoft.DirectX.Direct3D
  <Flags>
  Public Enum ClearFlags
    Target = 1
    ZBuffer = 2
  End Enum

  <Flags>
  Public Enum VertexFormats
    ''' <summary>
    ''' Managed DirectX gives these the Direct3D vertex format bits, Position 2 and Texture1 256,
    ''' not 1 and 2.
    ''' </summary>
    Position = 1
    Texture1 = 2
  End Enum

  <Flags>
  Public Enum SpriteFlags
    ''' <summary>
    ''' Managed DirectX gives AlphaBlend the value 16, not 1.
    ''' </summary>
    AlphaBlend = 1
  End Enum

  Public Enum Blend
    SourceAlpha
    InvSourceAlpha
  End Enum

  Public Enum Cull
    None
  End Enum

  Public Enum CreateFlags
    HardwareVertexProcessing
  End Enum

  Public Enum DepthFormat
    D16
  End Enum

  Public Enum DeviceType
    Hardware
  End Enum

  Public Enum FillMode
    Solid
  End Enum

  Public Enum LockFlags
    None
  End Enum

  Public Enum MultiSampleType
    None
  End Enum

  Public Enum Pool
    Managed
  End Enum

  Public Enum PresentInterval
    Immediate
  End Enum

  Public Enum PrimitiveType
    TriangleFan
  End Enum

  Public Enum SwapEffect
    Copy
  End Enum

  Public Enum TextureFilter
    None
  End Enum
End Namespace
