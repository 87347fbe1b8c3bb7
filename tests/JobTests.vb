''' <summary>
''' One test a job of shared/JOBS.md, through the game's modules as Main joins them.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Subclasses the application class only so that its protected OnCreateMainForm can be called
    ''' and MainForm read, without running the application's message loop.
    ''' </summary>
    Private Class StartProbe
        Inherits Global.SuperMZ2.My.MyApplication

        ''' <summary>
        ''' Returns the form the program would start with; nothing is shown until the caller calls
        ''' Show.
        ''' </summary>
        Function StartForm() As Form
            OnCreateMainForm()
            Return MainForm
        End Function
    End Class

    <Fact>
    Public Sub TheProgramStartsAtForm1WhoseLoadSetsTheTitle()
        Dim vForm As Form = New StartProbe().StartForm()
        Assert.IsType(Of Form1)(vForm)
        ' Emptied first, so the check after Show proves that Form1's Load sets the title rather
        ' than an earlier test.
        sTitle = ""
        vForm.Show()
        Assert.Equal("SUPER MZをぶっ壊せ！ver2.0", sTitle)
        Assert.Equal(3, vForm.Controls.Count)
        vForm.Close()
    End Sub

    <Fact>
    Public Sub DxInitOpensTheGameWindowTitledWindowedOrFullScreen()
        ' Set before DxInit because Game.GameWindow finds the window by this title, so DxInit is
        ' expected to title its window with sTitle.
        sTitle = "SUPER MZをぶっ壊せ！ver2.0"
        ' WindowMode 1 asks for a window and 0 for full screen; only the full-screen GameWindow
        ' takes the primary screen's bounds.
        For Each vMode In {1, 0}
            WindowMode = vMode
            DxInit()
            Assert.Equal(vMode = 0, GameWindow().Bounds = Screen.PrimaryScreen.Bounds)
            ' Disposing the window means the next mode's window is the only form with this title,
            ' as Single requires.
            DX.DxLib_End()
        Next
        Reload()
    End Sub

    <Fact>
    Public Sub LoadingFillsEverySlotAndAMissingFileGivesACode()
        NewGame()
        ' Asserting GetGraphSize's 0 makes an unloaded slot (handle -1) fail here instead of
        ' reading as a 0 by 0 picture.
        Dim vSize = Function(pHandle As Integer)
                        Dim vW, vH As Integer
                        Assert.Equal(0, DX.GetGraphSize(pHandle, vW, vH))
                        Return New Size(vW, vH)
                    End Function
        For Each vSlot In {G_TITLE, G_OVER, G_BOMB}
            Assert.Equal(New Size(320, 480), vSize(ImageHnd(vSlot)))
        Next
        For Each vSlot In {G_P6, G_QD, G_CASSET, G_ALGO, G_CART, G_TAMORI, G_MZ700}
            Assert.Equal(New Size(32, 32), vSize(ImageHnd(vSlot)))
        Next
        Assert.Equal(New Size(128, 64), vSize(ImageHnd(G_MZ80)))
        Assert.Equal(New Size(128, 64), vSize(ImageHnd(G_MZ2500)))
        For vSlot = G_AREA1 To G_AREA4
            Assert.Equal(New Size(320, 700), vSize(ImageHnd(vSlot)))
        Next
        ' These slots are checked only for being loaded, not for their size.
        For Each vSlot In {G_SHOT1, G_SHOT2, G_BAL, G_POW_P, G_POW_B}
            vSize(ImageHnd(vSlot))
        Next
        For i = 0 To 5
            Assert.Equal(New Size(32, 32), vSize(HndVanish(i)))
            Assert.Equal(New Size(96, 96), vSize(HndBigVanish(i)))
        Next

        ' A missing file gives -1 from the library, so both loaders return a nonzero code; the
        ' failed load leaves G_TITLE holding -1, which is why Reload follows.
        Assert.NotEqual(0, LoadImage(G_TITLE, "m\missing.bmp"))
        Assert.NotEqual(0, LoadSound(S_BGM, "m\missing.ogg"))
        Reload()
    End Sub

    <Fact>
    Public Sub TheStartKeyOnTheTitleBeginsAGame()
        NewGame()
        Func = FUNC_TITLE
        Title()
        Assert.Equal(FUNC_TITLE, Func)
        Assert.Equal(50000, HiScore())
        ' A is pad bit 7 (value 128), and Strig shifts it down by 4 to 8, the start button.
        Hold(DX.KEY_INPUT_A)
        Title()
        Assert.Equal(FUNC_PLAYINIT, Func)
    End Sub

    <Fact>
    Public Sub ANewGameAndStageStartWithAFreshShipAndEmptyPools()
        NewGame()
        ' Every piece of state is changed first, so the assertions show that PlayInit and
        ' StageInit reset it.
        gainScore(500)
        DamageP6(1)
        createShot()
        createBomb()
        createEnemy(0, 300, 100)
        createBallet(300, 100, 0)
        createPow(P_POW, 300, 100)
        SetScroll(900)
        ' Clear moves on to the next stage, so the expected stage 1 shows that PlayInit resets the
        ' stage too.
        Clear()

        PlayInit()
        StageInit()
        ' In order: score, stage, loop, HP, bombs and scroll position.
        Assert.Equal({0, 1, 1, 3, 3, 0}, {Score(), Stage(), GLoop(), P6HP(), P6Bomb(), YPos()})
        Assert.Equal({0, 0, 0}, {Shots(), Enemies(), Bullets()})
        Assert.False(PowExist(0))
        Assert.False(BombExist())
    End Sub

    <Fact>
    Public Sub TheStickMovesTheShip3PixelsAFrameInsideThePlayArea()
        NewGame()
        ' One frame up and left gives (317, 445), so the ship starts at (320, 448). 200 frames at
        ' 3 pixels is 600 pixels, more than enough to reach each limit.
        Hold(DX.KEY_INPUT_LEFT, DX.KEY_INPUT_UP)
        moveP6()
        Assert.Equal({317.0, 445.0}, {P6X(), P6Y()})
        For i = 1 To 200
            moveP6()
        Next
        Assert.Equal({160.0, 0.0}, {P6X(), P6Y()})
        Hold(DX.KEY_INPUT_RIGHT, DX.KEY_INPUT_DOWN)
        For i = 1 To 200
            moveP6()
        Next
        Assert.Equal({448.0, 448.0}, {P6X(), P6Y()})
    End Sub

    <Fact>
    Public Sub TheShotKeyFiresOneShotOrThreeWhenPoweredAndShotsLeave()
        NewGame()
        ' Tap leaves one frame with no key held before the press.
        Tap(DX.KEY_INPUT_Z)
        Assert.Equal(1, Shots())
        P6PowerUp()
        Tap(DX.KEY_INPUT_Z)
        ' The one earlier shot plus three powered shots makes 4.
        Assert.Equal(4, Shots())
        ' 120 frames are expected to carry every shot out of the play area.
        For i = 1 To 120
            ShotMain()
        Next
        Assert.Equal(0, Shots())
    End Sub

    <Fact>
    Public Sub TheStageScrollsBringsItemsAndEndsAt2400()
        NewGame()
        GameMain()
        Assert.Equal(1, YPos())
        ' SetScroll writes the hidden scroll counter directly. At 300 a power item is expected in
        ' pool slot 0; at 1600 a bomb item goes to slot 1 while slot 0 is still held.
        SetScroll(300)
        GameMain()
        Assert.Equal(P_POW, PowType(0))
        SetScroll(1600)
        GameMain()
        Assert.Equal(P_BOMB, PowType(1))
        ' The next frame reaches 2400 and starts the clear fade; 255 more frames are expected to
        ' finish it.
        SetScroll(2399)
        GameMain()
        Assert.Equal(FADE_CLEAR, FadeMode())
        For i = 1 To 255
            GameMain()
        Next
        Assert.Equal(FUNC_CLEAR, Func)
    End Sub

    <Fact>
    Public Sub WavesMidBossesAndTheStage2BossComeByScroll()
        NewGame()
        EnemyMain()
        Assert.InRange(Enemies(), 3, 5)
        clearEnemy()
        SetScroll(700)
        EnemyMain()
        Assert.Equal(1, EnCls(0))

        ' Clear then StageInit gives stage 2, where 2100 is expected to bring its boss and halt
        ' the scroll, so YPos stays 2100.
        Clear()
        StageInit()
        SetScroll(2100)
        GameMain()
        Assert.Equal(2, EnCls(0))
        Assert.Equal(2100, YPos())
    End Sub

    <Fact>
    Public Sub EachAttackPatternFiresItsBulletsWhichLeaveTheScreen()
        NewGame()
        ' Each pair is an enemy class and the number of bullets one Attack is expected to fire.
        For Each vCase In {({0, 1}), ({3, 1}), ({5, 3}), ({6, 5})}
            clearBallet()
            Call New Enemy(vCase(0), 300, 100, True).Attack()
            Assert.Equal(vCase(1), Bullets())
        Next

        clearBallet()
        ' The class 7 boss is expected to fire 5 bullets in its first 25 moves and 4 more in the
        ' next 25.
        Dim vBoss As New Enemy(7, 256, 0)
        For i = 1 To 25
            vBoss.MoveEx()
        Next
        Assert.Equal(5, Bullets())
        For i = 1 To 25
            vBoss.MoveEx()
        Next
        Assert.Equal(9, Bullets())

        ' Bullet 0 flies downward, so its y grows after one frame.
        Dim vY = balY(0)
        BalletMain()
        Assert.True(balY(0) > vY)
        ' 200 frames at 4 pixels is 800 pixels, more than the 480-pixel screen, so every bullet
        ' has left and been erased.
        For i = 1 To 200
            BalletMain()
        Next
        Assert.Equal(0, Bullets())
    End Sub

    <Fact>
    Public Sub ShotEnemiesScoreExplodeAndDropAndABossRestartsTheScroll()
        NewGame()
        ' The enemies are 40 pixels apart; only the first is expected to be hit and to use up the
        ' shot.
        createEnemy(0, 310, 420)
        createEnemy(0, 350, 420)
        createShot()
        HitCheckSE()
        Assert.Equal({False, True}, {EnemyExist(0), EnemyExist(1)})

        NewGame()
        createEnemy(0, 320, 420)
        createShot()
        HitCheckSE()
        Assert.False(EnemyExist(0))
        Assert.Equal(0, Shots())
        Assert.Equal(30, Score())
        Assert.Equal(DTRUE, VanishExists(0))

        ' At 30 points for a small enemy, 1030 means the class 5 enemy adds 1000 and the class 6
        ' boss adds 2500 to reach 3530.
        createEnemy(5, 300, 100)
        damageEnemy(0, 10)
        Assert.Equal(P_POW, PowType(0))
        Assert.Equal(1030, Score())

        SetScroll(1001)
        SetScrollFlag(False)
        createEnemy(6, 256, 0)
        damageEnemy(0, 30)
        Assert.Equal(3530, Score())
        ' With the scroll stopped, 23 frames hold YPos at 1001 and the 24th moves it to 1002.
        For i = 1 To 23
            GameMain()
        Next
        Assert.Equal(1001, YPos())
        GameMain()
        Assert.Equal(1002, YPos())
    End Sub

    <Fact>
    Public Sub PowerItemsFallAndPowerUpPayOrAddBombs()
        NewGame()
        createPow(P_POW, 300, 0)
        movePow()
        Assert.Equal(2.0, PowY(0))
        clearPow()

        DamageP6(1)
        ' At 2 HP the first item gives power 1 (score 0); at full power it restores HP to 3 (score
        ' 2000); at full HP it pays 4000 (score 6000).
        For Each vExpect In {({1, 2, 0}), ({1, 3, 2000}), ({1, 3, 6000})}
            createPow(P_POW, P6X(), P6Y())
            HitCheckPP()
            Assert.Equal(vExpect, {P6Pow(), P6HP(), Score()})
        Next

        ' The bomb costs one (3 to 2), and erasing it ends it at once; the first bomb item brings
        ' the count back to 3 and the second leaves it at 3, while the two items add 10000 points
        ' together.
        Tap(DX.KEY_INPUT_X)
        eraseBomb()
        createPow(P_BOMB, P6X(), P6Y())
        HitCheckPP()
        Assert.Equal(3, P6Bomb())
        createPow(P_BOMB, P6X(), P6Y())
        HitCheckPP()
        Assert.Equal(3, P6Bomb())
        Assert.Equal(16000, Score())
    End Sub

    <Fact>
    Public Sub TheBombSpendsOneClearsBulletsKillsSmallEnemiesAndEnds()
        NewGame()
        createEnemy(0, 200, 100)
        createEnemy(1, 300, 100)
        createBallet(300, 200, 0)
        Tap(DX.KEY_INPUT_X)
        Assert.Equal(2, P6Bomb())
        Assert.Equal(0, Enemies())
        ' 30 for the class 0 enemy means the class 1 enemy gives 50.
        Assert.Equal(80, Score())
        BombMain()
        Assert.Equal(0, Bullets())
        ' Together with the BombMain above, this makes 60 draws, the bomb's BOMB_TIME, which
        ' brings its time to 0.
        For i = 2 To 60
            BombMain()
        Next
        Assert.False(BombExist())
    End Sub

    <Fact>
    Public Sub ABulletCostsOneHPAndPowerAndGivesInvincibility()
        NewGame()
        P6PowerUp()
        ' Adding 16 puts the bullet's centre at the middle of the 32-pixel ship.
        createBallet(P6X() + 16, P6Y() + 16, 0)
        HitCheckPB()
        Assert.Equal({2, 0, 0}, {P6HP(), P6Pow(), Bullets()})
        Assert.True(P6isInvincible())
        For i = 1 To 30
            drawP6()
        Next
        Assert.False(P6isInvincible())
    End Sub

    <Fact>
    Public Sub ADestroyedShipExplodesFadesShowsGameOverAndReturnsToTheTitle()
        NewGame()
        ' 60000 is above the starting high score of 50000, so the title is expected to keep it.
        gainScore(60000)
        SetScroll(1001)
        DamageP6(3)
        Assert.False(P6Exist())
        For i = 1 To 1000
            If Func <> FUNC_MAIN Then Exit For
            GameMain()
        Next
        Assert.Equal(FUNC_GAMEOVER, Func)
        ' The game-over screen lasts 180 frames, and the 180th returns to the title.
        For i = 1 To 179
            GameOver()
        Next
        Assert.Equal(FUNC_GAMEOVER, Func)
        GameOver()
        Assert.Equal(FUNC_TITLE, Func)
        Title()
        Assert.Equal(60000, HiScore())
    End Sub

    <Fact>
    Public Sub ClearingAStageKeepsTheShipAndStage4LeadsToLoop2()
        NewGame()
        DamageP6(1)
        Clear()
        Assert.Equal(FUNC_STAGEINIT, Func)
        StageInit()
        Assert.Equal({2, 1, 2}, {Stage(), GLoop(), P6HP()})
        SetScroll(75)
        EnemyMain()
        Assert.Equal(0, Enemies())

        ' The three Clears go from stage 2 through stages 3 and 4 to stage 1 of loop 2, which is
        ' expected to bring enemies at scroll 75, unlike stage 2.
        For i = 1 To 3
            Clear()
        Next
        StageInit()
        Assert.Equal({1, 2}, {Stage(), GLoop()})
        SetScroll(75)
        EnemyMain()
        Assert.NotEqual(0, Enemies())
    End Sub

    <Fact>
    Public Sub TheHighScoreFollowsTheScoreAndThePanelShowsHP()
        NewGame()
        ' 49999 leaves the high score at 50000; 2 more make the score 50001, and the high score
        ' follows it.
        gainScore(49999)
        Assert.Equal(50000, HiScore())
        gainScore(2)
        Assert.Equal(50001, HiScore())

        Dim vHPShown = Function()
                           DX.ClearDrawScreen()
                           drawInfo()
                           ' Looks for any non-black pixel in the panel band x 490 to 589, y 140
                           ' to 155, where HP is drawn.
                           Return Enumerable.Range(490, 100).Any(Function(x) Enumerable.Range(140, 16).Any(Function(y) DX.GetPixel(x, y) <> 0))
                       End Function
        Assert.True(vHPShown())
        EraseP6()
        Assert.False(vHPShown())
    End Sub

    <Fact>
    Public Sub TheBgmLoopsFromTheStageStartAndEffectsPlayBySlot()
        NewGame()
        ' Read through reflection to get the handles for the library's own sound state;
        ' CheckSoundMem gives 1 while a sound plays.
        Dim vSound As Integer() = Hidden(GetType(EasyDX), "vSound").GetValue(Nothing)
        Assert.Equal(1, DX.CheckSoundMem(vSound(S_BGM)))
        StopBGM(S_BGM)
        Assert.Equal(0, DX.CheckSoundMem(vSound(S_BGM)))
        ' Stopping the shot sound first means the 1 afterwards can only come from createShot.
        StopBGM(S_SHOT)
        createShot()
        Assert.Equal(1, DX.CheckSoundMem(vSound(S_SHOT)))
    End Sub

    <Fact>
    Public Sub EscOrClosingTheGameWindowQuits()
        NewGame()
        Assert.Equal(0, CheckQuit())
        Hold(DX.KEY_INPUT_ESCAPE)
        Assert.Equal(1, CheckQuit())

        Hold()
        WindowMode = 1
        DxInit()
        Assert.Equal(0, CheckQuit())
        ' Closing disposes the window, so ProcessMessage gives -1 and CheckQuit is expected to
        ' report a quit.
        GameWindow().Close()
        Assert.Equal(1, CheckQuit())
        DX.DxLib_End()
        Reload()
    End Sub

End Class
