''' <summary>
''' Runs each frame's collision tests between the ship, its shots, enemies, enemy bullets and items,
''' all through the box test IsHit. HitCheckMain tests shots against enemies first, then bullets and
''' enemy bodies against a 6x6 hurtbox only while the ship is not blinking, and last items against
''' the ship's whole sprite box. Each test reads positions through accessor functions and reacts
''' through damage, erase and pick-up routines, so the call order decides what later tests in the
''' same frame still see.
''' </summary>
Module HitCheckModule

    Public Sub HitCheckMain()

        HitCheckSE()

        If P6isInvincible() = False Then
            ' Bullets come before enemy bodies. A bullet hit that leaves HP makes the ship
            ' invincible, and HitCheckPE checks that flag again, so one frame cannot cost two
            ' hits.
            HitCheckPB()
            HitCheckPE()
        End If

        ' Items are tested outside the invincibility check, so they can be collected while the
        ' ship blinks.
        HitCheckPP()

    End Sub

    Public Sub HitCheckSE()

        Dim I As Integer, J As Integer

        For I = 0 To EnemiesMax()

            If EnemyExist(I) = True Then

                Dim EX As Double, EY As Double, EW As Double, EH As Double
                EX = EnX(I)
                EY = EnY(I)
                EW = EnW(I)
                EH = EnH(I)

                For J = 0 To ShotsMax()

                    If ShotExist(J) = True Then

                        Dim SX As Double, SY As Double, SW As Double, SH As Double
                        SX = ShotX(J)
                        SY = ShotY(J)
                        SW = ShotW(J)
                        SH = ShotH(J)

                        If IsHit(EX, EY, EW, EH, SX, SY, SW, SH) = True Then

                            Dim Pow As Integer

                            Pow = ShotPow(J)
                            damageEnemy(I, Pow)
                            eraseShot(J)
                            ' This leaves only the shot loop, so each enemy takes at most one shot
                            ' per frame, from the lowest-numbered overlapping shot, and later
                            ' enemies are still tested.
                            Exit For

                        End If

                    End If

                Next

            End If

        Next

    End Sub

    Public Sub HitCheckPB()

        If P6Exist() = False Then Exit Sub

        Dim I As Integer

        Dim PX As Integer, PY As Integer
        ' The player's hurtbox is a 6x6 square around the ship's centre, rounded to Integer. For
        ' example, X 320 and width 32 give a centre of 336, so PX is 333.
        PX = P6X() + P6W() / 2
        PY = P6Y() + P6H() / 2

        Dim PW As Double, PH As Double

        PW = 6
        PH = 6

        PX = PX - 3
        PY = PY - 3

        For I = 0 To BalletsMax()

            If BalletExist(I) = True Then

                Dim SX As Double, SY As Double, SW As Double, SH As Double
                SX = balX(I)
                SY = balY(I)
                ' balW and balH take no index, so every bullet is treated as the same size.
                SW = balW()
                SH = balH()

                If IsHit(PX, PY, PW, PH, SX, SY, SW, SH) = True And P6isInvincible() = False Then

                    DamageP6(1)
                    eraseBallet(I)
                    ' Leaving here matters: once a hit destroys the ship, P6isInvincible reports
                    ' False. Because And evaluates both sides, a second overlapping bullet would
                    ' then call DamageP6 with no ship.
                    Exit For

                End If

            End If

        Next

    End Sub

    Public Sub HitCheckPE()

        If P6Exist() = False Then Exit Sub

        Dim I As Integer

        Dim PX As Integer, PY As Integer

        PX = P6X() + P6W() / 2
        PY = P6Y() + P6H() / 2

        Dim PW As Double, PH As Double
        PW = 6
        PH = 6
        PX = PX - 3
        PY = PY - 3

        For I = 0 To EnemiesMax()

            If EnemyExist(I) = True Then

                Dim EX As Double, EY As Double, EW As Double, EH As Double
                EX = EnX(I)
                EY = EnY(I)
                EW = EnW(I)
                EH = EnH(I)

                If IsHit(PX, PY, PW, PH, EX, EY, EW, EH) = True And P6isInvincible() = False Then

                    ' A small enemy costs 1 HP. Any other class costs 3, which destroys the ship
                    ' even at the maximum of 3 HP.
                    If EnCls(I) = EC_ZAKO Then
                        DamageP6(1)
                    Else
                        DamageP6(3)
                    End If

                    eraseEnemy(I)
                    Exit For

                End If

            End If

        Next

    End Sub

    Public Sub HitCheckPP()

        If P6Exist() = False Then Exit Sub

        Dim PX As Double, PY As Double, PW As Double, PH As Double '自分用

        PX = P6X()
        PY = P6Y()
        PW = P6W()
        PH = P6H()

        Dim I As Integer
        For I = 0 To PowMax()

            If PowExist(I) = True Then

                Dim SX As Double, SY As Double, SW As Double, SH As Double
                Dim Pow As Integer

                SX = PowX(I)
                SY = PowY(I)
                SW = PowW(I)
                SH = PowH(I)

                ' Items use the full sprite box rather than the hurtbox, and with no Exit For
                ' every overlapping item is taken in the same frame.
                If IsHit(PX, PY, PW, PH, SX, SY, SW, SH) = True Then

                    Pow = PowType(I)

                    ' A type other than P_POW or P_BOMB is erased with no effect.
                    If Pow = P_POW Then
                        P6PowerUp()
                    ElseIf Pow = P_BOMB Then
                        P6GainBomb()
                    End If

                    erasePow(I)

                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Boxes are given by their top-left corners. Hit when each axis distance between the centres
    ''' is within half the summed sizes, and touching counts. For example, widths 6 and 20 give 13,
    ''' so centres 13 apart still hit.
    ''' </summary>
    Public Function IsHit(
                          ByVal px1 As Double, ByVal py1 As Double,
                          ByVal pw1 As Double, ByVal ph1 As Double,
                          ByVal px2 As Double, ByVal py2 As Double,
                          ByVal pw2 As Double, ByVal ph2 As Double
                          ) As Boolean

        Dim ret_val As Boolean = False

        Dim hitx As Double
        Dim hity As Double

        hitx = Math.Abs((px1 + pw1 / 2) - (px2 + pw2 / 2))
        hity = Math.Abs((py1 + ph1 / 2) - (py2 + ph2 / 2))

        Dim vw As Double, vh As Double

        vw = (pw1 + pw2) / 2
        vh = (ph1 + ph2) / 2

        ' Example: a hurtbox at 333 and 6 wide has centre 336, and a 20-wide box at 340 has centre
        ' 350. So hitx is 14, above vw 13, and there is no hit.
        If hitx <= vw And hity <= vh Then ret_val = True

        Return ret_val

    End Function

End Module
