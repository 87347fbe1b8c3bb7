' Owns the player ship and wraps it for other modules: CreateP6 makes it, moveP6 turns pad input
' into movement, rapid fire and bombs each frame, and DamageP6 applies hits and drops the
' reference once the ship is destroyed. The status functions check P6Exist first and return
' fallbacks (-1, 0 bombs, not invincible) when there is no ship, so callers can keep polling after
' it is gone.
Imports DxLibDLL


Module P6Module

    Dim oP6 As P6
    ''' <summary>
    ''' Frames the fire button has been held. A shot is made whenever this is a multiple of RAPID.
    ''' </summary>
    Dim rap As Integer
    ''' <summary>
    ''' True while the bomb button stays down, so one press uses at most one bomb.
    ''' </summary>
    Dim pu As Boolean
    Const RAPID As Integer = 15

    Public Sub CreateP6()

        oP6 = New P6

        rap = 0
        pu = False

    End Sub

    Public Sub EraseP6()

        oP6 = Nothing

    End Sub

    Public Sub P6Main()

        moveP6()
        drawP6()

    End Sub


    Public Sub moveP6()

        If P6Exist() = False Then Exit Sub

        Joypad(DX.DX_INPUT_KEY_PAD1)

        Dim vSt As Double
        Dim vSb As Double
        Dim Mx As Double, My As Double

        vSt = Stick()
        vSb = Strig()

        Mx = 0
        My = 0


        ' Bits 8, 4, 2 and 1 are up, down, left and right. When opposite bits are both set the
        ' later test wins, and diagonals move 3 on each axis.
        If vSt And 8 Then

            My = -3

        End If

        If vSt And 4 Then

            My = 3

        End If

        If vSt And 2 Then

            Mx = -3

        End If

        If vSt And 1 Then

            Mx = 3

        End If

        If vSb And 1 Then

            ' A press fires on its first frame, then every 15 held frames, and releasing resets
            ' rap so the next press fires at once.
            If rap Mod RAPID = 0 Then createShot()

            rap += 1

            If rap >= 99999 Then rap = 0

        Else

            rap = 0

        End If

        If vSb And 2 Then

            If pu = False Then

                If oP6.Bomb > 0 Then

                    If BombExist() = False Then

                        oP6.useBomb()
                        createBomb()

                    End If

                End If

                ' pu is set even when no bomb was used, so holding the button through an active
                ' bomb does not fire another; that needs a new press.
                pu = True

            End If

        Else

            pu = False

        End If

        oP6.Move(Mx, My)

    End Sub

    Public Sub drawP6()

        If P6Exist() = False Then Exit Sub

        'Draw
        oP6.DrawEx()

    End Sub

    Public Sub P6PowerUp()

        If P6Exist() = False Then Exit Sub
        oP6.PowerUp()

    End Sub

    Public Sub P6GainBomb()

        If P6Exist() = False Then Exit Sub
        oP6.gainBomb()

    End Sub

    Public Sub DamageP6(Optional pdam As Integer = 1)

        ' There is no P6Exist guard here, so callers must check that the ship exists, as the hit
        ' checks do.
        oP6.Damage(pdam)

        If oP6.Broken Then

            ' Destruction calls MyVanishMake before clearing oP6 and skips the damage sound.
            MyVanishMake()
            oP6 = Nothing
            Exit Sub

        End If

        PlaySE(S_DAMAGE)

    End Sub

    '************************************************
    '** ステータス
    '************************************************
    Public Function P6Exist() As Boolean

        Dim ret_val As Boolean

        If oP6 IsNot Nothing Then

            ret_val = True

        Else

            ret_val = False

        End If

        Return ret_val

    End Function

    Public Function P6HP() As Integer

        Dim ret_val As Integer

        If P6Exist() = True Then

            ret_val = oP6.HP

        Else

            ret_val = -1

        End If

        Return ret_val

    End Function

    Public Function P6Pow() As Integer

        Dim ret_val As Integer

        If P6Exist() Then

            ret_val = oP6.Pow

        Else

            ret_val = -1

        End If

        Return ret_val

    End Function

    Public Function P6Bomb() As Integer

        Dim ret_val As Integer

        If P6Exist() Then

            ret_val = oP6.Bomb

        Else

            ret_val = 0

        End If

        Return ret_val

    End Function

    Public Function P6isInvincible() As Boolean

        Dim ret_val As Boolean

        If P6Exist() Then

            ret_val = oP6.Invincible

        Else

            ret_val = False

        End If

        Return ret_val

    End Function

    Public Function P6X() As Double

        Dim ret_val As Double

        If P6Exist() = True Then

            ret_val = oP6.X

        Else

            ret_val = -1

        End If

        Return ret_val

    End Function

    Public Function P6Y() As Double

        Dim ret_val As Double

        If P6Exist() Then

            ret_val = oP6.Y

        Else

            ret_val = -1

        End If

        Return ret_val

    End Function

    Public Function P6W() As Double

        Dim ret_val As Double

        If P6Exist() Then

            ret_val = oP6.Width

        Else

            ret_val = -1

        End If

        Return ret_val

    End Function

    Public Function P6H() As Double

        Dim ret_val As Double

        If P6Exist() Then

            ret_val = oP6.Height

        Else

            ret_val = -1

        End If

        Return ret_val

    End Function

End Module
