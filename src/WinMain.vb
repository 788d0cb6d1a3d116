' Runs a Direct3D viewer. Main calls MyOnEventUser, which opens the 3D form, activates the
' renderer on it, sets a default camera, loads the texture list and the level, and then sets up
' the camera cogs from the 256 cog slots. Each frame draws the level, moves the enabled camera
' cogs and updates the camera, until Escape sets WeiterGo. Device-lost and device-reset events
' free and reload the textures in between. After the loop the handlers are removed before the
' textures, the renderer and the form are torn down.
Imports UserDefault
Imports System.Math

Friend Module WinMain

    Public MYUSER As New UserDefault.cUserDefault
    Public MyDeviceLoost As Boolean
    Dim MyMode As Boolean
    Dim WeiterGo As Boolean
    Dim MyName As String

    <STAThread()> _
    Public Sub Main()
        ' MyOnEventUser returns only after the loop has ended and everything is torn down, and End
        ' then terminates the process.
        MyOnEventUser()
        End
    End Sub

    ''' <summary>
    ''' Scans slots 0 to 255 and reads the position and rotation of each slot, whether or not it is
    ''' used; only slots named "ShowKamera" reach InitKamerra, while empty and "Default" slots are
    ''' skipped.
    ''' </summary>
    Public Sub InitCogAll()
        Dim i As Integer
        Dim tmpString As String
        For i = 0 To 255
            tmpString = MYUSER.GetCog(i)
            Dim X As Single = MYUSER.GetCogX(i)
            Dim Y As Single = MYUSER.GetCogY(i)
            Dim Z As Single = MYUSER.GetCogZ(i)
            Dim XR As Int16 = MYUSER.GetCogRX(i)
            Dim YR As Int16 = MYUSER.GetCogRY(i)
            Dim ZR As Int16 = MYUSER.GetCogRZ(i)
            If tmpString <> "" And tmpString <> "Default" Then
                Select Case tmpString
                    Case "ShowKamera"
                        InitKamerra(i, X, Y, Z, XR, YR, ZR, tmpString)
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' The per-frame counterpart of InitCogAll; it matches on the name read through LeseCogIdee
    ''' rather than GetCog.
    ''' </summary>
    Public Sub MoveCogAll()
        Dim i As Integer
        Dim tmpString As String
        For i = 0 To 255
            tmpString = MYUSER.LeseCogIdee(i)
            If tmpString <> "" And tmpString <> "Default" Then
                Select Case tmpString
                    Case "ShowKamera"
                        MoveKamerra(i)
                End Select
            End If
        Next
    End Sub

    Public Sub MyOnEventUser()
        MyMode = True
        MyName = "lev\Default.lev"

        'Init3D
        MYUSER.ShowDirectX3DForm()
        MYUSER.MYMK3D.Aktiviere(MYUSER.GetDirectX3DForm)

        ' Default camera at the origin, rotated 90/90; a ShowKamera cog replaces this in
        ' InitCogAll.
        MYUSER.MYMK3D.camWeltPositionX = 0.0F
        MYUSER.MYMK3D.camWeltPositionY = 0.0F
        MYUSER.MYMK3D.camWeltPositionZ = 0.0F
        MYUSER.MYMK3D.camRotatedX = 90
        MYUSER.MYMK3D.camRotatedY = 90
        MYUSER.MYMK3D.SetzeViewCam(MYUSER.MYMK3D.camRotatedX, MYUSER.MYMK3D.camRotatedY)
        ' Textures are loaded before the level is read and the cogs are set up.
        LeseAlleSurfaces()
        InitAllVertexes()

        MYUSER.LeseLevel(MyName)

        InitCogAll()

        'Events
        AddHandler MYUSER.MYMK3D.MyDeviceLoost, AddressOf OnMyDeviceLoost
        AddHandler MYUSER.MYMK3D.MyDeviceReset, AddressOf OnMyDeviceReset

        Do
            If MYUSER.GetKeyAsci = Keys.Escape Then
                WeiterGo = True
            End If
            ' While the device is lost, drawing is skipped and DoEvents keeps the form responsive;
            ' Escape is still checked on each pass.
            If MYUSER.MYMK3D.MyLoosed = False Then
                Try
                    MYUSER.MYMK3D.StartSynchronisation(False)

                    MYUSER.DrawLev()
                    MoveCogAll()

                    MYUSER.MYMK3D.BerechneCam()
                    MYUSER.MYMK3D.TextAusgabe(0, 5, "close to exit", True)

                    MYUSER.MYMK3D.EndeSynchronisation(FRAMES.FPS40)
                Catch ex As Microsoft.DirectX.Direct3D.DeviceLostException
                    MYUSER.MYMK3D.ProgrammMaximieren(MYUSER.GetDirectX3DForm)
                End Try
            Else
                Application.DoEvents()
            End If
        Loop Until WeiterGo = True

        ' The handlers are detached before teardown, so a late reset event cannot reload textures
        ' while they are being freed.
        RemoveHandler MYUSER.MYMK3D.MyDeviceLoost, AddressOf OnMyDeviceLoost
        RemoveHandler MYUSER.MYMK3D.MyDeviceReset, AddressOf OnMyDeviceReset


        '***********************************************************************
        '*** Delete all
        '***********************************************************************

        KillAllVertexes()
        LöscheAlleSurfaces()

        'DeAktive
        MYUSER.MYMK3D.DeAktiviere()
        MYUSER.DeleteDirectX3DForm()

    End Sub

    ''' <summary>
    ''' Frees the textures when the device is lost; OnMyDeviceReset reloads them in the same order
    ''' as at startup.
    ''' </summary>
    Private Sub OnMyDeviceLoost(ByVal TheForm As Form)
        KillAllVertexes()
        LöscheAlleSurfaces()
    End Sub

    Private Sub OnMyDeviceReset(ByVal TheForm As Form)
        LeseAlleSurfaces()
        InitAllVertexes()
    End Sub

    Public Sub LeseAlleSurfaces()
        MYUSER.LeseTexturListe("textur.txt")
    End Sub

    Public Sub LöscheAlleSurfaces()
        MYUSER.LöscheTexturListe()
    End Sub

    Public Sub InitAllVertexes()

    End Sub

    Public Sub KillAllVertexes()

    End Sub

    Public Sub InitKamerra(ByVal Self As Integer, ByVal X As Single, ByVal Y As Single, ByVal Z As Single, _
                            ByVal XR As Int16, ByVal YR As Int16, ByVal ZR As Int16, ByVal Idee As String)
        ' The camera is offset by 0.5 on each axis; a cog at (2, 0, 3) puts it at (2.5, 0.5, 3.5).
        ' The cog is then marked enabled and visible and given its name, so that MoveKamerra acts
        ' on it.
        MYUSER.MYMK3D.camWeltPositionX = X + 0.5
        MYUSER.MYMK3D.camWeltPositionY = Y + 0.5
        MYUSER.MYMK3D.camWeltPositionZ = Z + 0.5
        MYUSER.MYMK3D.camRotatedX = XR
        MYUSER.MYMK3D.camRotatedY = YR
        MYUSER.MYMK3D.SetzeViewCam(XR, YR)
        MYUSER.SetzeCogEnabled(Self, True)
        MYUSER.SetzeCogVisibled(Self, True)
        MYUSER.SetzeCogIdee(Self, Idee)
    End Sub

    Public Sub MoveKamerra(ByVal Self As Integer)
        If MYUSER.LeseCogEnabled(Self) = False Then Exit Sub
        ' The position is saved before SchaueCam moves the camera, so that either collision test
        ' can undo this frame's step.
        MYUSER.MYMK3D.camWeltPositionXBackup = MYUSER.MYMK3D.camWeltPositionX
        MYUSER.MYMK3D.camWeltPositionYBackup = MYUSER.MYMK3D.camWeltPositionY
        MYUSER.MYMK3D.camWeltPositionZBackup = MYUSER.MYMK3D.camWeltPositionZ

        MYUSER.MYMK3D.SchaueCam(0.025, 5)
        ' If RaumCollision is True for the new position against the box from (-1, -1, -1) to (10,
        ' 6, 10), the step is reverted; LevColCheck then tests whichever position remains.
        If MYUSER.MYMK3D.RaumCollision(New Microsoft.DirectX.Vector3(-1.0F, -1.0F, -1.0F), _
                  New Microsoft.DirectX.Vector3(10.0F, 6.0F, 10.0F), _
                  New Microsoft.DirectX.Vector3(MYUSER.MYMK3D.camWeltPositionX, _
                   MYUSER.MYMK3D.camWeltPositionY, MYUSER.MYMK3D.camWeltPositionZ)) = True Then
            MYUSER.MYMK3D.camWeltPositionX = MYUSER.MYMK3D.camWeltPositionXBackup
            MYUSER.MYMK3D.camWeltPositionY = MYUSER.MYMK3D.camWeltPositionYBackup
            MYUSER.MYMK3D.camWeltPositionZ = MYUSER.MYMK3D.camWeltPositionZBackup
        End If
        If MYUSER.LevColCheck(MYUSER.MYMK3D.camWeltPositionX, MYUSER.MYMK3D.camWeltPositionY, _
                                      MYUSER.MYMK3D.camWeltPositionZ) Then
            MYUSER.MYMK3D.camWeltPositionX = MYUSER.MYMK3D.camWeltPositionXBackup
            MYUSER.MYMK3D.camWeltPositionY = MYUSER.MYMK3D.camWeltPositionYBackup
            MYUSER.MYMK3D.camWeltPositionZ = MYUSER.MYMK3D.camWeltPositionZBackup
        End If
        If MYUSER.LeseCogVisibled(Self) = False Then Exit Sub
    End Sub

End Module
