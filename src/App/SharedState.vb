Namespace App

    Public Module SharedState

        Public FPS As Integer 'highest frames per second, -1 until the engine measured one
        Public running As Boolean 'True while the 3D test runs

    End Module

End Namespace
