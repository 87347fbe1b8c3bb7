' Starts DxLib and runs the game as a state machine: each pass of Main's loop clears the back
' buffer, runs the handler for the current Func, flips the screen and stops on window close or
' Escape. States go from asset loading through the title, new-game and stage setup into GameMain,
' which moves to stage clear or game over when a fade ends. The module holds the scroll position,
' stage and loop counters and the game-over timer, and other modules read them through small
' accessors.
Imports DxLibDLL


Module MainModule

    ''' <summary>
    ''' Frames since StageInit, wrapped back to 0 at 99999.
    ''' </summary>
    Dim vGameTime As Integer
    Dim vLoop As Integer
    Dim vStage As Integer
    Dim vScrollFlag As Boolean
    ''' <summary>
    ''' Scroll frames in the current stage, reported by YPos. Items drop at 300 and 1600, and the
    ''' stage ends at 2400.
    ''' </summary>
    Dim vScrollY As Integer
    ''' <summary>
    ''' Frames left on the game-over screen, set to 180 when the game-over fade ends.
    ''' </summary>
    Dim vGameOverTime As Integer

    Public Sub Main()

        Form1.Hide()

        DxInit()

        ' FUNC_INIT is the only state that calls ImageLoad.
        Func = FUNC_INIT

        Do While True

            DX.ClearDrawScreen()

            Select Case Func

                Case FUNC_INIT
                    ImageLoad()
                    GameInit()
                    Func = FUNC_GAMEINIT

                Case FUNC_GAMEINIT
                    GameInit()
                    Func = FUNC_TITLE

                ' Title stays in this state until its start button moves Func on. GameMain, Clear
                ' and GameOver also set Func themselves.
                Case FUNC_TITLE
                    Title()

                Case FUNC_PLAYINIT
                    PlayInit()
                    Func = FUNC_STAGEINIT

                Case FUNC_STAGEINIT
                    StageInit()
                    Func = FUNC_MAIN

                Case FUNC_MAIN
                    GameMain()

                Case FUNC_CLEAR
                    Clear()

                Case FUNC_GAMEOVER
                    GameOver()

                Case FUNC_QUIT
                    Exit Do

            End Select

            DX.ScreenFlip()

            ' CheckQuit is polled after every flip, so closing the window or pressing Escape
            ' leaves from any state, and DxLib_End shuts the library down after the loop.
            If CheckQuit() = 1 Then Exit Do

        Loop

        DxLibDLL.DX.DxLib_End()

        End

    End Sub

    Public Sub DxInit()

        ' Window mode is set before DxLib_Init, and drawing targets the back buffer so the
        ' ScreenFlip in Main shows each finished frame at once.
        DX.ChangeWindowMode(WindowMode)
        DX.DxLib_Init()
        DX.SetWindowText(sTitle)
        DX.SetDrawScreen(DX.DX_SCREEN_BACK)

        EasyDXInit()

    End Sub

    Public Sub ImageLoad()

        Dim vRet As Integer

        ' Any load failure shows the code and ends the program. GameMain draws background 12 +
        ' stage and Pow picks G_POW_P + type, so G_AREA1 to G_AREA4 and G_POW_P, G_POW_B keep
        ' their order.
        vRet = LoadImage(G_TITLE, "m\title.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_OVER, "m\over.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_P6, "m\p6.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_SHOT1, "m\shot1.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_SHOT2, "m\shot2.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_QD, "m\qd.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If


        vRet = LoadImage(G_CASSET, "m\cas.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_ALGO, "m\algo.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_CART, "m\cart.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_TAMORI, "m\tamori.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_MZ700, "m\mz700.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_MZ80, "m\mz80.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_MZ2500, "m\mz2500.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_BAL, "m\bal.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        ' loadVanish returns no code, so nothing is checked after it.
        loadVanish()

        vRet = LoadImage(G_POW_P, "m\pow1.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_POW_B, "m\pow2.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_BOMB, "m\bombeffect.bmp")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        '背景画像読み込み
        vRet = LoadImage(G_AREA1, "m\back_s1.bmp") '背景画像
        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_AREA2, "m\back_s2.bmp") '背景画像
        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_AREA3, "m\back_s3.bmp") '背景画像
        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadImage(G_AREA4, "m\back_s4.bmp") '背景画像
        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadSound(S_SHOT, "m\shot.mp3")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadSound(S_BOMB, "m\bomb.wav")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadSound(S_SHOTDOWN, "m\down.wav")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadSound(S_DAMAGE, "m\shock.wav")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadSound(S_GAMEOVER, "m\over.mp3")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadSound(S_POWERUP, "m\powerup.wav")

        If vRet <> 0 Then
            MsgBox("エラーコード:" & Str(vRet), MsgBoxStyle.Critical)
            Quit()
        End If

        vRet = LoadSound(S_BGM, "m\BGM.ogg")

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
        DrawBack(G_TITLE)

        Joypad(DX.DX_INPUT_KEY_PAD1)

        ' Strig is a bit mask. When bit 8 is set the result is nonzero, which If treats as True,
        ' and a new game starts.
        If Strig() And 8 Then Func = FUNC_PLAYINIT

    End Sub

    Public Sub PlayInit()

        vLoop = 1
        vStage = 1
        ' Bonus starts at 2000, the value Damage also restores, and CreateP6 gives a fresh ship
        ' with 3 HP and 3 bombs.
        Bonus = 2000

        resetScore()

        CreateP6()

    End Sub

    Public Sub StageInit()

        ' Items, shots, enemies, bullets, the bomb and vanish effects are cleared, but the ship
        ' keeps its HP, power and bombs from the last stage.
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

        PlayBGM(S_BGM)

    End Sub

    Public Sub GameMain()

        ' A finished FADE_CLEAR fade is the stage-clear path, and any other mode leads to game
        ' over. The rest of this frame still runs before the new Func takes effect.
        If FadeMode() AndAlso Fade() Then

            If FadeMode() = FADE_CLEAR Then

                Func = FUNC_CLEAR

            Else

                StopBGM(S_BGM)
                PlaySE(S_GAMEOVER)

                vGameOverTime = 180

                Func = FUNC_GAMEOVER

            End If

        End If

        drawInfo()
        DrawScrollBack(12 + vStage, vScrollY, 700)

        ' Everything moves and draws before collisions, so hits use this frame's positions, and no
        ' collision is tested during a fade.
        P6Main()
        ShotMain()
        EnemyMain()
        BalletMain()
        PowMain()
        BombMain()
        VanishMain()

        If Not isFading() Then HitCheckMain()

        vGameTime = vGameTime + 1

        If vGameTime >= 99999 Then vGameTime = 0

        Dim pX As Double, pY As Double

        ' Each drop fires whenever vScrollY equals its value. While scrolling runs, that is one
        ' frame per stage.
        If vScrollY = 300 Then

            pX = 160 + dxRnd(296)
            pY = 0

            createPow(P_POW, pX, pY)

        End If

        If vScrollY = 1600 Then

            pX = 160 + dxRnd(296)
            pY = 0

            createPow(P_BOMB, pX, pY)

        End If

        If vScrollFlag = True Then

            vScrollY = vScrollY + 1

            ' The stage ends after 2400 scrolled frames. The clear fade starts only when no fade is
            ' running, so a fade already in progress wins.
            If vScrollY = 2400 Then

                StopBGM(S_BGM)

                If FadeMode() = FADE_NONE Then SetFade(FADE_CLEAR)

            End If

        End If

    End Sub

    Public Sub Clear()

        ' Clear lasts one frame: it cancels the finished fade, restarts scrolling, advances the
        ' stage and hands over to StageInit.
        CancelFade()
        SetScrollFlag(True)

        vStage = vStage + 1

        ' After stage 4, play returns to stage 1 with vLoop set to 2, which GLoop reports.
        If vStage > 4 Then

            vLoop = 2 'とりあえず省略（2周目対応用）
            vStage = 1

        End If

        Func = FUNC_STAGEINIT

    End Sub

    Public Sub GameOver()

        CancelFade()
        drawInfo()
        DrawBack(G_OVER)

        ' The 180 set in GameMain gives 180 frames of this picture, with the last score still
        ' drawn, before the title returns.
        vGameOverTime = vGameOverTime - 1

        If vGameOverTime <= 0 Then Func = FUNC_TITLE

    End Sub

    Public Function CheckQuit() As Integer

        Dim ret_val As Integer

        ' ProcessMessage returns -1 when the window is closed or DxLib fails.
        If DX.ProcessMessage = -1 Or DX.CheckHitKey(DX.KEY_INPUT_ESCAPE) = 1 Then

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

        ' Quit ends the process at once, so a failed load in ImageLoad never returns to Main.
        DX.DxLib_End()
        End

    End Sub

End Module
