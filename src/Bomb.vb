''' <summary>
''' The player's bomb, one at a time. Going off, it damages every enemy on screen; while it lasts,
''' its picture covers the play area and every enemy bullet is erased.
''' </summary>
Module BombModule

    Const BOMB_TIME As Integer = 60
    ''' <summary>
    ''' Enough to destroy a small enemy (2 HP) and a mid-boss (10 HP).
    ''' </summary>
    Const BOMB_DAMAGE As Integer = 10

    Dim oBomb As Bomb

    Public Sub createBomb()

        Dim i As Integer

        If BombExist() Then Exit Sub

        PlaySE(S_BOMB)
        oBomb = New Bomb(BOMB_TIME)

        ' damageEnemy scores, sounds, explodes and drops items just as a shot does.
        For i = 0 To EnemiesMax()
            If EnemyExist(i) Then
                damageEnemy(i, BOMB_DAMAGE)
            End If
        Next

    End Sub

    Public Sub BombMain()

        If BombExist() = False Then Exit Sub

        clearBallet()

        oBomb.DrawEx()
        If oBomb.BeErase = DTRUE Then
            eraseBomb()
        End If

    End Sub

    Public Sub eraseBomb()
        oBomb = Nothing
    End Sub

    Public Function BombExist() As Boolean
        Return oBomb IsNot Nothing
    End Function

End Module

Public Class Bomb
    Inherits Sprite

    Dim fTime As Integer

    Public Sub New(pTime As Integer)

        Handle = ImageHnd(G_BOMB)
        X = SCREEN_X
        Y = SCREEN_Y
        fTime = pTime

    End Sub

    ''' <summary>
    ''' Each draw takes one frame off the time left; erase is flagged when none is left.
    ''' </summary>
    Public Sub DrawEx()

        Draw()
        fTime = fTime - 1

    End Sub

    Public ReadOnly Property BeErase As Integer
        Get
            If fTime <= 0 Then Return DTRUE
            Return DFALSE
        End Get
    End Property

End Class
