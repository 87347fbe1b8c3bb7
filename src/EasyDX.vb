Imports DxLibDLL

''' <summary>
''' Helpers over the DX Library: pictures and sounds kept by slot (the G_ and S_ constants), the
''' pad read as Stick and Strig bits, text in colour codes, random numbers and angles.
''' </summary>
Module EasyDX

    Dim vImage(20) As Integer
    Dim vSound(6) As Integer
    Dim vPad As Integer

    Public Sub EasyDXInit()

        Dim i As Integer

        ' Until it is loaded, a slot holds -1, the DX Library's invalid handle.
        For i = 0 To UBound(vImage)
            vImage(i) = -1
        Next

        For i = 0 To UBound(vSound)
            vSound(i) = -1
        Next

        vPad = 0

    End Sub

    ''' <summary>
    ''' Returns 0 once loaded, or the DX Library's -1, which ImageLoad shows as the error code.
    ''' </summary>
    Public Function LoadImage(pSlot As Integer, pFile As String) As Integer

        vImage(pSlot) = DX.LoadGraph(pFile)

        If vImage(pSlot) = -1 Then Return -1
        Return 0

    End Function

    Public Function LoadSound(pSlot As Integer, pFile As String) As Integer

        vSound(pSlot) = DX.LoadSoundMem(pFile)

        If vSound(pSlot) = -1 Then Return -1
        Return 0

    End Function

    Public Function ImageHnd(pSlot As Integer) As Integer

        Return vImage(pSlot)

    End Function

    ''' <summary>
    ''' Draws a whole picture at the play area's corner; the score panel at x 490 stays visible.
    ''' </summary>
    Public Sub DrawBack(pSlot As Integer)

        DX.DrawGraph(SCREEN_X, SCREEN_Y, vImage(pSlot), DFALSE)

    End Sub

    ''' <summary>
    ''' Draws the picture scrolled down by pY, twice one above the other, so that it repeats every
    ''' pHeight pixels down the play area.
    ''' </summary>
    Public Sub DrawScrollBack(pSlot As Integer, pY As Integer, pHeight As Integer)

        Dim vY As Integer

        vY = SCREEN_Y + pY Mod pHeight

        DX.DrawGraph(SCREEN_X, vY - pHeight, vImage(pSlot), DFALSE)
        DX.DrawGraph(SCREEN_X, vY, vImage(pSlot), DFALSE)

    End Sub

    ''' <summary>
    ''' Reads the pad once a frame; Stick and Strig answer from this reading.
    ''' </summary>
    Public Sub Joypad(pType As Integer)

        vPad = DX.GetJoypadInputState(pType)

    End Sub

    ''' <summary>
    ''' The directions as bits: 8 up, 4 down, 2 left, 1 right.
    ''' </summary>
    Public Function Stick() As Integer

        Dim vSt As Integer = 0

        If vPad And DX.PAD_INPUT_UP Then vSt += 8
        If vPad And DX.PAD_INPUT_DOWN Then vSt += 4
        If vPad And DX.PAD_INPUT_LEFT Then vSt += 2
        If vPad And DX.PAD_INPUT_RIGHT Then vSt += 1

        Return vSt

    End Function

    ''' <summary>
    ''' The buttons as bits from 1 up: 1 shot (Z), 2 bomb (X), 4 (C), 8 start (A).
    ''' </summary>
    Public Function Strig() As Integer

        Return vPad >> 4

    End Function

    Public Sub PlaySE(pSlot As Integer)

        DX.PlaySoundMem(vSound(pSlot), DX.DX_PLAYTYPE_BACK)

    End Sub

    Public Sub PlayBGM(pSlot As Integer)

        DX.PlaySoundMem(vSound(pSlot), DX.DX_PLAYTYPE_LOOP)

    End Sub

    Public Sub StopBGM(pSlot As Integer)

        DX.StopSoundMem(vSound(pSlot))

    End Sub

    ''' <summary>
    ''' Colour codes of the 8-colour home computers: 1 blue, 2 red, 4 green and their sums; 8 and
    ''' up is white.
    ''' </summary>
    Public Sub dxPrint(pText As String, pColor As Integer, pX As Integer, pY As Integer)

        Dim vColor As Integer = DX.GetColor(255, 255, 255)

        If pColor < 8 Then vColor = DX.GetColor((pColor And 2) * 255 \ 2, (pColor And 4) * 255 \ 4, (pColor And 1) * 255)

        DX.DrawString(pX, pY, pText, vColor)

    End Sub

    ''' <summary>
    ''' A whole number from 0 to pMax inclusive.
    ''' </summary>
    Public Function dxRnd(pMax As Integer) As Integer

        Return DX.GetRand(pMax)

    End Function

    ''' <summary>
    ''' The angle in radians from point 1 to point 2, with y growing downward.
    ''' </summary>
    Public Function dxATan2(pX1 As Double, pY1 As Double, pX2 As Double, pY2 As Double) As Double

        Return Math.Atan2(pY2 - pY1, pX2 - pX1)

    End Function

    Public Function AngleToRadian(pAngle As Double) As Double

        Return pAngle * PI / 180

    End Function

    Public Function RadianToAngle(pRad As Double) As Double

        Return pRad * 180 / PI

    End Function

    ''' <summary>
    ''' A random angle from -pWidth to pWidth.
    ''' </summary>
    Public Function RandAng(pWidth As Double) As Double

        Return pWidth * (DX.GetRand(2000) - 1000) / 1000

    End Function

End Module
