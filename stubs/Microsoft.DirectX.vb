' Plain stand-in for Managed DirectX, which runs only on Windows: it draws nothing.
Public Structure Vector3
    Public X, Y, Z As Single
    Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Me.X = X : Me.Y = Y : Me.Z = Z
    End Sub
End Structure

Public Class Matrix
    ''' <summary>
    ''' Ignores its vectors and returns an empty matrix, unlike Managed DirectX, where LookAtLH
    ''' builds a left-handed view matrix.
    ''' </summary>
    Public Shared Function LookAtLH(ByVal eye As Vector3, ByVal at As Vector3, ByVal up As Vector3) As Matrix
        Return New Matrix
    End Function
    Public Shared Function Translation(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
        Return New Matrix
    End Function
End Class

Namespace Direct3D
    Public Class DeviceLostException : Inherits Exception : End Class
    Public Enum DeviceType : Hardware : End Enum
    Public Enum CreateFlags : SoftwareVertexProcessing : End Enum
    Public Enum SwapEffect : Discard : End Enum
    Public Enum ClearFlags : Target : End Enum

    Public Class PresentParameters
        Public Windowed As Boolean, SwapEffect As SwapEffect
    End Class

    Public Class Transforms
        Public World, View As Matrix
    End Class

    Public Class Texture
        Public Sub Dispose() : End Sub
    End Class

    Public Class TextureLoader
        ''' <summary>
        ''' Opens no file, so any path yields a texture, unlike Managed DirectX, whose loader throws
        ''' when the file can't be loaded.
        ''' </summary>
        Public Shared Function FromFile(ByVal device As Device, ByVal srcFile As String) As Texture
            Return New Texture
        End Function
    End Class

    Public Class Mesh
        Public Shared Function Box(ByVal device As Device, ByVal width As Single, ByVal height As Single, ByVal depth As Single) As Mesh
            Return New Mesh
        End Function
        Public Sub DrawSubset(ByVal attributeId As Integer) : End Sub
    End Class

    Public Class Font
        Public Sub New(ByVal device As Device, ByVal font As System.Drawing.Font) : End Sub
        Public Sub DrawText(ByVal sprite As Object, ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal color As Color) : End Sub
    End Class

    Public Class Device
        Public Transform As New Transforms
        Public Event DeviceLost As EventHandler
        Public Event DeviceReset As EventHandler
        Dim Window As Form

        Public Sub New(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal renderWindow As Control, _
                       ByVal behaviorFlags As CreateFlags, ByVal ParamArray presentationParameters As PresentParameters())
            Window = renderWindow
            AddHandler Window.Resize, AddressOf OnResize
        End Sub

        Sub OnResize(ByVal sender As Object, ByVal e As EventArgs)
            If Window.WindowState <> FormWindowState.Minimized Then RaiseEvent DeviceLost(Me, e) : RaiseEvent DeviceReset(Me, e)
        End Sub

        Public Sub Present()
            If Window.WindowState = FormWindowState.Minimized Then Throw New DeviceLostException
        End Sub

        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal zdepth As Single, ByVal stencil As Integer) : End Sub
        Public Sub BeginScene() : End Sub
        Public Sub EndScene() : End Sub
        Public Sub SetTexture(ByVal stage As Integer, ByVal texture As Texture) : End Sub
        Public Sub Dispose() : End Sub
    End Class
End Namespace
