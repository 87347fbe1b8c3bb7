Imports DxLibDLL

''' <summary>
''' Base for every on-screen object: position and size in pixels, drawn with transparency.
''' </summary>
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
    ''' Adds the velocity, then checks each play-area edge. With Revise at DTRUE the sprite is
    ''' clamped inside. Otherwise Out is set and nothing here clears it, so the owner must discard
    ''' the sprite.
    ''' </summary>
    Public Sub Move(pVX As Double, pVY As Double)

        fX += pVX
        fY += pVY

        If fX < 160 Then
            If fHosei = DTRUE Then
                fX = 160
            Else
                fOut = DTRUE
            End If
        End If

        If fX + fW > 480 Then
            If fHosei = DTRUE Then
                fX = 480 - fW
            Else
                fOut = DTRUE
            End If
        End If

        If fY < 0 Then
            If fHosei = DTRUE Then
                fY = 0
            Else
                fOut = DTRUE
            End If
        End If

        If fY + fH > 480 Then
            If fHosei = DTRUE Then
                fY = 480 - fH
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
            ' Width and Height are filled only here, so set Handle before placing a sprite by its
            ' size.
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
