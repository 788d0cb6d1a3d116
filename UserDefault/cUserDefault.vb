''' <summary>
''' Holds one cMK3D and the current level. LeseLevel reads semicolon-separated lines into up to 256
''' cog records and a list of block cells, and the getters and setters reach cog fields by slot
''' index. LeseTexturListe loads textures on MYMK3D's device, so Aktiviere must have run first.
''' DrawLev then draws each block as a unit box in its cell, using the texture chosen by the block's
''' fourth number, and LevColCheck tests whether a point lies in any block cell. ShowDirectX3DForm
''' creates the form whose typed keys feed GetKeyAsci.
''' </summary>
Public Class cUserDefault
    Public MYMK3D As New cMK3D
    Dim MyForm As Form
    ''' <summary>
    ''' Last typed character code from KeyPress, set to Escape when the form closes; reading it does
    ''' not clear it.
    ''' </summary>
    Dim MyKey As Integer
    Dim MyCogs(255) As Cog
    Dim MyBlocks As New List(Of Integer())
    Dim MyTexturen As New List(Of Texture)
    Dim MyBox As Mesh

    Structure Cog
        Dim Name, Idee As String, X, Y, Z As Single, RX, RY, RZ As Int16, Enabled, Visibled As Boolean
    End Structure

    Public Sub ShowDirectX3DForm()
        MyForm = New Form
        AddHandler MyForm.KeyPress, Sub(sender, e) MyKey = AscW(e.KeyChar)
        AddHandler MyForm.FormClosed, Sub(sender, e) MyKey = Keys.Escape
        MyForm.Show()
    End Sub

    Public Function GetDirectX3DForm() As Form
        Return MyForm
    End Function

    Public Sub DeleteDirectX3DForm()
        MyForm.Dispose()
    End Sub

    Public Function GetKeyAsci() As Integer
        Return MyKey
    End Function

    Public Sub LeseLevel(ByVal Name As String)
        Dim n As Integer
        ' ReDim wipes all 256 slots, so cogs of a previous level don't linger; a 257th Cog line
        ' throws.
        ReDim MyCogs(255)
        MyBlocks.Clear()
        For Each Zeile As String In IO.File.ReadAllLines(Name)
            Dim f() As String = Zeile.Split(";"c)
            Select Case f(0)
                Case "Cog"
                    ' Lines split on ';': e.g. "Cog;ShowKamera;2;0;3;90;90;0" fills slot n with
                    ' X=2, Z=3, RX=RY=90; Val gives 0 for non-numeric text, and Idee, Enabled and
                    ' Visibled stay at their defaults.
                    MyCogs(n) = New Cog With {.Name = f(1), .X = Val(f(2)), .Y = Val(f(3)), .Z = Val(f(4)), _
                                              .RX = Val(f(5)), .RY = Val(f(6)), .RZ = Val(f(7))}
                    n += 1
                Case "Block"
                    ' Stored as {x, y, z, texture index}.
                    MyBlocks.Add({Val(f(1)), Val(f(2)), Val(f(3)), Val(f(4))})
            End Select
        Next
    End Sub

    Public Function GetCog(ByVal i As Integer) As String
        Return MyCogs(i).Name
    End Function

    Public Function GetCogX(ByVal i As Integer) As Single
        Return MyCogs(i).X
    End Function

    Public Function GetCogY(ByVal i As Integer) As Single
        Return MyCogs(i).Y
    End Function

    Public Function GetCogZ(ByVal i As Integer) As Single
        Return MyCogs(i).Z
    End Function

    Public Function GetCogRX(ByVal i As Integer) As Int16
        Return MyCogs(i).RX
    End Function

    Public Function GetCogRY(ByVal i As Integer) As Int16
        Return MyCogs(i).RY
    End Function

    Public Function GetCogRZ(ByVal i As Integer) As Int16
        Return MyCogs(i).RZ
    End Function

    Public Function LeseCogIdee(ByVal i As Integer) As String
        Return MyCogs(i).Idee
    End Function

    Public Sub SetzeCogIdee(ByVal i As Integer, ByVal Idee As String)
        MyCogs(i).Idee = Idee
    End Sub

    Public Function LeseCogEnabled(ByVal i As Integer) As Boolean
        Return MyCogs(i).Enabled
    End Function

    Public Sub SetzeCogEnabled(ByVal i As Integer, ByVal Enabled As Boolean)
        MyCogs(i).Enabled = Enabled
    End Sub

    Public Function LeseCogVisibled(ByVal i As Integer) As Boolean
        Return MyCogs(i).Visibled
    End Function

    Public Sub SetzeCogVisibled(ByVal i As Integer, ByVal Visibled As Boolean)
        MyCogs(i).Visibled = Visibled
    End Sub

    Public Function LevColCheck(ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As Boolean
        ' Int floors, so block {2,0,5} covers 2≤X<3, 0≤Y<1, 5≤Z<6; X=-0.3 maps to cell -1.
        Return MyBlocks.Exists(Function(b) b(0) = Int(X) And b(1) = Int(Y) And b(2) = Int(Z))
    End Function

    Public Sub DrawLev()
        If MyBox Is Nothing Then MyBox = Mesh.Box(MYMK3D.MyDevice, 1, 1, 1)
        For Each b As Integer() In MyBlocks
            MYMK3D.MyDevice.SetTexture(0, MyTexturen(b(3)))
            ' The +0.5 centres the unit box in its cell, matching the cells LevColCheck tests.
            MYMK3D.MyDevice.Transform.World = Matrix.Translation(b(0) + 0.5F, b(1) + 0.5F, b(2) + 0.5F)
            MyBox.DrawSubset(0)
        Next
    End Sub

    Public Sub LeseTexturListe(ByVal Name As String)
        For Each Datei As String In IO.File.ReadAllLines(Name)
            MyTexturen.Add(TextureLoader.FromFile(MYMK3D.MyDevice, Datei))
        Next
    End Sub

    Public Sub LöscheTexturListe()
        For Each T As Texture In MyTexturen
            T.Dispose()
        Next
        MyTexturen.Clear()
    End Sub
End Class
