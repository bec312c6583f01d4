' Wraps a Direct3D device that draws two textured cubes, a small one inside a large one, both
' turned by the same world matrix, with a frame-rate counter in the corner. A constructor builds
' PresentParameters and calls Init3D, which creates the device and then, in order, the vertex
' buffers, textures and lights; Init reports whether every step succeeded. UpdateFrame advances
' the rotation and the frame count, and RenderFrame draws with that state. dispose sets mStop so
' that RenderFrame stops before the device is released.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports App

Namespace TM_3D_Test

    Partial Public Class clsEngine

        Private p_D3DDevice As Device '  The Direct3D Device
        Private p_Helper As D3DX
        Private p_target As Control

        Private p_vbCube As VertexBuffer
        Private p_vbCube2 As VertexBuffer
        Private p_CubeTexture As Texture
        Private p_CubeTexture2 As Texture
        Private p_Font As Direct3D.Font
        Private p_Material As Material
        Private p_LastFPSCheck As Int32
        ''' <summary>
        ''' Counts UpdateFrame calls since the last sample, so the rate shown is updates per second.
        ''' </summary>
        Private p_FrameCount As Int32
        ''' <summary>
        ''' Mirrors the Enabled state set through EnableLight for lights 0 to 2; the EnableLight
        ''' getter reads this array instead of the device.
        ''' </summary>
        Private p_EnabledLights() As Boolean = New Boolean() {False, False, False}

        Public p_Init As Boolean = False 'saves if the whole Code was ititialized correctly

        Private mStop As Boolean = False 'Stop last frames
        Public p_FPS As Int32

        Public Sub dispose()

            Try
                ' Set before the device is released, so a RenderFrame on the render thread returns
                ' early instead of using it.
                mStop = True
                If p_D3DDevice Is Nothing Then
                    ' Die RaucheX wurde nie eingeschaltet.
                Else
                    p_D3DDevice.Dispose()
                End If

                p_D3DDevice = Nothing
            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Back buffer size comes from the arguments, and colordepth 16 or 32 picks R5G6B5 or
        ''' X8R8G8B8; any other depth leaves BackBufferFormat unset. Windowed is not set here,
        ''' unlike in the other constructor.
        ''' </summary>
        Public Sub New(ByVal target As Control, ByVal breite As Integer, ByVal höhe As Integer, ByVal colordepth As Integer)
            Try
                'Set video mode
                Dim presentParams As PresentParameters = New PresentParameters
                With presentParams
                    .BackBufferCount = 1
                    .BackBufferWidth = breite
                    .BackBufferHeight = höhe
                    Select Case colordepth
                        Case 16
                            .BackBufferFormat = Format.R5G6B5
                        Case 32
                            .BackBufferFormat = Format.X8R8G8B8
                    End Select

                    .SwapEffect = SwapEffect.Discard
                    .PresentationInterval = PresentInterval.Immediate
                End With
                p_target = target
                p_Init = Init3D(presentParams)
            Catch ex As Exception

            End Try


        End Sub
        Dim mversetzt As Integer

        ''' <summary>
        ''' Sets up a windowed device sized to the form's client area, in the current display format
        ''' of adapter 0. target must be a Form, or the cast throws; the Catch swallows that and
        ''' p_Init stays False.
        ''' </summary>
        Public Sub New(ByVal target As Control, Optional ByVal versetzt As Integer = 0)
            Try
                mversetzt = versetzt
                Dim presentParams As PresentParameters = New PresentParameters
                With presentParams
                    .Windowed = True
                    .SwapEffect = SwapEffect.Discard

                    .BackBufferCount = 1
                    .BackBufferFormat = Manager.Adapters(0).CurrentDisplayMode.Format
                    .BackBufferWidth = CType(target, Form).ClientSize.Width
                    .BackBufferHeight = CType(target, Form).ClientSize.Height
                    .DeviceWindow = target
                End With
                p_target = target
                p_Init = Init3D(presentParams)
            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' The device must exist before the font, vertex buffers, textures and lights created on
        ''' it. A failure at any step returns False at once and leaves the later steps undone.
        ''' </summary>
        Private Function Init3D(ByVal presentParams As PresentParameters) As Boolean
            'Find the devicecaps for HW rendering
            Dim devCaps As Caps = Manager.GetDeviceCaps(0, DeviceType.Hardware)

            'Add a stencil buffer
            presentParams.AutoDepthStencilFormat = DepthFormat.D16
            presentParams.EnableAutoDepthStencil = True

            'Set up the device creation flags
            Dim Flags As CreateFlags = Nothing
            If (devCaps.DeviceCaps.SupportsHardwareTransformAndLight) Then
                Flags = CreateFlags.HardwareVertexProcessing
            ElseIf (devCaps.DeviceCaps.SupportsPureDevice) Then
                Flags = CreateFlags.PureDevice
            Else
                Flags = CreateFlags.SoftwareVertexProcessing
            End If
            ' MultiThreaded is needed because the device is created and disposed on the form
            ' thread but drawn from the render thread.
            Flags = (Flags Or CreateFlags.MultiThreaded)

            'Ok, all ready to create the device and get on with 3D!

            Try
                p_D3DDevice = New Device(0, DeviceType.Hardware, p_target, Flags, New PresentParameters() {presentParams})
            Catch e As DirectXException
                Return False
            Catch
                Return False
            End Try


            p_Font = New Direct3D.Font(p_D3DDevice, New System.Drawing.Font("", 14, System.Drawing.FontStyle.Bold))
            With p_D3DDevice
                'Zbuffer einschalten
                .RenderState.Lighting = True
                .RenderState.ZBufferEnable = True
                ' Set Camera position
                .Transform.View = Matrix.LookAtLH(New Vector3(0, 0, -9), New Vector3(0, 0, 0), New Vector3(0, 1, 0))

                'Set up the projection matrix
                .Transform.Projection = Matrix.PerspectiveFovLH(Math.PI / 4, 1.3333334F, 1.0F, 100.0F)

                'Initialize the world matrix to a unit matrix
                .Transform.World = Matrix.Identity()
            End With

            If Not Me.Init3DVertices() Then Return False

            If Not Me.LoadTextures Then Return False

            'Initialize the lights
            If Not Me.Init3DLights() Then Return False

            Return True
        End Function

        ''' <summary>
        ''' All three lights are configured but left disabled until EnableLight turns them on. Light
        ''' 0 shines straight down, light 1 is a point light at (3, 0, -5), and light 2 is a spot at
        ''' (0, 0, -5) aimed along +z toward the cubes.
        ''' </summary>
        Private Function Init3DLights() As Boolean
            Try
                With p_D3DDevice.Lights(0)
                    .Type = LightType.Directional
                    .Direction = New Vector3(0.0F, -1.0F, 0.0F)
                    .Diffuse = System.Drawing.Color.White
                    .Range = 100.0F
                    .Attenuation0 = 0.5F
                    .Enabled = False
                End With

                With p_D3DDevice.Lights(1)
                    .Type = LightType.Point

                    .Position = New Vector3(3.0F, 0.0F, -5.0F)
                    .Diffuse = System.Drawing.Color.White
                    .Range = 100.0F
                    .Attenuation0 = 0.5F
                    .Enabled = False
                End With

                With p_D3DDevice.Lights(2)
                    .Type = LightType.Spot
                    .Position = New Vector3(0.0F, 0.0F, -5.0F)
                    .Range = 100.0F
                    .Direction = New Vector3(0, 0, 1)
                    .InnerConeAngle = Math.PI / 9
                    .OuterConeAngle = Math.PI / 3.6
                    .Diffuse = System.Drawing.Color.LightCyan
                    .Enabled = False
                End With
            Catch
                Return False
            End Try
            Return True
        End Function

        Private Function Init3DVertices() As Boolean
            Try
                p_vbCube = CreateCube(1.0F)
                p_vbCube2 = CreateCube(3.0F)
            Catch
                Return False
            End Try
            p_Material.Diffuse = Color.White
            p_Material.Ambient = Color.White
            Return True
        End Function

        ''' <summary>
        ''' Builds 36 vertices, two triangles for each of six faces, for a cube centered at the
        ''' origin that spans -size to +size on each axis, so size is half the edge length.
        ''' </summary>
        Private Function CreateCube(ByVal size As Single) As VertexBuffer
            ' Ecken je Seite (von aussen im Uhrzeigersinn: oben links, oben rechts, unten rechts, unten links), Bit 0/1/2 = +x/+y/+z
            Dim faces() As Integer = {2, 3, 1, 0, 7, 6, 4, 5, 6, 2, 0, 4, 3, 7, 5, 1, 6, 7, 3, 2, 5, 4, 0, 1}
            Dim order() As Integer = {0, 1, 2, 0, 2, 3} ' zwei Dreiecke je Seite
            Dim tu() As Single = {0, 1, 1, 0}
            Dim tv() As Single = {0, 0, 1, 1}
            Dim p(2) As Vector3
            Dim verts(35) As CustomVertex.PositionNormalTextured
            For i As Integer = 0 To 35 Step 3
                For j As Integer = 0 To 2
                    ' Corner index c picks a sign for each axis from its bits. Example: i = 0 is
                    ' face 0, and order 0, 1, 2 gives corners 2, 3, 1, which are (-s, s, -s), (s,
                    ' s, -s) and (s, -s, -s): the side facing the camera at z = -9.
                    Dim c As Integer = faces((i \ 6) * 4 + order(i Mod 6 + j))
                    p(j) = New Vector3(If((c And 1) = 0, -size, size), If((c And 2) = 0, -size, size), If((c And 4) = 0, -size, size))
                Next
                ' All three corners of a triangle share one flat normal. For that first triangle
                ' the edges (2s, 0, 0) and (2s, -2s, 0) cross to (0, 0, -4s²), which normalizes to
                ' (0, 0, -1) and points out of the cube.
                Dim n As Vector3 = CalculateVectorSurfaceNormal(p(0), p(1), p(2))
                For j As Integer = 0 To 2
                    ' k is the corner's place on its face, so on every face the top-left corner
                    ' gets texture coordinates (0, 0) and the bottom-right corner gets (1, 1).
                    Dim k As Integer = order(i Mod 6 + j)
                    verts(i + j) = New CustomVertex.PositionNormalTextured(p(j), n, tu(k), tv(k))
                Next
            Next
            Dim vb As New VertexBuffer(GetType(CustomVertex.PositionNormalTextured), 36, p_D3DDevice, Usage.None, CustomVertex.PositionNormalTextured.Format, Pool.Managed)
            vb.SetData(verts, 0, LockFlags.None)
            Return vb
        End Function

        ''' <summary>
        ''' Each texture is read from an embedded bitmap resource, written as BMP into a memory
        ''' stream and loaded from there at 256x256 in 16-bit R5G6B5 with one mip level; color key 0
        ''' turns color keying off. Any failure, including a missing resource, returns False.
        ''' </summary>
        Private Function LoadTextures() As Boolean
            Try
                Dim Bild As Bitmap
                Dim Stream As New IO.MemoryStream
                Dim ResManager As New Resources.ResourceManager(Me.GetType().Namespace & "", Me.GetType.Assembly)
                Bild = CType(ResManager.GetObject(""), Bitmap)
                Bild.Save(Stream, Imaging.ImageFormat.Bmp)
                Stream.Position = 0
                p_CubeTexture = TextureLoader.FromStream(p_D3DDevice, Stream, 256, 256, 1, Usage.None, Format.R5G6B5, Pool.Managed, Filter.Linear, Filter.Linear, 0)
                Bild.Dispose()
                Bild = CType(ResManager.GetObject(""), Bitmap)
                ' Empties the stream so that no bytes of the first image remain past the end of
                ' the second.
                Stream.SetLength(0)
                Bild.Save(Stream, Imaging.ImageFormat.Bmp)
                Stream.Position = 0
                p_CubeTexture2 = TextureLoader.FromStream(p_D3DDevice, Stream, 256, 256, 1, Usage.None, Format.R5G6B5, Pool.Managed, Filter.Linear, Filter.Linear, 0)
                Bild.Dispose()
                Bild = Nothing
                Stream.Close()
                Stream = Nothing
            Catch
                Return False
            End Try
            Return True
        End Function

        Private Function CalculateVectorSurfaceNormal(ByVal v1 As Vector3, ByVal v2 As Vector3, ByVal v3 As Vector3) As Vector3
            ' Takes the cross product of the edges v1→v2 and v1→v3 and normalizes it. With the
            ' faces table's clockwise-from-outside corner order, the result points outward in this
            ' left-handed setup.
            Return Vector3.Normalize(Vector3.Cross(Vector3.Subtract(v2, v1), Vector3.Subtract(v3, v1)))
        End Function

        Public ReadOnly Property Init() As Boolean
            Get
                Return p_Init
            End Get
        End Property

        Dim mAngle As Single

        Dim mLastTick As Integer

        Public Sub UpdateFrame()
            Try
                ' Adds elapsed milliseconds / 1000 as radians, which is one radian per second; for
                ' example, 16 ms between calls adds 0.016. On the first call mLastTick is 0, so
                ' the whole TickCount is added.
                mAngle += CSng((Environment.TickCount - mLastTick) / 1000)
                ' Reaching 2π resets the angle to 0 instead of subtracting 2π, so the rest of that
                ' step is dropped.
                If (mAngle >= Math.PI * 2) Then
                    mAngle = 0
                End If

                ' Rotate the cube around 2 axes.  Use the rotation amount
                'this time period calculated in the code above.

                p_D3DDevice.Transform.World = Matrix.Multiply(Matrix.RotationY(mAngle), Matrix.RotationX(mAngle))


                ' Once at least 1000 ms have passed, the count since the last sample becomes
                ' p_FPS, and the largest value seen is kept in SharedState.FPS for Program.Main to
                ' return. p_LastFPSCheck starts at 0, so the first call takes a sample at once.
                If (Environment.TickCount - p_LastFPSCheck) >= 1000 Then
                    p_LastFPSCheck = Environment.TickCount
                    p_FPS = p_FrameCount
                    If p_FPS > SharedState.FPS Then SharedState.FPS = p_FPS
                    p_FrameCount = 0
                End If

                p_FrameCount += 1

            Catch

            Finally
                ' Runs even after an error, so the next call measures only its own interval.
                mLastTick = Environment.TickCount

            End Try
        End Sub
        Public Sub RenderFrame()
            Try
                If (p_Init = False) Then Exit Sub
                If (mStop = True) Then Exit Sub

                Dim OsD As Sprite
                With p_D3DDevice
                    .Clear(ClearFlags.Target Or ClearFlags.ZBuffer, Color.Black, 1.0F, 0)

                    ' Start drawing the scene

                    .BeginScene()
                    .Material = p_Material
                    .SetStreamSource(0, p_vbCube, 0)
                    .SetTexture(0, p_CubeTexture)
                    .VertexFormat = CustomVertex.PositionNormalTextured.Format
                    .DrawPrimitives(PrimitiveType.TriangleList, 0, 12)
                    .RenderState.CullMode = Cull.CounterClockwise

                    ' Culling clockwise triangles removes the large cube's outward-facing sides,
                    ' so the camera sees its inner walls around the small cube. This mode stays
                    ' set, so from the second frame on the small cube is drawn with it too.
                    .RenderState.CullMode = Cull.Clockwise
                    .Material = p_Material
                    .SetStreamSource(0, p_vbCube2, 0)
                    .SetTexture(0, p_CubeTexture2)
                    .VertexFormat = CustomVertex.PositionNormalTextured.Format
                    .DrawPrimitives(PrimitiveType.TriangleList, 0, 12)
                    OsD = New Sprite(p_D3DDevice)
                    OsD.Begin(SpriteFlags.AlphaBlend)
                    p_Font.DrawText(OsD, "FPS: " & p_FPS, New Rectangle(10, 10, 400, 200), DrawTextFormat.None, Color.LightGreen)
                    OsD.End()
                    OsD.Dispose()
                    OsD = Nothing
                    ' End drawing the scene
                    .EndScene()

                    ' Present the backbuffer to the display
                    .Present()
                End With
            Catch
                Try
                    p_D3DDevice.EndScene() ' nach einem Fehler die Szene beenden, sonst scheitert jedes weitere BeginScene
                Catch
                End Try

            End Try
        End Sub

        ''' <summary>
        ''' Default property, so engine(i) = True switches device light i on and records it. Indexes
        ''' outside 0 to Lights.Count - 1 throw.
        ''' </summary>
        Default Public Property EnableLight(ByVal index As Int32) As Boolean
            Get
                If index >= 0 And index <= p_D3DDevice.Lights.Count - 1 Then
                    Return p_EnabledLights(index)
                Else
                    Throw New Exception("")
                End If
            End Get
            Set(ByVal Value As Boolean)
                If index >= 0 And index <= p_D3DDevice.Lights.Count - 1 Then
                    p_D3DDevice.Lights(index).Enabled = Value
                    p_EnabledLights(index) = Value
                Else
                    Throw New Exception("")
                End If
            End Set
        End Property
    End Class

End Namespace
