''' <summary>
''' Keeps the score and high score, with gainScore lifting the high score whenever the score passes
''' it, and draws the side panel of scores, HP as P marks and bombs as asterisks.
''' </summary>
Module InfoModule

    Dim vSc As Integer
    Dim vHsc As Integer

    Public Sub resetScore()

        vSc = 0

    End Sub

    Public Sub resetHisc()

        vHsc = 50000

    End Sub

    Public Sub gainScore(ByVal psc As Integer)

        vSc = vSc + psc

        If vSc > vHsc Then

            vHsc = vSc

        End If

    End Sub

    Public Sub getBonus()

        gainScore(Bonus)
        ' Payments run 2000, 4000, 8000, 16000, 32000, then 64000 each time, until Damage sets
        ' Bonus back to 2000.
        Bonus = Bonus * 2

        If Bonus >= 64000 Then Bonus = 64000

    End Sub

    Public Sub drawInfo()

        drawScore()
        drawHP()
        drawBomb()

    End Sub

    Public Sub drawScore()

        Const IX As Integer = 490

        dxPrint("HI-SCORE", 2, IX, 20)
        dxPrint(Format(vHsc, "0000000"), 8, IX, 40)

        dxPrint("SCORE", 2, IX, 70)
        dxPrint(Format(vSc, "0000000"), 8, IX, 90)

    End Sub

    Public Sub drawHP()

        Const IX As Integer = 490

        dxPrint("HP", 2, IX, 120)

        Dim vHP As String
        Dim vHP2 As Integer
        vHP2 = P6HP()

        ' P6HP gives -1 once the ship is gone, and New String rejects a negative count.
        If vHP2 > 0 Then

            vHP = New String("P"c, vHP2)

        Else

            vHP = ""

        End If

        dxPrint(vHP, 4, IX, 140)

    End Sub

    Public Sub drawBomb()

        Const IX As Integer = 490

        dxPrint("BOMB", 2, IX, 170)

        Dim Bom As String
        Dim Bom2 As Integer
        Bom2 = P6Bomb()

        If Bom2 > 0 Then

            Bom = New String("*"c, Bom2)

        Else

            Bom = ""

        End If

        dxPrint(Bom, 4, IX, 190)

    End Sub

End Module
