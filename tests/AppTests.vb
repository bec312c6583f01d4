Imports System.Reflection
Imports System.Threading
Imports App
Imports TM_3D_Test
Imports Xunit

Public Class AppTests

    ' The program runs for its test time, then exits with the highest FPS (-1 is 255 to the shell)
    <Fact()> Public Sub RunEndsByItselfWithMeasuredFPS()
        Dim run As Process = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App.exe") & """") With {.UseShellExecute = False})
        Assert.True(run.WaitForExit(60000))
        Assert.InRange(run.ExitCode, 1, 254)
    End Sub

    ' The exit code is the highest FPS: a lower count does not replace it
    <Fact()> Public Sub UpdateFrameKeepsTheHighestFPS()
        Dim engine As New clsEngine(New Form, 640, 480, 32)
        SharedState.FPS = 1000
        engine.UpdateFrame()
        Assert.Equal(1000, SharedState.FPS)
    End Sub

    ' Closing the window ends the run and the render thread
    <Fact()> Public Sub ClosingTheWindowEndsTheRun()
        Dim frm As New MainForm
        frm.Show()
        Assert.True(SharedState.running)
        Dim t As Thread = CType(GetType(MainForm).GetField("t", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm), Thread)
        frm.Close()
        Assert.False(SharedState.running)
        Assert.True(t.Join(5000))
    End Sub

    ' Full screen starts with a colour depth of 16 or 32, not with another
    <Fact()> Public Sub FullScreenEngineNeedsDepth16Or32()
        Assert.True(New clsEngine(New Form, 640, 480, 16).Init)
        Assert.True(New clsEngine(New Form, 640, 480, 32).Init)
        Assert.False(New clsEngine(New Form, 640, 480, 24).Init)
    End Sub

    ' EnableLight switches the three lights and reads them back; another index throws
    <Fact()> Public Sub EnableLightSwitchesTheThreeLights()
        Dim engine As New clsEngine(New Form, 640, 480, 32)
        engine(1) = True
        Assert.True(engine(1))
        engine(1) = False
        Assert.False(engine(1))
        Assert.Throws(Of Exception)(Sub() engine(3) = True)
        Assert.Throws(Of Exception)(Function() engine(3))
    End Sub

End Class
