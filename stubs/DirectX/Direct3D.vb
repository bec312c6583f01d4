' Stand-in for Managed DirectX 9 (Microsoft.DirectX.Direct3D): only what TM_3D_Test calls.
' A plain device, not a renderer: it keeps what it is given and draws nothing.

Namespace Microsoft.DirectX.Direct3D

    Public Enum Format
        Unknown
        R5G6B5
        X8R8G8B8
    End Enum

    Public Enum SwapEffect
        Discard
    End Enum

    Public Enum PresentInterval
        Immediate = &H80000000
    End Enum

    Public Enum DeviceType
        Hardware
    End Enum

    <Flags()> Public Enum CreateFlags
        MultiThreaded = &H4
        PureDevice = &H10
        SoftwareVertexProcessing = &H20
        HardwareVertexProcessing = &H40
    End Enum

    Public Enum DepthFormat
        D16
    End Enum

    Public Enum LightType
        Directional
        Point
        Spot
    End Enum

    Public Enum Usage
        None
    End Enum

    Public Enum Pool
        Managed
    End Enum

    Public Enum Filter
        Linear
    End Enum

    Public Enum LockFlags
        None
    End Enum

    <Flags()> Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
    End Enum

    Public Enum Cull
        Clockwise
        CounterClockwise
    End Enum

    Public Enum PrimitiveType
        TriangleList
    End Enum

    <Flags()> Public Enum VertexFormats
        Position = &H2
        Normal = &H10
        Texture1 = &H100
    End Enum

    Public Enum SpriteFlags
        AlphaBlend
    End Enum

    Public Enum DrawTextFormat
        None
    End Enum

    Public Class D3DX
    End Class

    Public Class PresentParameters
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect
        Public PresentationInterval As PresentInterval
        Public BackBufferCount As Integer
        Public BackBufferFormat As Format
        Public BackBufferWidth As Integer
        Public BackBufferHeight As Integer
        Public DeviceWindow As Control
        Public AutoDepthStencilFormat As DepthFormat
        Public EnableAutoDepthStencil As Boolean
    End Class

    Public Structure DisplayMode
        Public Format As Format
    End Structure

    Public Class AdapterInformation
        Public ReadOnly Property CurrentDisplayMode() As DisplayMode
            Get
                Dim mode As DisplayMode
                ' Any depth other than 16 bits is reported as X8R8G8B8, 24 bits included, while
                ' the real property returns the format the adapter is actually set to.
                If Screen.PrimaryScreen.BitsPerPixel = 16 Then mode.Format = Format.R5G6B5 Else mode.Format = Format.X8R8G8B8
                Return mode
            End Get
        End Property
    End Class

    Public Structure DeviceCaps
        Public SupportsHardwareTransformAndLight As Boolean
        Public SupportsPureDevice As Boolean
    End Structure

    Public Structure Caps
        Public DeviceCaps As DeviceCaps
    End Structure

    Public Class Manager
        Public Shared ReadOnly Property Adapters() As AdapterInformation()
            Get
                ' There is always exactly one adapter here, whereas the real Manager lists every
                ' adapter installed in the system.
                Return New AdapterInformation() {New AdapterInformation}
            End Get
        End Property

        ' no hardware transform and lighting, no pure device
        Public Shared Function GetDeviceCaps(ByVal adapter As Integer, ByVal deviceType As DeviceType) As Caps
            Return New Caps
        End Function
    End Class

    Public Structure Material
        Public Diffuse As Color
        Public Ambient As Color
    End Structure

    Public Class Light
        Public Type As LightType
        Public Position As Vector3
        Public Direction As Vector3
        Public Diffuse As Color
        Public Range As Single
        Public Attenuation0 As Single
        Public InnerConeAngle As Single
        Public OuterConeAngle As Single
        Public Enabled As Boolean
    End Class

    Public Class LightsCollection
        Private p_Lights As New Dictionary(Of Integer, Light)

        ' a light is made when first addressed; Count is the number set up
        Default Public ReadOnly Property Item(ByVal index As Integer) As Light
            Get
                If Not p_Lights.ContainsKey(index) Then p_Lights(index) = New Light
                Return p_Lights(index)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return p_Lights.Count
            End Get
        End Property
    End Class

    Public Class RenderStates
        Public Lighting As Boolean
        Public ZBufferEnable As Boolean
        Public CullMode As Cull
    End Class

    Public Class Transforms
        Public View As Matrix
        Public Projection As Matrix
        Public World As Matrix
    End Class

    Public Class CustomVertex
        Public Structure PositionNormalTextured
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1
            Public Position As Vector3
            Public Normal As Vector3
            Public Tu As Single
            Public Tv As Single

            Public Sub New(ByVal pos As Vector3, ByVal nor As Vector3, ByVal u As Single, ByVal v As Single)
                Position = pos
                Normal = nor
                Tu = u
                Tv = v
            End Sub
        End Structure
    End Class

    Public Class VertexBuffer
        Private p_Data As Object

        Public Sub New(ByVal typeVertexType As Type, ByVal numVerts As Integer, ByVal device As Device, ByVal usage As Usage, ByVal vertexFormat As VertexFormats, ByVal pool As Pool)
        End Sub

        Public Sub SetData(ByVal data As Object, ByVal lockAtOffset As Integer, ByVal flags As LockFlags)
            ' Only a reference to the data is kept, and the offset and lock flags are ignored,
            ' whereas the real buffer copies the vertices into its own memory at that offset.
            p_Data = data
        End Sub
    End Class

    Public Class Texture
        Friend p_Image As Bitmap
    End Class

    Public Class TextureLoader
        ' reads the image as the real loader does: a stream with no image throws
        Public Shared Function FromStream(ByVal device As Device, ByVal stream As IO.Stream, ByVal width As Integer, ByVal height As Integer, ByVal mipLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer) As Texture
            ' Width, height, mip levels, usage, format, pool, both filters and the colour key are
            ' all ignored here, while the real loader resizes and converts the image according to
            ' them.
            Return New Texture With {.p_Image = New Bitmap(stream)}
        End Function
    End Class

    Public Class Sprite
        Public Sub New(ByVal device As Device)
        End Sub

        Public Sub Begin(ByVal flags As SpriteFlags)
        End Sub

        Public Sub [End]()
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

    Public Class Font
        Public Sub New(ByVal device As Device, ByVal font As System.Drawing.Font)
        End Sub

        Public Sub DrawText(ByVal sprite As Sprite, ByVal text As String, ByVal rect As Rectangle, ByVal format As DrawTextFormat, ByVal color As Color)
        End Sub
    End Class

    Public Class Device
        Public RenderState As New RenderStates
        Public Transform As New Transforms
        Public Lights As New LightsCollection
        Public Material As Material
        Public VertexFormat As VertexFormats
        Private p_Params As PresentParameters
        Private p_Stream As VertexBuffer
        Private p_Texture As Texture

        ' refuses full screen without a back-buffer format or size, as a real device does
        Public Sub New(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal renderWindow As Control, ByVal behaviorFlags As CreateFlags, ByVal presentationParameters() As PresentParameters)
            p_Params = presentationParameters(0)
            With p_Params
                If Not .Windowed And (.BackBufferFormat = Format.Unknown Or .BackBufferWidth = 0 Or .BackBufferHeight = 0) Then
                    Throw New DirectXException("Full screen needs a back-buffer format and size.")
                End If
            End With
        End Sub

        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal zdepth As Single, ByVal stencil As Integer)
        End Sub

        Public Sub BeginScene()
        End Sub

        Public Sub SetStreamSource(ByVal streamNumber As Integer, ByVal streamData As VertexBuffer, ByVal offsetInBytes As Integer)
            p_Stream = streamData
        End Sub

        Public Sub SetTexture(ByVal stage As Integer, ByVal texture As Texture)
            p_Texture = texture
        End Sub

        Public Sub DrawPrimitives(ByVal primitiveType As PrimitiveType, ByVal startVertex As Integer, ByVal primitiveCount As Integer)
        End Sub

        Public Sub EndScene()
        End Sub

        ' waits for the next display refresh (60 Hz) unless presenting immediately
        Public Sub Present()
            If p_Params.PresentationInterval <> PresentInterval.Immediate Then
                Dim refresh As Double = 1000 / 60
                Dim now As Double = Stopwatch.GetTimestamp() * 1000.0 / Stopwatch.Frequency
                ' It sleeps until the next multiple of 1000/60 ms on the stopwatch clock: at 40 ms
                ' that is 50 ms, so it sleeps 10. The real Present follows the monitor's own
                ' refresh rate and shows the back buffer.
                Threading.Thread.Sleep(CInt(Math.Ceiling((Math.Floor(now / refresh) + 1) * refresh - now)))
            End If
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

End Namespace
