' Base for on-screen objects: it holds a position, an image handle and the image's size, draws the
' image, and moves by a velocity within the play area set by the SCREEN_ constants. Revise chooses
' what Move does at an edge: clamp the sprite back inside, or set Out for the owner to act on.
Imports DxLibDLL

Public Class Sprite

    Dim fHandle As Integer
    Dim fX, fY, fW, fH As Double
    Dim fHosei As Integer
    Dim fOut As Integer
    '------------------------------------
    Public Sub New()



    End Sub
    Public Sub Draw()
        DX.DrawGraph(CInt(fX), CInt(fY), fHandle, DTRUE)
    End Sub
    ''' <summary>
    ''' Each edge is tested after the step, so with Revise set to DTRUE the sprite ends flush with
    ''' the edge; fX 150 clamps to 160. Move never resets Out, so once set it stays DTRUE.
    ''' </summary>
    Public Sub Move(pVX As Double, pVY As Double)

        fX += pVX
        fY += pVY

        If fX < SCREEN_X Then
            If fHosei = DTRUE Then
                fX = SCREEN_X
            Else
                fOut = DTRUE
            End If
        End If

        If fX + fW > SCREEN_X + SCREEN_W Then
            If fHosei = DTRUE Then
                fX = SCREEN_X + SCREEN_W - fW
            Else
                fOut = DTRUE
            End If
        End If

        If fY < SCREEN_Y Then
            If fHosei = DTRUE Then
                fY = SCREEN_Y
            Else
                fOut = DTRUE
            End If
        End If

        If fY + fH > SCREEN_Y + SCREEN_H Then
            If fHosei = DTRUE Then
                fY = SCREEN_Y + SCREEN_H - fH
            Else
                fOut = DTRUE
            End If
        End If

    End Sub
    '------------------------------------
    Public Property Handle
        Get
            Return fHandle
        End Get
        Set(value)
            fHandle = value
            ' GetGraphSize writes the image's size into fW and fH, so Width and Height stay 0
            ' until Handle is assigned.
            DX.GetGraphSize(fHandle, fW, fH)
        End Set
    End Property

    Public Property X
        Get
            Return fX
        End Get
        Set(value)
            fX = value
        End Set
    End Property

    Public Property Y
        Get
            Return fY
        End Get
        Set(value)
            fY = value
        End Set
    End Property

    Public ReadOnly Property Width
        Get
            Return fW
        End Get
    End Property

    Public ReadOnly Property Height
        Get
            Return fH
        End Get
    End Property

    Public Property Revise
        Get
            Return fHosei
        End Get
        Set(value)
            fHosei = value
        End Set
    End Property

    Public ReadOnly Property Out
        Get
            Return fOut
        End Get

    End Property

End Class
