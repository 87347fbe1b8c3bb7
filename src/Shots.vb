''' <summary>
''' Keeps a fixed pool of player bullets in oShot, where Nothing marks a free slot and the slot
''' number serves as the bullet's id. createShot fills the lowest free slots at the player's
''' position. ShotMain runs once per frame, moving every live bullet and then drawing it, so a
''' bullet cleared during the move pass is not drawn that frame. The ShotX-style accessors read a
''' slot by id and return -1 for an empty one.
''' </summary>
Module ShotModule

    '弾'

    Const SHOTS_MAX As Integer = 9999
    Dim oShot(SHOTS_MAX) As Shot

    Public Sub createShot()

        'P6のパワー別撃つ弾数'
        Dim vShotPow As Integer
        Dim i, wId, wX, wY As Integer
        ' Indexed by P6Pow(), so only power 0 or 1 has an entry. Power 0 gives loop bound 0, one
        ' shot. Power 1 gives bound 2, three shots with i = 0, 1, 2, and Shot.New uses i as the
        ' direction index.
        Dim wPow() As Integer = {0, 2}

        PlaySE(S_SHOT)

        vShotPow = wPow(P6Pow())

        For i = 0 To vShotPow
            wId = EmptyShotID()
            ' When the pool is full, EmptyShotID returns -1 and that bullet is dropped without
            ' error.
            If wId >= 0 Then
                wX = CInt(P6X() + P6W() / 2)
                wY = CInt(P6Y())
                oShot(wId) = New Shot(i, wX, wY)
            End If
        Next

    End Sub

    Public Sub eraseShot(pId As Integer)
        oShot(pId) = Nothing
    End Sub

    Public Sub clearShot()

        Dim i As Integer

        For i = 0 To SHOTS_MAX
            eraseShot(i)
        Next

    End Sub

    Public Sub ShotMain()

        moveShot()
        drawShot()

    End Sub

    Public Sub moveShot()

        Dim i As Integer

        For i = 0 To SHOTS_MAX
            If ShotExist(i) Then
                oShot(i).MoveEx()
                ' Out is raised by Sprite.Move because Shot sets Revise to DFALSE, so leaving the
                ' play area removes the bullet instead of clamping it.
                If oShot(i).Out = DTRUE Then
                    eraseShot(i)
                End If
            End If
        Next

    End Sub

    Public Sub drawShot()

        Dim i As Integer

        For i = 0 To SHOTS_MAX
            If ShotExist(i) Then
                oShot(i).Draw()
            End If
        Next

    End Sub

    Public Function ShotExist(pId As Integer) As Boolean
        If oShot(pId) IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function EmptyShotID() As Integer

        Dim i As Integer
        Dim wId As Integer = -1

        For i = 0 To SHOTS_MAX
            If ShotExist(i) = False Then
                wId = i
                Exit For
            End If
        Next

        Return wId

    End Function

    Public Function ShotX(pid As Integer) As Double
        If ShotExist(pid) Then
            Return oShot(pid).X
        Else
            Return -1
        End If
    End Function

    Public Function ShotY(pid As Integer) As Double
        If ShotExist(pid) Then
            Return oShot(pid).Y
        Else
            Return -1
        End If
    End Function

    Public Function ShotW(pid As Integer) As Double
        If ShotExist(pid) Then
            Return oShot(pid).Width
        Else
            Return -1
        End If
    End Function

    Public Function ShotH(pid As Integer) As Double
        If ShotExist(pid) Then
            Return oShot(pid).Height
        Else
            Return -1
        End If
    End Function

    Public Function ShotPow(pid As Integer) As Integer
        If ShotExist(pid) Then
            Return oShot(pid).AP
        Else
            Return -1
        End If
    End Function

    Public Function ShotsMax() As Integer
        Return SHOTS_MAX
    End Function

End Module

Public Class Shot
    Inherits Sprite

    Dim fAP As Integer
    Dim fVX, fVY As Integer

    Const SPEED As Integer = 5

    '''''''''''''''''

    Public Sub New(pDir As Integer, pX As Integer, pY As Integer)

        ' Angles are in degrees for directions 0, 1 and 2. Screen y grows downward, so 270 points
        ' straight up, and 240 and 300 lean left and right of it.
        Dim wDir() As Integer = {270, 240, 300}
        Dim wRad As Double

        ' Direction 0, the centre shot, uses the first image and attack power 2; the side shots
        ' use the second image and power 1.
        If pDir = 0 Then
            Handle = EasyDX.ImageHnd(G_SHOT1)
            fAP = 2
        Else
            Handle = EasyDX.ImageHnd(G_SHOT2)
            fAP = 1
        End If

        ' Width and Height are filled only when Handle is set, so this must follow the Handle
        ' assignment. The bullet ends up centred on pX with its bottom edge at pY.
        X = pX - Width / 2
        Y = pY - Height

        wRad = EasyDX.AngleToRadian(wDir(pDir))
        ' CInt rounds to whole pixels, so the straight shot moves 0 across and -5 in y each frame,
        ' which is 5 upward.
        fVX = CInt(Math.Cos(wRad) * SPEED)
        fVY = CInt(Math.Sin(wRad) * SPEED)

        Revise = DFALSE

    End Sub

    Public Sub MoveEx()
        Move(fVX, fVY)
    End Sub


    Public ReadOnly Property AP
        Get
            Return fAP
        End Get
    End Property

End Class
