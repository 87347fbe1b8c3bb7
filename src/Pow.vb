Public Class Pow
    Inherits Sprite

    Private fType As Integer

    Public Sub New(pType As Integer, pX As Double, pY As Double)

        fType = pType
        ' The image slot is 18 + type, so type 0 uses slot 18 and type 1 uses slot 19.
        Handle = ImageHnd(18 + pType)
        X = pX
        Y = pY
        Revise = 0

    End Sub

    Public ReadOnly Property PowType() As Integer

        Get

            Return fType

        End Get

    End Property

End Class
