' Shows the main form, pumps window messages on this thread until SharedState.running turns false,
' then closes the form and returns SharedState.FPS, the highest measured frame rate, as the exit
' code.
Imports TM_3D_Test

Namespace App

    Module Program

        <STAThread()> _
        Public Function Main() As Integer
            SharedState.FPS = -1
            Try
                Dim frm As MainForm = New MainForm
                frm.Show()
                Do While SharedState.running
                    Application.DoEvents()
                Loop
                Try
                    frm.Close()
                Catch ex As Exception

                End Try
                frm = Nothing
            Catch ex As Exception

            End Try
            Return SharedState.FPS
        End Function

    End Module

End Namespace
