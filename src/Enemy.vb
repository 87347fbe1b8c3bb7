''' <summary>
''' Models one enemy of eight kinds. The kind number given to New sets its image, hit points,
''' timings and speed, and picks its first velocity. MoveEx moves the enemy by that velocity and
''' counts frames in vTime. Kinds 0 to 5 travel for fMoveTime frames, halt for fStayTime frames,
''' then Turn gives them a new velocity. Kinds 6 and 7 sweep sideways and fire on a fixed period.
''' Attack and the two spread helpers create bullets aimed at the centre of the P6 rectangle, and
''' Damage raises the Broken flag the module reads.
''' </summary>
Public Class Enemy
    Inherits Sprite

    ''' <summary>
    ''' Kind number 0 to 7; every Select Case and comparison below branches on it, so a new kind has
    ''' to be handled in each of them.
    ''' </summary>
    Dim fType As Integer
    Dim fHP As Integer
    ''' <summary>
    ''' Travel and halt lengths in frames for kinds 0 to 5; kinds 6 and 7 leave them at zero and
    ''' never read them.
    ''' </summary>
    Dim fMoveTime As Integer
    Dim fStayTime As Integer
    Dim fFireFlag As Boolean
    ''' <summary>
    ''' Frames between shots; only kinds 3, 5, 6 and 7 set it, and only they use it as a Mod
    ''' divisor, so it must stay above zero for them.
    ''' </summary>
    Dim fAttackTime As Integer
    Dim fBreak As Boolean

    '現在の移動速度と向き
    Dim fVX As Integer
    Dim fVY As Integer

    '止まる前に使っていた速度を一時的に保存する変数
    Dim svVX As Integer
    Dim svVY As Integer

    '敵の移動速度
    Dim fSpeed As Integer

    '経過時間
    Dim vTime As Integer
    '移動経過回数
    Dim vAttackTurn As Integer

    Const FAST As Integer = 5
    Const SLOW As Integer = 3

    ''' <summary>
    ''' Kinds 0, 2 and 4 take pFire from the caller; kinds 1, 3, 5, 6 and 7 fire whatever pFire
    ''' says.
    ''' </summary>
    Public Sub New(ByVal pType As Integer, ByVal pX As Integer, ByVal pY As Integer, Optional ByVal pFire As Boolean = False)

        Dim vTargetX, vTargetY As Integer
        Dim vRed As Integer
        Dim vTarget As Double

        fType = pType
        Select Case fType
            Case 0
                Me.Handle = EasyDX.ImageHnd(G_QD)
                fMoveTime = 70      '移動時間         70
                fStayTime = 1       '停止時間          1
                fFireFlag = pFire   '攻撃有無        外部引数
                fSpeed = SLOW
            Case 1
                Me.Handle = EasyDX.ImageHnd(G_CASSET)
                fMoveTime = 70
                fStayTime = 10
                fFireFlag = True
                fSpeed = SLOW
            Case 2
                Me.Handle = EasyDX.ImageHnd(G_ALGO)
                fMoveTime = 60
                fStayTime = 1
                fFireFlag = pFire
                fSpeed = FAST
            Case 3
                Me.Handle = EasyDX.ImageHnd(G_CART)
                fMoveTime = 50
                fStayTime = 10
                fFireFlag = True
                fAttackTime = 5
                fSpeed = FAST
            Case 4
                Me.Handle = EasyDX.ImageHnd(G_TAMORI)
                fMoveTime = 50
                fStayTime = 1
                fFireFlag = pFire
                fSpeed = SLOW
            Case 5
                Me.Handle = EasyDX.ImageHnd(G_MZ700)
                fMoveTime = 40
                fStayTime = 60
                fFireFlag = True
                fAttackTime = 20
                fSpeed = SLOW
            Case 6
                Me.Handle = EasyDX.ImageHnd(G_MZ80)
                fFireFlag = True
                fAttackTime = 30
                fSpeed = SLOW
            Case 7
                Me.Handle = EasyDX.ImageHnd(G_MZ2500)
                fFireFlag = True
                fAttackTime = 25
                fSpeed = SLOW


        End Select

        ' With damage of 1 per hit, small kinds break on the second hit, kind 5 on the tenth and
        ' the bosses on the thirtieth.
        Select Case fType
            Case 0, 1, 2, 3, 4
                fHP = 2
            Case 5
                fHP = 10
            Case 6, 7
                fHP = 30
        End Select

        Me.X = pX
        Me.Y = pY

        Select Case fType
            Case 0, 1, 2, 3
                ' Kinds 0 to 3 aim for the other side of X 320, so one starting at X 400 targets X
                ' from 160 upward and one at X 200 targets X from 320 upward, with Y near 240.
                If X >= 320 Then

                    vTargetX = 160 + EasyDX.dxRnd(160)
                Else
                    vTargetX = 320 + EasyDX.dxRnd(160)

                End If
                vRed = EasyDX.dxRnd(64) - (32)

                vTargetY = 240 + vRed
            Case 4
                '画面内をランダム移動する敵例として撃ってこないかもしれない雑魚敵
                '位置とは達成すべきスタート位置 (ｄX=160-480,ｄY=0-480)である
                vTargetX = 160 + EasyDX.dxRnd(320)
                vTargetY = 0 + EasyDX.dxRnd(480)
            Case 5
                vTargetX = X
                vRed = EasyDX.dxRnd(64) - (32)
                vTargetY = 240 + vRed
            Case 6, 7
                'ランダムな方向に動き続けるボス用
                If EasyDX.dxRnd(1) = 0 Then
                    fVX = -1 * fSpeed
                Else
                    fVX = 1 * fSpeed
                End If
                fVY = 0

        End Select

        ' The velocity fields are Integer, so the scaled cosine and sine are rounded: at SLOW (3)
        ' and a 45-degree heading, 3 × 0.707 ≈ 2.12 becomes 2 on each axis.
        If fType < 6 Then
            vTarget = EasyDX.dxATan2(X, Y, vTargetX, vTargetY)

            fVX = Math.Cos(vTarget) * fSpeed
            fVY = Math.Sin(vTarget) * fSpeed
        End If

        If fType < 6 Then
            Me.Revise = DFALSE
        Else

            Me.Revise = DTRUE
        End If
        fBreak = False

        vTime = 0
        vAttackTurn = 0
    End Sub

    Public Sub MoveEx()
        Move(fVX, fVY)

        vTime += 1

        If fType < 6 Then
            ' At the end of travel the velocity is parked in svVX and svVY and zeroed, and Turn
            ' later rebuilds the new velocity from the parked one.
            If vTime = fMoveTime Then
                svVX = fVX
                svVY = fVY
                fVX = 0
                fVY = 0

            End If

            ' Kinds 3 and 5 fire during the halt whenever the frames since stopping are a multiple
            ' of fAttackTime: kind 3 (halt 10, period 5) shoots at 0 and 5, kind 5 (halt 60,
            ' period 20) at 0, 20 and 40.
            If (fType = 3 Or fType = 5) And vTime >= fMoveTime And vTime < fMoveTime + fStayTime Then
                If (vTime - fMoveTime) Mod fAttackTime = 0 Then
                    Attack()
                End If
            End If

            ' Only kind 4 resets vTime in Turn, so it repeats travel, halt and turn, while kinds 0
            ' to 3 and 5 keep their turned velocity for good.
            If vTime = fMoveTime + fStayTime Then
                Turn()
            End If

        Else
            If X <= SCREEN_X Then

                fVX = -1 * fVX
            End If

            If X + Width >= SCREEN_X + SCREEN_W Then

                fVX = -1 * fVX
            End If

            ' Attack reads vAttackTurn before the increment, so the first boss volley sees 0.
            If vTime Mod fAttackTime = 0 Then
                Attack()
                vAttackTurn += 1

                ' Resetting 10000 to 0 keeps the odd/even alternation kind 7 relies on, since 9999
                ' is odd and 0 even.
                If vAttackTurn > 9999 Then
                    vAttackTurn = 0
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Kinds 0 and 2 mirror the parked X part and kinds 1 and 3 the Y part, e.g. a parked (2, 2)
    ''' becomes (-2, 2) or (2, -2).
    ''' </summary>
    Public Sub Turn()
        '基本的には動いている速度を反転させただけ
        If fType = 0 Or fType = 2 Then

            fVX = -1 * svVX
            fVY = svVY
        ElseIf fType = 1 Or fType = 3 Then
            fVX = svVX
            fVY = -1 * svVY
        ElseIf fType = 4 Then
            Dim vTargetX, vTargetY As Integer
            Dim vTarget As Double

            vTargetX = 160 + EasyDX.dxRnd(320)
            vTargetY = 0 + EasyDX.dxRnd(480)

            vTarget = EasyDX.dxATan2(Me.X, Me.Y, vTargetX, vTargetY)

            fVX = Math.Cos(vTarget) * fSpeed
            fVY = Math.Sin(vTarget) * fSpeed

            vTime = 0

        ElseIf fType = 5 Then

            ' Kind 5 ignores its parked velocity and leaves with Y decreasing by 5 per frame.
            fVX = 0
            fVY = -5

        End If

        ' Kinds 3 and 5 shoot from MoveEx instead, so only these four kinds can fire on turning.
        If fType = 0 Or fType = 1 Or fType = 2 Or fType = 4 Then
            If fFireFlag Then
                Attack()
            End If
        End If


    End Sub


    '砲弾発射
    Public Sub Attack()
        ' Each kind starts its shots at its own centre and takes the dxATan2 angle from there to
        ' the centre of the P6X, P6Y, P6W, P6H rectangle.
        Dim vBX, vBY As Double
        Dim vTX, vTY As Double
        Dim vRad As Double

        Select Case fType
            Case 0, 1, 2, 4
                vBX = X + Width / 2
                vBY = Y + Height / 2
                vTX = P6X() + P6W() / 2
                vTY = P6Y() + P6H() / 2
                vRad = EasyDX.dxATan2(vBX, vBY, vTX, vTY)
                createBallet(vBX, vBY, vRad)
            Case 3
                vBX = X + Width / 2
                vBY = Y + Height / 2
                vTX = P6X() + P6W() / 2
                vTY = P6Y() + P6H() / 2
                vRad = EasyDX.dxATan2(vBX, vBY, vTX, vTY) + EasyDX.RandAng(0.3925)
                createBallet(vBX, vBY, vRad)
            Case 5
                vBX = X + Width / 2
                vBY = Y + Height / 2
                vTX = P6X() + P6W() / 2
                vTY = P6Y() + P6H() / 2
                vRad = EasyDX.dxATan2(vBX, vBY, vTX, vTY)
                ' Kind 5 fires a 3-way spread and kind 6 a 5-way spread, both 30 apart.
                Fire_nWayPoint_K(vBX, vBY, 3, vRad, 30)
            Case 6
                vBX = X + Width / 2
                vBY = Y + Height / 2
                vTX = P6X() + P6W() / 2
                vTY = P6Y() + P6H() / 2
                vRad = EasyDX.dxATan2(vBX, vBY, vTX, vTY)
                Fire_nWayPoint_K(vBX, vBY, 5, vRad, 30)
            Case 7
                vBX = X + Width / 2
                vBY = Y + Height / 2
                vTX = P6X() + P6W() / 2
                vTY = P6Y() + P6H() / 2
                vRad = EasyDX.dxATan2(vBX, vBY, vTX, vTY)

                ' Kind 7 alternates by volley: even turns fire the 5-way spread with a centre
                ' shot, odd turns the 4-way spread without one.
                If vAttackTurn Mod 2 = 0 Then
                    Fire_nWayPoint_K(vBX, vBY, 5, vRad, 30)
                Else
                    Fire_nWayPoint_G(vBX, vBY, 4, vRad, 30)
                End If

        End Select
    End Sub


    'Ｋの発射
    Public Sub Fire_nWayPoint_K(pX As Double, pY As Double, pWay As Integer, pRad As Double, pAnglePts As Double)

        'Kの仕組みは（奇数：間）点（へ）その真下にも点（K）
        '（奇数：点）間（へ）その真下にも点（K）

        Dim vStAng As Double
        ' pAnglePts is in the units RadianToAngle returns. Integer division centres odd counts on
        ' pRad: pWay 5 at 30 gives +60, +30, 0, −30, −60, while pWay 4 gives +60, +30, 0, −30.
        vStAng = EasyDX.RadianToAngle(pRad) + (pWay \ 2) * pAnglePts

        Dim vAngle As Double
        Dim i As Integer
        For i = 0 To pWay - 1
            vAngle = EasyDX.AngleToRadian(vStAng - pAnglePts * i)
            createBallet(pX, pY, vAngle)
        Next


    End Sub

    Public Sub Fire_nWayPoint_G(pX As Double, pY As Double, pWay As Integer, pRad As Double, pAnglePts As Double)
        '音楽記号の（4）羅列を逆さまに        G
        'つまり点間（へ）の次に点K、という配置

        Dim vStAng As Double
        ' The half-step shift centres even counts between shots: pWay 4 at 30 starts at +60 − 15 =
        ' +45, giving +45, +15, −15, −45. For pWay 3, CInt(1.5) is 2, giving +45, +15, −15.
        vStAng = EasyDX.RadianToAngle(pRad) + CInt(pWay / 2) * pAnglePts - pAnglePts / 2

        Dim vAngle As Double
        Dim i As Integer
        For i = 0 To pWay - 1
            vAngle = EasyDX.AngleToRadian(vStAng - pAnglePts * i)
            createBallet(pX, pY, vAngle)
        Next
    End Sub

    ''' <summary>
    ''' Hit points may go below zero; the enemy is only flagged here, and the module removes it
    ''' after reading Broken.
    ''' </summary>
    Public Sub Damage(ByVal pdam As Integer)
        fHP -= pdam

        If fHP <= 0 Then
            ' On GLoop 2, kinds 0 to 4 fire one aimed shot from their centre as they break.
            If GLoop() = 2 And fType <= 4 Then

                Dim vBX, vBY As Double, vTX, vTY As Double, vRad As Double



                vBX = X + Width / 2
                vBY = Y + Height / 2
                vTX = P6X() + P6W() / 2
                vTY = P6Y() + P6H() / 2
                vRad = EasyDX.dxATan2(vBX, vBY, vTX, vTY)
                createBallet(vBX, vBY, vRad)
            End If

            fBreak = True

        End If
    End Sub

    ''' <summary>
    ''' Returns EC_ZAKO for types 0 to 4, EC_BIGZAKO for type 5 and EC_BOSS for bosses. The module
    ''' uses it to choose the power-up drop and the explosion size.
    ''' </summary>
    Public ReadOnly Property EnemyClass
        Get
            If fType <= 4 Then
                Return EC_ZAKO
            ElseIf fType = 5 Then
                Return EC_BIGZAKO
            ElseIf fType >= 6 Then
                Return EC_BOSS
            Else
                '戻り値のデフォルトはあり得ない
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Kinds 0 and 2 score double when built with firing on; kind 1 always fires, so it has one
    ''' value.
    ''' </summary>
    Public ReadOnly Property Score() As Integer

        Get
            Select Case fType
                Case 0
                    If fFireFlag Then
                        Return 60
                    Else
                        Return 30
                    End If
                Case 1
                    Return 50
                Case 2
                    If fFireFlag Then
                        Return 300
                    Else
                        Return 150
                    End If
                Case 3
                    Return 300
                Case 4
                    Return 100
                Case 5
                    Return 1000
                Case 6
                    Return 2500
                Case 7
                    Return 5000
                Case Else
                    Return 0
            End Select


        End Get
    End Property
    Public ReadOnly Property Broken()
        Get
            Return fBreak
        End Get
    End Property

End Class
