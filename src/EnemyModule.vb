''' <summary>
''' Keeps every live enemy in a fixed array of slots, driven by EnemyMain. EnemyMain reads the
''' scroll position from YPos to decide when popEnemy, popMidBoss and popBoss add enemies, then
''' moves and draws the whole array. New enemies go into the lowest free slot found by EmptyEnemyID.
''' eraseEnemy frees a slot when damageEnemy destroys its enemy or when it reports Out while moving.
''' The En functions read an enemy by slot number and return a fixed fallback for an empty slot.
''' </summary>
Module EnemyModule

    ''' <summary>
    ''' The array bound is inclusive, giving 1000 slots numbered 0 to 999, and every loop runs up to
    ''' ENEMIES_MAX itself.
    ''' </summary>
    Const ENEMIES_MAX As Integer = 999
    ''' <summary>
    ''' Stops popBoss from repeating while the position stays at the boss point; nothing in this
    ''' module clears it, so another boss appears only after it is set back to False.
    ''' </summary>
    Public vBossFlag As Boolean
    Dim oEnemy(ENEMIES_MAX) As Enemy
    'ｐType       種類
    '        ｐX    X
    '        ｐY    Y
    '      pFire   撃ってくるか
    Public Sub createEnemy(ByVal pType As Integer, ByVal pX As Integer, ByVal pY As Integer, Optional ByVal pFire As Boolean = False)
        ' When every slot is taken the new enemy is silently dropped.
        Dim i As Integer
        i = EmptyEnemyID()
        If i <> -1 Then
            oEnemy(i) = New Enemy(pType, pX, pY, pFire)
        End If
    End Sub

    Public Sub eraseEnemy(ByVal pId As Integer)
        ' Setting the slot to Nothing is what frees it, because EnemyExist and EmptyEnemyID treat
        ' Nothing as free.
        oEnemy(pId) = Nothing
    End Sub

    Public Sub clearEnemy()
        Dim i As Integer
        For i = 0 To ENEMIES_MAX
            eraseEnemy(i)
        Next
    End Sub

    ''' <summary>
    ''' The slot must hold an enemy. On a kill, score, power-up and explosion position are read
    ''' through EnScr, EnX and EnY before eraseEnemy runs, because afterwards those return 0 and -1.
    ''' </summary>
    Public Sub damageEnemy(ByVal pEn As Integer, ByVal pDam As Integer)
        oEnemy(pEn).Damage(pDam)

        If oEnemy(pEn).Broken Then
            gainScore(EnScr(pEn))

            If oEnemy(pEn).EnemyClass = EC_BIGZAKO Then
                createPow(P_POW, EnX(pEn), EnY(pEn))
            End If

            EasyDX.PlaySE(S_SHOTDOWN)


            If oEnemy(pEn).EnemyClass = EC_BOSS Then
                VanishBigMake(EnX(pEn), EnY(pEn), 128, 64)
            Else
                VanishMake(EnX(pEn), EnY(pEn))
            End If
            eraseEnemy(pEn)
        End If
    End Sub

    Public Sub EnemyMain()

        '攻撃ルーチン
        '敵の（高さ)に応じて敵を作る（中ボスはターン指定、ボスなら単純に）

        Dim vypos As Integer
        Dim vScNum As Integer
        Dim vMob As Integer

        ' Read once so every check in this frame sees the same position.
        vypos = YPos()

        ' The wave interval is 75 on the second loop, otherwise 150 up to stage 2 and 100 after;
        ' with 150, waves come at each multiple of 150 below 2000, the last at 1950.
        If GLoop() = 2 Then
            vMob = 75

        Else
            If Stage() <= 2 Then
                vMob = 150
            Else
                vMob = 100
            End If
        End If

        If vypos < 2000 And vypos Mod vMob = 0 Then
            popEnemy()

        End If

        ' Mid-bosses appear at 700 and 1400 on every stage.
        If vypos = 700 Or vypos = 1400 Then
            popMidBoss()
        End If

        vScNum = Stage()


        ' Only stages 2 and 4 get a boss, and SetScrollFlag(False) is called on every frame the
        ' position equals 2100.
        If (vScNum = 2 Or vScNum = 4) And vypos = 2100 Then

            If vBossFlag = False Then
                popBoss()
                vBossFlag = True
            End If

            SetScrollFlag(False)

        End If

        ' Moving before drawing means enemies erased for being Out this frame are not drawn.
        moveEnemy()
        drawEnemy()

    End Sub


    Public Sub popEnemy()
        ' Rows are difficulty levels and columns dice results; entries are pattern numbers for the
        ' Select Case below, not enemy kinds, e.g. pattern 5 spawns kind 4 and pattern 6 spawns
        ' kind 3.
        Dim vWAV(,) As Integer '最終ステージのときにそんなに強くないキャラを入れてしまう・・

        vWAV = {
            {0, 0, 1, 2, 2},
            {0, 1, 2, 2, 3},
            {1, 1, 2, 3, 4},
            {1, 2, 4, 5, 6}
        }

        Dim vlevel As Integer
        ' On the first loop Stage must be 1 to 4 to index a row; any other GLoop value uses the
        ' last row.
        If GLoop() = 1 Then
            vlevel = Stage() - 1
        Else
            vlevel = 3
        End If


        Dim vdice As Integer
        vdice = EasyDX.dxRnd(4)

        Dim vnum As Integer

        vnum = vWAV(vlevel, vdice)

        Select Case vnum

            Case 0
                Dim vEnType As Integer
                Dim vEnX As Integer
                Dim vEnY As Integer

                Dim StX As Integer


                ' Clustered patterns pick a base X and scatter five enemies around it by
                ' dxRnd(128) - 64 each, all starting at Y 0.
                vEnX = 160 + EasyDX.dxRnd(288)
                vEnY = 0

                Dim i As Integer
                Dim StartX, StartY As Integer

                vEnType = 0
                For i = 1 To 5
                    StX = EasyDX.dxRnd(128) - 64
                    StartX = vEnX + StX

                    ' The clamp keeps a 32-wide enemy between 160 and 480: base 440 with +40 gives
                    ' 480, and 480 + 32 exceeds 480, so it becomes 448.
                    If StartX < 160 Then
                        StartX = 160
                    End If
                    If StartX + 32 > 480 Then
                        StartX = 448
                    End If

                    StartY = vEnY

                    createEnemy(vEnType, StartX, StartY)

                Next
            ' Pattern 1 is pattern 0 with firing enabled.
            Case 1
                Dim vEnType As Integer
                Dim vEnX As Integer
                Dim vEnY As Integer

                Dim StX As Integer


                vEnX = 160 + EasyDX.dxRnd(288)
                vEnY = 0

                Dim i As Integer
                Dim StartX, StartY As Integer

                vEnType = 0
                For i = 1 To 5
                    StX = EasyDX.dxRnd(128) - 64
                    StartX = vEnX + StX

                    If StartX < 160 Then
                        StartX = 160
                    End If
                    If StartX + 32 > 480 Then
                        StartX = 448
                    End If

                    StartY = vEnY

                    createEnemy(vEnType, StartX, StartY, True)

                Next
            ' Three kind 1 enemies are placed independently across the X range instead of
            ' clustered.
            Case 2
                Dim vEnType As Integer

                Dim i As Integer
                Dim StartX, StartY As Integer

                vEnType = 1

                For i = 1 To 3
                    StartX = 160 + EasyDX.dxRnd(288)
                    StartY = 0
                    createEnemy(vEnType, StartX, StartY, True)
                Next

            ' pFire is left at its default, so these kind 2 enemies do not shoot when turning;
            ' pattern 4 repeats this with firing.
            Case 3
                Dim vEnType As Integer
                Dim vEnX As Integer
                Dim vEnY As Integer

                Dim StX As Integer


                vEnX = 160 + EasyDX.dxRnd(288)
                vEnY = 0

                Dim i As Integer
                Dim StartX, StartY As Integer

                vEnType = 2
                For i = 1 To 5
                    StX = EasyDX.dxRnd(128) - 64
                    StartX = vEnX + StX

                    If StartX < 160 Then
                        StartX = 160
                    End If
                    If StartX + 32 > 480 Then
                        StartX = 448
                    End If

                    StartY = vEnY

                    createEnemy(vEnType, StartX, StartY)

                Next
            Case 4
                Dim vEnType As Integer
                Dim vEnX As Integer
                Dim vEnY As Integer

                Dim StX As Integer


                vEnX = 160 + EasyDX.dxRnd(288)
                vEnY = 0

                Dim i As Integer
                Dim StartX, StartY As Integer

                vEnType = 2
                For i = 1 To 5
                    StX = EasyDX.dxRnd(128) - 64
                    StartX = vEnX + StX

                    If StartX < 160 Then
                        StartX = 160
                    End If
                    If StartX + 32 > 480 Then
                        StartX = 448
                    End If

                    StartY = vEnY

                    createEnemy(vEnType, StartX, StartY, True)

                Next
            Case 5
                Dim vEnType As Integer
                Dim vEnX As Integer
                Dim vEnY As Integer

                Dim StX As Integer


                vEnX = 160 + EasyDX.dxRnd(288)
                vEnY = 0

                Dim i As Integer
                Dim StartX, StartY As Integer

                vEnType = 4
                For i = 1 To 5
                    StX = EasyDX.dxRnd(128) - 64
                    StartX = vEnX + StX

                    If StartX < 160 Then
                        StartX = 160
                    End If
                    If StartX + 32 > 480 Then
                        StartX = 448
                    End If

                    StartY = vEnY

                    createEnemy(vEnType, StartX, StartY, True)

                Next
            Case 6
                Dim vEnType As Integer

                Dim i As Integer
                Dim StartX, StartY As Integer

                ' Three kind 3 enemies placed independently, like pattern 2.
                vEnType = 3

                For i = 1 To 3
                    StartX = 160 + EasyDX.dxRnd(288)
                    StartY = 0
                    createEnemy(vEnType, StartX, StartY, True)
                Next
        End Select

    End Sub

    Public Sub popMidBoss()
        Dim vEnX As Double, vEnY As Integer

        vEnX = 160 + EasyDX.dxRnd(240)

        vEnY = 0

        ' createEnemy already skips when no slot is free, so this repeats that check.
        If EmptyEnemyID() <> -1 Then
            createEnemy(5, vEnX, vEnY, True)
        End If

    End Sub

    Public Sub popBoss()
        Dim vType As Integer
        Dim vEnX As Double, vEnY As Integer
        Dim vId As Integer

        ' X is the sprite's left edge, so the boss starts with its left side at 256.
        vEnX = 512 / 2

        vEnY = 0

        vId = EmptyEnemyID()

        ' Any other stage leaves vType at 0; EnemyMain calls this only on stages 2 and 4.
        If Stage() = 2 Then
            vType = 6
        ElseIf Stage() = 4 Then
            vType = 7
        End If

        If vId <> -1 Then
            createEnemy(vType, vEnX, vEnY, True)
        End If

    End Sub

    Public Sub moveEnemy()
        Dim i As Integer
        For i = 0 To ENEMIES_MAX
            If EnemyExist(i) Then
                oEnemy(i).MoveEx()
                ' Enemies whose Out is set are freed in the same pass.
                If oEnemy(i).Out = DTRUE Then
                    eraseEnemy(i)
                End If
            End If
        Next
    End Sub
    Public Sub drawEnemy()
        Dim i As Integer
        For i = 0 To ENEMIES_MAX
            If EnemyExist(i) Then
                oEnemy(i).Draw()
            End If
        Next

    End Sub
    Public Function EnemyExist(ByVal pId As Integer) As Boolean
        If oEnemy(pId) IsNot Nothing Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Linear scan from slot 0, so the lowest free slot is reused first; -1 only when all 1000 are
    ''' taken.
    ''' </summary>
    Public Function EmptyEnemyID() As Integer
        Dim i As Integer
        Dim vId As Integer

        vId = -1

        For i = 0 To ENEMIES_MAX
            If EnemyExist(i) = False Then
                vId = i
                Exit For
            End If
        Next
        Return vId
    End Function


    ''' <summary>
    ''' The readers below return -1 for class and geometry, 0 for score and False for Broken when a
    ''' slot is empty.
    ''' </summary>
    Public Function EnCls(ByVal pid As Integer) As Integer
        If EnemyExist(pid) Then
            Return oEnemy(pid).EnemyClass
        Else
            Return -1
        End If
    End Function


    Public Function EnScr(ByVal pid As Integer) As Integer
        If EnemyExist(pid) Then
            Return oEnemy(pid).Score
        Else
            'なかったらすこあ０
            Return 0
        End If

    End Function
    Public Function EnX(ByVal pid As Integer) As Double
        If EnemyExist(pid) Then
            Return oEnemy(pid).X
        Else
            Return -1
        End If
    End Function
    Public Function EnY(ByVal pid As Integer) As Double
        If EnemyExist(pid) Then
            Return oEnemy(pid).Y
        Else
            Return -1
        End If
    End Function
    Public Function EnW(ByVal pid As Integer) As Double
        If EnemyExist(pid) Then
            Return oEnemy(pid).Width
        Else
            Return -1
        End If
    End Function
    Public Function EnH(ByVal pid As Integer) As Double
        If EnemyExist(pid) Then
            Return oEnemy(pid).Height
        Else
            Return -1
        End If
    End Function
    '敵 xxがこわれたか
    Public Function EnBrk(ByVal pid As Integer) As Boolean
        If EnemyExist(pid) Then
            Return oEnemy(pid).Broken
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Returns the highest index, 999, not the slot count of 1000, so loops run To EnemiesMax().
    ''' </summary>
    Public Function EnemiesMax() As Integer
        Return ENEMIES_MAX
    End Function
End Module
