' Runs a timed rendering test. Loading the form creates the engine and, if its initialization
' succeeds, sets SharedState.running and starts a separate thread that updates and renders frames
' until testSeconds have passed. Clearing SharedState.running, either by that timer or by closing
' the form, ends both that thread's loop and the message loop in Program.Main. Closing the form
' also disposes the engine.
Imports System.Threading
Imports App

Namespace TM_3D_Test

    Partial Public Class MainForm
        Private engine As clsEngine
        Private t As Thread
        Dim startTime As Date = Nothing

        Public Sub New()
            MyBase.New()
            '
            'Bei Aufrufen des Windows Form-Designers erforderlich
            '
            InitializeComponent()
        End Sub

        Private Sub frmCube_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
            Try
                SharedState.running = False
            Catch ex As Exception

            End Try

            Try
                engine.dispose()
                engine = Nothing
            Catch ex As Exception

            End Try

        End Sub

        Private Sub frmCube_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            Try
                engine = New clsEngine(Me)
                If (engine.Init = True) Then
                    SharedState.running = True
                Else
                    Me.Close()
                End If
                ' A foreground thread keeps the process alive until its loop sees running turn
                ' false.
                t = New Thread(AddressOf main)
                t.IsBackground = False
                t.SetApartmentState(ApartmentState.STA)
                t.Priority = ThreadPriority.Highest

                t.Start()
            Catch ex As Exception
                MessageBox.Show(ex.StackTrace)
                Me.Close()
            End Try
        End Sub

        Private Const testSeconds As Integer = 10 'Dauer des Tests

        Private Sub main()
            startTime = Now
            Do While SharedState.running
                Try
                    engine.UpdateFrame()
                    engine.RenderFrame()
                Catch ex As Exception

                End Try
                ' The test ends testSeconds after this thread started, not after the form loaded.
                If Now.Subtract(startTime).TotalSeconds >= testSeconds Then SharedState.running = False
            Loop
        End Sub

    End Class

End Namespace
