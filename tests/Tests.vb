Imports Xunit

Public Class Tests
    <Fact>
    Public Sub CameraStartsAtLevelAndWalksUntilBlocked()
        IO.File.WriteAllLines("t.lev", {"Cog;Default;0;0;0;0;0;0", "Cog;ShowKamera;2;0;3;90;90;0", "Block;2;0;5;0"})
        MYUSER.LeseLevel("t.lev")
        InitCogAll()
        ' The expected values are the ShowKamera cog's coordinates (2, 0, 3), each plus 0.5.
        Assert.Equal({2.5F, 0.5F, 3.5F}, {MYUSER.MYMK3D.camWeltPositionX, MYUSER.MYMK3D.camWeltPositionY, MYUSER.MYMK3D.camWeltPositionZ})
        Assert.Equal("ShowKamera", MYUSER.LeseCogIdee(1))
        ' Counts all 256 slots; a Nothing Idee compares equal to "" in VB, so only the ShowKamera
        ' slot counts.
        Assert.Equal(1, Enumerable.Range(0, 256).Count(Function(i) MYUSER.LeseCogIdee(i) <> ""))
        MYUSER.MYMK3D.MyTasten(Keys.Up) = True
        For i = 1 To 200 : MoveCogAll() : Next
        ' The block at cell z=5 starts at Z=5, so forward motion must stop just short of it.
        Assert.InRange(MYUSER.MYMK3D.camWeltPositionZ, 4.97F, 5.0F)
        MYUSER.MYMK3D.MyTasten(Keys.Up) = False
        MYUSER.MYMK3D.MyTasten(Keys.Down) = True
        For i = 1 To 400 : MoveCogAll() : Next
        Assert.InRange(MYUSER.MYMK3D.camWeltPositionZ, -1.0F, -0.97F)
        MYUSER.MYMK3D.MyTasten(Keys.Down) = False
    End Sub

    <Fact>
    Public Sub ProgramComesBackFromMinimizedAndEndsOnClose()
        Dim Ticks As Integer, Reset As Boolean
        Dim T As New Timer With {.Interval = 1000}
        AddHandler T.Tick, Sub()
                               Ticks += 1
                               If Ticks > 1 Then MYUSER.GetDirectX3DForm.Close() : Return
                               AddHandler MYUSER.MYMK3D.MyDeviceReset, Sub(F) Reset = True
                               MYUSER.GetDirectX3DForm.WindowState = FormWindowState.Minimized
                           End Sub
        T.Start()
        MyOnEventUser()
        T.Stop()
        ' The stub Device raises DeviceReset only on a resize to a non-minimized state, so this
        ' needs the window restored after the minimize.
        Assert.True(Reset)
    End Sub
End Class
