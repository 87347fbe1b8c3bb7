''' <summary>
''' Keeps falling items in a fixed slot array, where Nothing marks a free slot. createPow puts a new
''' item in the lowest free slot from EmptyPowID. PowMain moves and then draws every live item once
''' per call. A slot is freed as soon as its item's Out flag equals DTRUE after a move, and clearPow
''' frees them all.
''' </summary>
Module PowModule

    Const POW_MAX As Integer = 10
    ''' <summary>
    ''' Slots run from 0 to POW_MAX inclusive, so 11 items.
    ''' </summary>
    Dim oPow(POW_MAX) As Pow

    Public Sub createPow(pType As Integer, pX As Double, pY As Double)
        Dim POWID As Integer
        ' EmptyPowID gives -1 when every slot is filled, so the new item is dropped without error.
        POWID = EmptyPowID()
        If POWID <> -1 Then
            oPow(POWID) = New Pow(pType, pX, pY)
        End If
    End Sub

    Public Sub PowMain()
        ' Moving first keeps items that left the area from being drawn.
        movePow()
        drawPow()
    End Sub

    Public Sub movePow()

        Dim i As Integer

        For i = 0 To POW_MAX
            If PowExist(i) Then
                ' Items fall 2 pixels per call and are removed once Out is set.
                oPow(i).Move(0, 2)
                ' Freeing the slot here keeps drawPow from drawing the item and lets the next
                ' createPow reuse the slot.
                If oPow(i).Out = DTRUE Then
                    erasePow(i)
                End If
            End If
        Next

    End Sub

    Public Sub drawPow()
        Dim i As Integer
        For i = 0 To POW_MAX
            If PowExist(i) Then
                oPow(i).Draw()
            End If
        Next
    End Sub

    Public Sub erasePow(pid As Integer)
        oPow(pid) = Nothing
    End Sub

    Public Sub clearPow()
        Dim i As Integer
        For i = 0 To POW_MAX
            erasePow(i)
        Next
    End Sub

    ''' <summary>
    ''' pid must be from 0 to POW_MAX, or the array index throws.
    ''' </summary>
    Public Function PowExist(pid As Integer) As Boolean
        If oPow(pid) IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function EmptyPowID() As Integer

        Dim PowID As Integer
        Dim i As Integer

        PowID = -1

        ' Scanning upward returns the lowest free index: with slots 0 and 1 filled and 2 empty, it
        ' returns 2.
        For i = 0 To POW_MAX
            If Not PowExist(i) Then
                PowID = i
                Exit For
            End If
        Next

        Return PowID

    End Function

    ''' <summary>
    ''' The accessors return -1 for an empty slot.
    ''' </summary>
    Public Function PowType(pid As Integer) As Integer
        If PowExist(pid) Then
            Return oPow(pid).PowType
        Else
            Return -1
        End If
    End Function

    Public Function PowX(pid As Integer) As Double
        If PowExist(pid) Then
            Return oPow(pid).X
        Else
            Return -1
        End If
    End Function

    Public Function PowY(pid As Integer) As Double
        If PowExist(pid) Then
            Return oPow(pid).Y
        Else
            Return -1
        End If
    End Function

    Public Function PowW(pid As Integer) As Double
        If PowExist(pid) Then
            Return oPow(pid).Width
        Else
            Return -1
        End If
    End Function

    Public Function PowH(pid As Integer) As Double
        If PowExist(pid) Then
            Return oPow(pid).Height
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' This is the highest slot index (10), not the item count (11), so callers loop from 0 To
    ''' PowMax() inclusive.
    ''' </summary>
    Public Function PowMax() As Integer
        Return POW_MAX
    End Function

End Module
