''' <summary>
''' The player's ship as a sprite, holding HP up to 3, a power level of 0 or 1, up to 3 bombs, a
''' destroyed flag and a blink counter for invincibility after a hit. P6Module holds the instance
''' and calls its methods on collisions and pickups.
''' </summary>
Public Class P6
    Inherits Sprite

    Private fHP As Integer
    Private fPow As Integer
    Private fBomb As Integer
    Private fBroken As Integer
    Private fInvincible As Integer

    Public Sub New()

        Handle = ImageHnd(G_P6)
        X = 320
        Y = 480 - Height
        Revise = DTRUE

        fHP = 3
        fPow = 0
        fBomb = 3
        fInvincible = 0

    End Sub

    Public Sub DrawEx()

        If fInvincible > 0 Then

            ' Only even counts are drawn, so the ship blinks. The 30 set by Damage gives 15 drawn
            ' frames out of 30.
            If fInvincible Mod 2 = 0 Then Draw()
            fInvincible = fInvincible - 1

            If fInvincible <= 0 Then fInvincible = 0

        Else

            Draw()

        End If

    End Sub

    Public Sub PowerUp()

        PlaySE(S_POWERUP)

        ' The first pickup sets power, and later ones pay the bonus and restore one HP.
        If fPow = 0 Then

            fPow = 1

        Else

            getBonus()

            fHP = fHP + 1
            If fHP > 3 Then fHP = 3

        End If

    End Sub

    Public Sub gainBomb()

        PlaySE(S_POWERUP)

        If fBomb < 3 Then

            fBomb = fBomb + 1

        Else

            fBomb = 3

            gainScore(10000)

        End If

    End Sub

    Public Sub useBomb()

        fBomb = fBomb - 1

    End Sub

    Public Sub Damage(pDam As Integer)

        fPow = 0
        Bonus = 2000

        fHP = fHP - pDam

        If fHP <= 0 Then

            ' fBroken -1 reads as True when DamageP6 tests it.
            fBroken = -1
            fHP = 0

        Else

            fInvincible = 30

        End If

    End Sub

    Public ReadOnly Property HP As Object

        Get

            Return fHP

        End Get

    End Property

    Public ReadOnly Property Pow As Object

        Get

            Return fPow

        End Get

    End Property

    Public ReadOnly Property Bomb As Object

        Get

            Return fBomb

        End Get

    End Property

    Public ReadOnly Property Invincible As Object

        Get

            If fInvincible > 0 Then Return True
            Return False

        End Get

    End Property

    Public ReadOnly Property Broken As Object

        Get

            Return fBroken

        End Get

    End Property

End Class
