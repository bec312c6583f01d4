' Stand-in for Managed DirectX 9 (Microsoft.DirectX): only what TM_3D_Test calls.
' Vector3 and Matrix hand their math on to SharpDX.Mathematics.

Namespace Microsoft.DirectX

    Public Class DirectXException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Unlike Microsoft.DirectX.Vector3, which has public X, Y and Z fields, this one hides its
    ''' components in a SharpDX vector and offers only the shared functions below.
    ''' </summary>
    Public Structure Vector3
        Friend p_Value As SharpDX.Vector3

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            p_Value = New SharpDX.Vector3(x, y, z)
        End Sub

        Private Sub New(ByVal value As SharpDX.Vector3)
            p_Value = value
        End Sub

        Public Shared Function Cross(ByVal left As Vector3, ByVal right As Vector3) As Vector3
            Return New Vector3(SharpDX.Vector3.Cross(left.p_Value, right.p_Value))
        End Function

        Public Shared Function Subtract(ByVal left As Vector3, ByVal right As Vector3) As Vector3
            Return New Vector3(SharpDX.Vector3.Subtract(left.p_Value, right.p_Value))
        End Function

        Public Shared Function Normalize(ByVal source As Vector3) As Vector3
            Return New Vector3(SharpDX.Vector3.Normalize(source.p_Value))
        End Function
    End Structure

    Public Structure Matrix
        Private p_Value As SharpDX.Matrix

        Private Sub New(ByVal value As SharpDX.Matrix)
            p_Value = value
        End Sub

        Public Shared Function Identity() As Matrix
            Return New Matrix(SharpDX.Matrix.Identity)
        End Function

        Public Shared Function LookAtLH(ByVal cameraPosition As Vector3, ByVal cameraTarget As Vector3, ByVal cameraUpVector As Vector3) As Matrix
            Return New Matrix(SharpDX.Matrix.LookAtLH(cameraPosition.p_Value, cameraTarget.p_Value, cameraUpVector.p_Value))
        End Function

        Public Shared Function PerspectiveFovLH(ByVal fieldOfViewY As Single, ByVal aspectRatio As Single, ByVal znearPlane As Single, ByVal zfarPlane As Single) As Matrix
            Return New Matrix(SharpDX.Matrix.PerspectiveFovLH(fieldOfViewY, aspectRatio, znearPlane, zfarPlane))
        End Function

        Public Shared Function RotationX(ByVal angle As Single) As Matrix
            Return New Matrix(SharpDX.Matrix.RotationX(angle))
        End Function

        Public Shared Function RotationY(ByVal angle As Single) As Matrix
            Return New Matrix(SharpDX.Matrix.RotationY(angle))
        End Function

        Public Shared Function Multiply(ByVal left As Matrix, ByVal right As Matrix) As Matrix
            Return New Matrix(SharpDX.Matrix.Multiply(left.p_Value, right.p_Value))
        End Function
    End Structure

End Namespace
