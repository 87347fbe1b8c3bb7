Imports DxLibDLL

''' <summary>
''' Enemy bullets in a fixed pool of slots; each flies straight along its angle until it leaves
''' the play area.
''' </summary>
Module BalletModule

    Const BALLETS_MAX As Integer = 999
    Dim oBallet(BALLETS_MAX) As Ballet

    Public Sub createBallet(pX As Double, pY As Double, pRad As Double)

        Dim wId As Integer

        ' A full pool drops the bullet.
        wId = EmptyBalletID()
        If wId <> -1 Then
            oBallet(wId) = New Ballet(pX, pY, pRad)
        End If

    End Sub

    Public Sub eraseBallet(pId As Integer)
        oBallet(pId) = Nothing
    End Sub

    Public Sub clearBallet()

        Dim i As Integer

        For i = 0 To BALLETS_MAX
            eraseBallet(i)
        Next

    End Sub

    Public Sub BalletMain()

        Dim i As Integer

        ' Moving first erases bullets that left the area before they are drawn.
        For i = 0 To BALLETS_MAX
            If BalletExist(i) Then
                oBallet(i).MoveEx()
                If oBallet(i).Out = DTRUE Then
                    eraseBallet(i)
                End If
            End If
        Next

        For i = 0 To BALLETS_MAX
            If BalletExist(i) Then
                oBallet(i).Draw()
            End If
        Next

    End Sub

    Public Function BalletExist(pId As Integer) As Boolean
        Return oBallet(pId) IsNot Nothing
    End Function

    Public Function EmptyBalletID() As Integer

        Dim i As Integer

        For i = 0 To BALLETS_MAX
            If BalletExist(i) = False Then Return i
        Next

        Return -1

    End Function

    Public Function balX(pId As Integer) As Double
        If BalletExist(pId) Then Return oBallet(pId).X
        Return -1
    End Function

    Public Function balY(pId As Integer) As Double
        If BalletExist(pId) Then Return oBallet(pId).Y
        Return -1
    End Function

    ''' <summary>
    ''' Every bullet has the size of bal.bmp, so the size takes no slot.
    ''' </summary>
    Public Function balW() As Double
        Dim vW, vH As Integer
        DX.GetGraphSize(ImageHnd(G_BAL), vW, vH)
        Return vW
    End Function

    Public Function balH() As Double
        Dim vW, vH As Integer
        DX.GetGraphSize(ImageHnd(G_BAL), vW, vH)
        Return vH
    End Function

    ''' <summary>
    ''' Returns the highest slot index, not the count.
    ''' </summary>
    Public Function BalletsMax() As Integer
        Return BALLETS_MAX
    End Function

End Module

Public Class Ballet
    Inherits Sprite

    Dim fVX, fVY As Double

    Const SPEED As Integer = 4

    ''' <summary>
    ''' Centred on the point it is fired from, flying along pRad (radians, y growing downward).
    ''' </summary>
    Public Sub New(pX As Double, pY As Double, pRad As Double)

        Handle = ImageHnd(G_BAL)
        X = pX - Width / 2
        Y = pY - Height / 2

        fVX = Math.Cos(pRad) * SPEED
        fVY = Math.Sin(pRad) * SPEED

        ' Not clamped: leaving the area sets Out, and BalletMain then erases the bullet.
        Revise = DFALSE

    End Sub

    Public Sub MoveEx()
        Move(fVX, fVY)
    End Sub

End Class
