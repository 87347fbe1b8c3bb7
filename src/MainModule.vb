Imports DxLibDLL


''' <summary>
''' Func drives the screens: 0 loads assets, 50 sets the high score, 100 title, 200 new game, 250
''' new stage, 300 play, 400 stage clear, 500 game over, 600 exit.
''' </summary>
Module MainModule

    Dim vGameTime As Integer
    Dim vLoop As Integer
    Dim vStage As Integer
    Dim vScrollFlag As Boolean
    Dim vScrollY As Integer
    Dim vGameOverTime As Integer

    Public Sub Main()

        Form1.Hide()

        DxInit()

        Func = 0

        Do While True

            DX.ClearDrawScreen()

            Select Case Func

                Case 0
                    ImageLoad()
                    GameInit()
                    Func = 50

                Case 50
                    GameInit()
                    Func = 100

                Case 100
                    Title()

                Case 200
                    PlayInit()
                    Func = 250

                Case 250
                    StageInit()
                    Func = 300

                Case 300
                    GameMain()

                Case 400
                    Clear()

                Case 500
                    GameOver()

                Case 600
                    Exit Do

            End Select

            DX.ScreenFlip()

            If CheckQuit() = 1 Then Exit Do

        Loop

        DxLibDLL.DX.DxLib_End()

        End

    End Sub

    Public Sub DxInit()

        DX.ChangeWindowMode(WindowMode)
        DX.DxLib_Init()
        DX.SetWindowText(sTitle)
        DX.SetDrawScreen(-2)

        EasyDXInit()

    End Sub

    Public Sub ImageLoad()

        Dim vRet As Integer

        ' Any load failure shows the code and ends the program. Slot numbers must match their
        ' users: backgrounds 13–16 come from 12 + stage, power-ups 18–19 come from 18 + type, and
        ' sound 6 is the BGM that is stopped and started by number.
        vRet = LoadImage(0, "m\title.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(17, "m\over.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(1, "m\p6.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(2, "m\shot1.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(3, "m\shot2.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(4, "m\qd.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If


        vRet = LoadImage(5, "m\cas.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(6, "m\algo.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(7, "m\cart.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(8, "m\tamori.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(9, "m\mz700.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(10, "m\mz80.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(11, "m\mz2500.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(12, "m\bal.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        loadVanish()

        vRet = LoadImage(18, "m\pow1.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(19, "m\pow2.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(20, "m\bombeffect.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        '背景画像読み込み
        vRet = LoadImage(13, "m\back_s1.bmp") '背景画像
        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(14, "m\back_s2.bmp") '背景画像
        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(15, "m\back_s3.bmp") '背景画像
        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(16, "m\back_s4.bmp") '背景画像
        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadSound(0, "m\shot.mp3")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadSound(1, "m\bomb.wav")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadSound(2, "m\down.wav")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadSound(3, "m\shock.wav")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadSound(4, "m\over.mp3")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadSound(5, "m\powerup.wav")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadSound(6, "m\BGM.ogg")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

    End Sub

    Public Sub GameInit()

        resetHisc()

    End Sub

    Public Sub Title()

        drawInfo()
        DrawBack(0)

        Joypad(4097)

        If Strig() And 8 Then Func = 200

    End Sub

    Public Sub PlayInit()

        vLoop = 1
        vStage = 1
        Bonus = 2000

        resetScore()

        CreateP6()

    End Sub

    Public Sub StageInit()

        ' Every object pool is emptied so nothing carries into the next stage. The ship is created
        ' only in PlayInit, so its HP, power and bombs carry over.
        clearPow()
        clearShot()
        clearEnemy()
        clearBallet()
        eraseBomb()
        VanishClear()

        SetScrollFlag(True)

        vBossFlag = False

        vScrollY = 0
        vGameTime = 0

        PlayBGM(6)

    End Sub

    Public Sub GameMain()

        ' A finished fade in mode 1 is the stage-clear path, and any other mode leads to game
        ' over. The rest of this frame still runs before the new Func takes effect.
        If FadeMode() AndAlso Fade() Then

            If FadeMode() = 1 Then

                Func = 400

            Else

                StopBGM(6)
                PlaySE(4)

                vGameOverTime = 180

                Func = 500

            End If

        End If

        drawInfo()
        DrawScrollBack(12 + vStage, vScrollY, 700)

        P6Main()
        ShotMain()
        EnemyMain()
        BalletMain()
        PowMain()
        BombMain()
        VanishMain()

        ' Collisions are skipped while fading, so the ship cannot be hit or collect power-ups
        ' after the stage ends or during a death fade.
        If Not isFading() Then HitCheckMain()

        vGameTime = vGameTime + 1

        If vGameTime >= 99999 Then vGameTime = 0

        Dim pX As Double, pY As Double

        ' vScrollY rises by 1 per frame while scrolling, so each equality test fires on a single
        ' frame.
        If vScrollY = 300 Then

            pX = 160 + dxRnd(296)
            pY = 0

            createPow(0, pX, pY)

        End If

        If vScrollY = 1600 Then

            pX = 160 + dxRnd(296)
            pY = 0

            createPow(1, pX, pY)

        End If

        If vScrollFlag = True Then

            vScrollY = vScrollY + 1

            ' The stage ends after 2400 scrolled frames. SetFade(1) is used only when no fade is
            ' running, so a fade already in progress wins.
            If vScrollY = 2400 Then

                StopBGM(6)

                If FadeMode() = 0 Then SetFade(1)

            End If

        End If

    End Sub

    Public Sub Clear()

        CancelFade()
        SetScrollFlag(True)

        vStage = vStage + 1

        ' After stage 4 play wraps to stage 1 and the loop counter becomes 2.
        If vStage > 4 Then

            vLoop = 2 'とりあえず省略（2周目対応用）
            vStage = 1

        End If

        Func = 250

    End Sub

    Public Sub GameOver()

        CancelFade()
        drawInfo()
        DrawBack(17)

        vGameOverTime = vGameOverTime - 1

        ' The game-over screen stays for 180 frames, then returns to the title. Func 100 skips
        ' GameInit, so the high score lasts the session.
        If vGameOverTime <= 0 Then Func = 100

    End Sub

    Public Function CheckQuit() As Integer

        Dim ret_val As Integer

        ' Or evaluates both sides, so ProcessMessage runs every frame, even when key code 1 is
        ' down.
        If DX.ProcessMessage = -1 Or DX.CheckHitKey(1) = 1 Then

            ret_val = 1

        Else

            ret_val = 0

        End If

        Return ret_val

    End Function

    Public Function YPos() As Integer

        Return vScrollY

    End Function

    Public Function GLoop() As Integer

        Return vLoop

    End Function

    Public Function Stage() As Integer

        Return vStage

    End Function

    Public Sub SetScrollFlag(pFlag As Boolean)

        vScrollFlag = pFlag

    End Sub


    '************************************************
    '** 終了処理
    '************************************************


    Public Sub Quit()

        DX.DxLib_End()
        End

    End Sub

End Module
