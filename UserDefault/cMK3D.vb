''' <summary>
''' Drives a Direct3D device for one windowed form, with a free-moving camera and frame pacing.
''' Aktiviere must run first: it creates the device and font, records held keys in MyTasten, and
''' forwards device loss and reset as events. Each frame runs StartSynchronisation, then the
''' drawing, then EndeSynchronisation, which presents the frame and waits out the rest of the frame
''' time that FRAMES gives. SchaueCam turns and moves the camera from MyTasten, and BerechneCam then
''' turns the position and MyBlick into the view matrix.
''' </summary>
Public Enum FRAMES
    FPS40 = 40
End Enum

Public Class cMK3D
    Public Event MyDeviceLoost(ByVal TheForm As Form)
    Public Event MyDeviceReset(ByVal TheForm As Form)
    Public MyLoosed As Boolean
    Public MyDevice As Device
    Public camWeltPositionX, camWeltPositionY, camWeltPositionZ As Single
    Public camWeltPositionXBackup, camWeltPositionYBackup, camWeltPositionZBackup As Single
    Public camRotatedX, camRotatedY As Single
    ''' <summary>
    ''' Indexed by key code; an entry is True from KeyDown until KeyUp.
    ''' </summary>
    Public MyTasten(255) As Boolean
    Dim MyFont As Direct3D.Font
    Dim MyBlick As Vector3
    Dim MyUhr As Stopwatch

    Public Sub Aktiviere(ByVal TheForm As Form)
        MyDevice = New Device(0, DeviceType.Hardware, TheForm, CreateFlags.SoftwareVertexProcessing, _
                              New PresentParameters With {.Windowed = True, .SwapEffect = SwapEffect.Discard})
        MyFont = New Direct3D.Font(MyDevice, TheForm.Font)
        AddHandler TheForm.KeyDown, Sub(sender, e) MyTasten(e.KeyCode) = True
        AddHandler TheForm.KeyUp, Sub(sender, e) MyTasten(e.KeyCode) = False
        AddHandler MyDevice.DeviceLost, Sub(sender, e) RaiseEvent MyDeviceLoost(TheForm)
        AddHandler MyDevice.DeviceReset, Sub(sender, e)
                                             MyLoosed = False
                                             RaiseEvent MyDeviceReset(TheForm)
                                         End Sub
    End Sub

    Public Sub DeAktiviere()
        MyDevice.Dispose()
    End Sub

    Public Sub SetzeViewCam(ByVal RX As Single, ByVal RY As Single)
        ' Converts degrees to radians; RX tilts away from straight up (+Y) and RY turns around Y,
        ' giving a unit vector, e.g. RX=90, RY=90 gives about (0, 0, 1).
        Dim A As Double = RX * PI / 180, B As Double = RY * PI / 180
        MyBlick = New Vector3(Sin(A) * Cos(B), Cos(A), Sin(A) * Sin(B))
    End Sub

    Public Sub SchaueCam(ByVal Tempo As Single, ByVal Drehung As Single)
        If MyTasten(Keys.Left) Then camRotatedY += Drehung
        If MyTasten(Keys.Right) Then camRotatedY -= Drehung
        SetzeViewCam(camRotatedX, camRotatedY)
        ' Down wins over Up; with neither held, the camera only turns.
        If MyTasten(Keys.Down) Then Tempo = -Tempo Else If Not MyTasten(Keys.Up) Then Tempo = 0
        camWeltPositionX += MyBlick.X * Tempo
        camWeltPositionY += MyBlick.Y * Tempo
        camWeltPositionZ += MyBlick.Z * Tempo
    End Sub

    Public Function RaumCollision(ByVal Min As Vector3, ByVal Max As Vector3, ByVal Pos As Vector3) As Boolean
        Return Pos.X < Min.X Or Pos.Y < Min.Y Or Pos.Z < Min.Z Or Pos.X > Max.X Or Pos.Y > Max.Y Or Pos.Z > Max.Z
    End Function

    Public Sub BerechneCam()
        ' The target is one unit along MyBlick with +Y as up, so RX near 0 or 180 makes the view
        ' direction parallel to up and the matrix degenerate.
        MyDevice.Transform.View = Matrix.LookAtLH(New Vector3(camWeltPositionX, camWeltPositionY, camWeltPositionZ), _
            New Vector3(camWeltPositionX + MyBlick.X, camWeltPositionY + MyBlick.Y, camWeltPositionZ + MyBlick.Z), _
            New Vector3(0, 1, 0))
    End Sub

    Public Sub TextAusgabe(ByVal X As Integer, ByVal Y As Integer, ByVal Text As String, ByVal Hell As Boolean)
        MyFont.DrawText(Nothing, Text, X, Y, If(Hell, Color.White, Color.Black))
    End Sub

    Public Sub StartSynchronisation(ByVal OhneLöschen As Boolean)
        MyUhr = Stopwatch.StartNew()
        If Not OhneLöschen Then MyDevice.Clear(ClearFlags.Target, Color.Black, 1, 0)
        MyDevice.BeginScene()
    End Sub

    Public Sub EndeSynchronisation(ByVal Bilder As FRAMES)
        MyDevice.EndScene()
        MyDevice.Present()
        ' 1000 \ 40 = 25 ms per frame; DoEvents keeps key and close messages flowing while
        ' waiting.
        Do While MyUhr.ElapsedMilliseconds < 1000 \ Bilder
            Application.DoEvents()
        Loop
    End Sub

    Public Sub ProgrammMaximieren(ByVal TheForm As Form)
        ' Set before maximizing, since the resulting resize can raise DeviceReset, whose handler
        ' clears it again.
        MyLoosed = True
        TheForm.WindowState = FormWindowState.Maximized
    End Sub
End Class
