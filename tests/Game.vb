<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The game's modules keep global state, so every test starts a new game here: the art loaded
''' once through ImageLoad from the copied m folder, no key held, no fade, no player explosion left
''' over from the last test (a game plays it out first), stage 1 of loop 1.
''' </summary>
Module Game

    Dim vLoaded As Boolean

    Sub NewGame()
        If Not vLoaded Then
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
            ImageLoad()
            vLoaded = True
        End If
        Hold()
        CancelFade()
        Hidden(GetType(VanishModule), "oMyVanish").SetValue(Nothing, Nothing)
        GameInit()
        PlayInit()
        StageInit()
        Func = FUNC_MAIN
    End Sub

    ''' <summary>
    ''' DxInit's EasyDXInit empties the picture slots, so the next game loads them again.
    ''' </summary>
    Sub Reload()
        vLoaded = False
    End Sub

    ''' <summary>
    ''' Holds these keys, as the game window's key events do, and releases the others.
    ''' </summary>
    Sub Hold(ParamArray pKeys() As Integer)
        Array.Clear(DX.KeyState, 0, DX.KeyState.Length)
        For Each vKey In pKeys
            DX.KeyState(vKey) = True
        Next
    End Sub

    ''' <summary>
    ''' Releases every key for a frame, then presses these for the next.
    ''' </summary>
    Sub Tap(ParamArray pKeys() As Integer)
        Hold()
        moveP6()
        Hold(pKeys)
        moveP6()
    End Sub

    Function Hidden(pModule As Type, pName As String) As FieldInfo
        Return pModule.GetField(pName, BindingFlags.NonPublic Or BindingFlags.Static)
    End Function

    Function Score() As Integer
        Return Hidden(GetType(InfoModule), "vSc").GetValue(Nothing)
    End Function

    Function HiScore() As Integer
        Return Hidden(GetType(InfoModule), "vHsc").GetValue(Nothing)
    End Function

    Sub SetScroll(pY As Integer)
        Hidden(GetType(MainModule), "vScrollY").SetValue(Nothing, pY)
    End Sub

    Function Shots() As Integer
        Return Enumerable.Range(0, ShotsMax() + 1).Count(AddressOf ShotExist)
    End Function

    Function Enemies() As Integer
        Return Enumerable.Range(0, EnemiesMax() + 1).Count(AddressOf EnemyExist)
    End Function

    Function Bullets() As Integer
        Return Enumerable.Range(0, BalletsMax() + 1).Count(AddressOf BalletExist)
    End Function

    Function GameWindow() As Form
        Return Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = sTitle)
    End Function

End Module
