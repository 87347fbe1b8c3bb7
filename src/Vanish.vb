''' <summary>
''' Runs the explosion animations: a pool of small explosions, one player explosion and one large
''' explosion. Each is a sprite that steps through six frames cut from a sheet by loadVanish. The
''' Make routines create them, and VanishMain, called each frame, draws every live one, advances its
''' frame and drops it after its last frame. When the player's explosion ends it starts the
''' game-over fade, and when the large one ends it turns scrolling back on.
''' </summary>
Module VanishModule

    '爆発モジュール'

    Const VANISHES_MAX As Integer = 100

    Dim oMyVanish As Vanish
    Dim oVanish(VANISHES_MAX) As Vanish
    Dim oVanishBig As VanishBig

    ''' <summary>
    ''' LoadDivGraph fills six handles, indices 0 to 5, and those are the only ones the DrawEx
    ''' methods read. loadVanish must therefore run before any explosion is drawn.
    ''' </summary>
    Dim vHndVanish(6) As Integer
    Dim vHndVanishB(6) As Integer

    Public Sub loadVanish()

        ' Cuts the sheet into six 32 by 32 cells, two across and three down.
        DxLibDLL.DX.LoadDivGraph("m\bomb.bmp", 6, 2, 3, 32, 32, vHndVanish)
        DxLibDLL.DX.LoadDivGraph("m\bombL.bmp", 6, 2, 3, 96, 96, vHndVanishB)

    End Sub

    Public Sub MyVanishMake()

        Dim wX, wY As Integer

        wX = CInt(P6X())
        wY = CInt(P6Y())
        EasyDX.PlaySE(S_SHOTDOWN)
        ' There is a single slot, so a new player explosion replaces one still running.
        oMyVanish = New Vanish(wX, wY)

    End Sub

    Public Sub VanishMake(pX As Integer, pY As Integer)

        Dim wId As Integer

        wId = VanishID()

        ' When all pool slots are busy, the explosion is skipped.
        If wId <> -1 Then
            oVanish(wId) = New Vanish(pX, pY)
        End If

    End Sub

    Public Sub VanishBigMake(pX As Integer, pY As Integer, pW As Integer, pH As Integer)

        Dim wX, wY As Integer

        ' Centres the 96 by 96 explosion on the given rectangle; for pX 200 and pW 64, wX is 200 +
        ' 32 - 48 = 184.
        wX = CInt(pX + pW / 2 - 48)
        wY = CInt(pY + pH / 2 - 48)

        ' Only one large explosion exists at a time, and a new one replaces the old.
        oVanishBig = New VanishBig(wX, wY)

    End Sub


    Public Sub VanishMain()

        Dim wId As Integer

        ' Runs to VANISHES_MAX - 1, matching VanishID, so the array's last slot is never used.
        For wId = 0 To VANISHES_MAX - 1
            If VanishExists(wId) = DTRUE Then
                oVanish(wId).DrawEx()
                If oVanish(wId).BeErase = DTRUE Then
                    VanishErase(wId)
                End If
            End If
        Next

        If oMyVanish IsNot Nothing Then
            oMyVanish.DrawEx()
            If oMyVanish.BeErase = DTRUE Then
                ' Clearing the field before SetFade means the fade is requested only once.
                oMyVanish = Nothing
                SetFade(FADE_GAMEOVER)
            End If
        End If

        If oVanishBig IsNot Nothing Then
            oVanishBig.DrawEx()
            If oVanishBig.BeErase = DTRUE Then
                VanishBigErase()
                SetScrollFlag(True)
            End If
        End If

    End Sub

    Public Sub VanishErase(pId As Integer)

        oVanish(pId) = Nothing

    End Sub

    Public Sub VanishBigErase()
        oVanishBig = Nothing
    End Sub

    Public Sub VanishClear()

        Dim i As Integer

        ' Leaves the player explosion running.
        VanishBigErase()

        For i = 0 To VANISHES_MAX - 1
            VanishErase(i)
        Next

    End Sub


    Public Function VanishID() As Integer

        Dim i As Integer
        Dim wId As Integer

        wId = -1

        For i = 0 To VANISHES_MAX - 1
            If VanishExists(i) = DFALSE Then
                wId = i
                Exit For
            End If
        Next

        Return wId

    End Function

    Public Function VanishExists(pId As Integer) As Integer

        If oVanish(pId) IsNot Nothing Then
            Return DTRUE
        Else
            Return DFALSE
        End If

    End Function

    Public Function HndVanish(pIdx As Integer) As Integer

        Return vHndVanish(pIdx)

    End Function

    Public Function HndBigVanish(pIdx As Integer) As Integer

        Return vHndVanishB(pIdx)

    End Function



End Module

''' <summary>
''' Never sets Handle, so its Width and Height stay 0; it draws through DrawEx with the shared
''' handles rather than Sprite.Draw.
''' </summary>
Public Class Vanish
    Inherits Sprite

    Dim fErase As Integer
    Dim vIndex As Integer
    Dim vCnt As Integer

    '''''''''''''''''

    Public Sub New(pX As Integer, pY As Integer)

        Me.X = pX
        Me.Y = pY
        vIndex = 0
        vCnt = 0

        fErase = DFALSE

    End Sub

    Public Sub DrawEx()

        ' Draws before advancing, so cell 0 shows for the first three calls. VanishMain removes
        ' the object in the same pass the flag is raised, so index 6 is never drawn.
        DxLibDLL.DX.DrawGraph(X, Y, HndVanish(vIndex), DTRUE)

        vCnt = vCnt + 1

        ' Each frame index is held for 3 calls; erase is flagged once it passes the last cell, 5.
        If vCnt > 2 Then
            vIndex = vIndex + 1
            vCnt = 0
        End If

        If vIndex > 5 Then
            fErase = DTRUE
        End If

    End Sub

    Public ReadOnly Property BeErase As Integer
        Get
            Return fErase
        End Get
    End Property

End Class

Public Class VanishBig
    Inherits Sprite

    Dim fErase As Integer
    Dim vIndex As Integer
    Dim vCnt As Integer

    '''''''''''''''''

    Public Sub New(pX As Integer, pY As Integer)

        Me.X = pX
        Me.Y = pY
        vIndex = 0
        vCnt = 0

        fErase = DFALSE

    End Sub

    Public Sub DrawEx()

        DxLibDLL.DX.DrawGraph(X, Y, HndBigVanish(vIndex), DTRUE)

        vCnt = vCnt + 1

        ' Holds each cell for four calls instead of three, so the large explosion lasts 24 calls
        ' against 18 for the small one.
        If vCnt > 3 Then
            vIndex = vIndex + 1
            vCnt = 0
        End If

        If vIndex > 5 Then
            fErase = DTRUE
        End If

    End Sub

    Public ReadOnly Property BeErase As Integer
        Get
            Return fErase
        End Get
    End Property

End Class
