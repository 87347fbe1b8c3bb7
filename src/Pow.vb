Public Class Pow
    Inherits Sprite

    Private fType As Integer

    Public Sub New(pType As Integer, pX As Double, pY As Double)

        fType = pType
        ' The picture is G_POW_P + type, so P_POW uses G_POW_P and P_BOMB uses G_POW_B.
        Handle = ImageHnd(G_POW_P + pType)
        X = pX
        Y = pY
        Revise = DFALSE

    End Sub

    Public ReadOnly Property PowType() As Integer

        Get

            Return fType

        End Get

    End Property

End Class
