''' <summary>
''' The rules and branches that the jobs rest on.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub BoxesHitWhenTouchingAndMissWhenJustApart()
        ' Touching edges count as a hit, so the overlap test includes equality. A gap of half a
        ' unit on either axis is enough to miss.
        Assert.True(IsHit(0, 0, 6, 6, 6, 6, 20, 20))
        Assert.False(IsHit(0, 0, 6, 6, 6.5, 0, 20, 20))
        Assert.False(IsHit(0, 0, 6, 6, 0, 6.5, 20, 20))
    End Sub

    <Fact>
    Public Sub TheBonusDoublesUpTo64000AndDamageResetsIt()
        NewGame()
        For i = 1 To 6
            getBonus()
        Next
        ' Six awards should total 126000. The bonus starts at 2000 and doubles after each award
        ' until it reaches 64000.
        Assert.Equal(2000 + 4000 + 8000 + 16000 + 32000 + 64000, Score())
        Assert.Equal(64000, Bonus)
        DamageP6(1)
        ' One point of damage drops the bonus back to its starting 2000.
        Assert.Equal(2000, Bonus)
    End Sub

    <Fact>
    Public Sub TheShotKeyFiresAtOnceThenEvery15FramesHeld()
        NewGame()
        Hold(DX.KEY_INPUT_Z)
        For i = 1 To 15
            moveP6()
        Next
        ' Holding the key for 15 frames yields only the immediate shot. The 16th frame fires the
        ' second.
        Assert.Equal(1, Shots())
        moveP6()
        Assert.Equal(2, Shots())
        ' A fresh tap fires at once, even right after a held-key shot.
        Tap(DX.KEY_INPUT_Z)
        Assert.Equal(3, Shots())
    End Sub

    <Fact>
    Public Sub TheBombKeySpendsOneBombAPressNoneWhileActiveNoneWithoutStock()
        NewGame()
        Tap(DX.KEY_INPUT_X)
        moveP6()
        Assert.Equal(2, P6Bomb())
        Tap(DX.KEY_INPUT_X)
        ' A second press while the first bomb is still active spends nothing.
        Assert.Equal(2, P6Bomb())
        ' After each bomb is erased, a press spends one more. The stock goes 2 to 1 to 0, and then
        ' stays at 0.
        For Each vLeft In {1, 0, 0}
            eraseBomb()
            Tap(DX.KEY_INPUT_X)
            Assert.Equal(vLeft, P6Bomb())
        Next
        Assert.False(BombExist())
    End Sub

    <Fact>
    Public Sub InvincibilityBlocksASecondHitInTheSameFrame()
        NewGame()
        ' The bullet and the enemy body both overlap the player. Only one HP is lost, and the
        ' enemy survives.
        createBallet(P6X() + 16, P6Y() + 16, 0)
        createEnemy(0, P6X(), P6Y())
        HitCheckMain()
        Assert.Equal(2, P6HP())
        Assert.True(EnemyExist(0))
    End Sub

    <Fact>
    Public Sub BodyHitsCostOneForSmallEnemiesAndThreeForOthers()
        NewGame()
        createEnemy(0, P6X(), P6Y())
        HitCheckPE()
        Assert.Equal(2, P6HP())
        Assert.False(EnemyExist(0))

        NewGame()
        ' Type 5 costs three HP, so a fresh player is removed.
        createEnemy(5, P6X(), P6Y())
        HitCheckPE()
        Assert.False(P6Exist())
    End Sub

    <Fact>
    Public Sub AFadeEndsOnThe255thCallAndCancelRestoresBrightness()
        NewGame()
        SetFade(FADE_GAMEOVER)
        For i = 1 To 254
            Assert.False(Fade())
        Next
        ' The 255th call reports that the fade has finished.
        Assert.True(Fade())
        DrawBack(G_TITLE)
        Dim vFaded = DX.GetPixel(200, 200)
        CancelFade()
        Assert.Equal(0, isFading())
        DrawBack(G_TITLE)
        Assert.Equal(DX.GetColor(40, 40, 120), DX.GetPixel(200, 200))
        Assert.NotEqual(DX.GetPixel(200, 200), vFaded)
    End Sub

    <Fact>
    Public Sub InLoop2SmallEnemiesFireAsTheyDie()
        NewGame()
        createEnemy(0, 300, 100)
        damageEnemy(0, 2)
        Assert.Equal(0, Bullets())

        ' Four clears advance the game to the second loop. Before that, a small enemy's death
        ' fires nothing.
        For i = 1 To 4
            Clear()
        Next
        createEnemy(0, 300, 100)
        damageEnemy(0, 2)
        Assert.Equal(1, Bullets())
        createEnemy(5, 300, 100)
        damageEnemy(0, 10)
        ' Destroying a non-small enemy adds no bullet.
        Assert.Equal(1, Bullets())
    End Sub

End Class
