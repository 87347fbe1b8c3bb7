''' <summary>
''' Holds the constants and shared state used across modules: integer true and false values, phase
''' codes, the play-area rectangle, and id numbers for images, sounds, fades, enemy kinds and item
''' kinds.
''' </summary>
Module ValiableAndConstModule

    ''' <summary>
    ''' Integer flags used in place of Boolean, for example in Revise, Out and BeErase, and passed
    ''' to DxLib's DrawGraph as its transparency argument.
    ''' </summary>
    Public Const DTRUE As Integer = 1
    Public Const DFALSE As Integer = 0

    Public WindowMode As Integer
    Public sTitle As String
    Public Func As Integer
    Public Bonus As Integer

    Public Const FUNC_INIT As Integer = 0
    Public Const FUNC_GAMEINIT As Integer = 50
    Public Const FUNC_TITLE As Integer = 100
    Public Const FUNC_PLAYINIT As Integer = 200
    Public Const FUNC_STAGEINIT As Integer = 250
    Public Const FUNC_MAIN As Integer = 300
    Public Const FUNC_CLEAR As Integer = 400
    Public Const FUNC_GAMEOVER As Integer = 500
    Public Const FUNC_QUIT As Integer = 600

    ''' <summary>
    ''' The play area runs from x 160 to 480 and y 0 to 480. Enemy spawn and target positions write
    ''' these edges as numbers, so a change here needs the same change there.
    ''' </summary>
    Public Const SCREEN_X As Integer = 160
    Public Const SCREEN_Y As Integer = 0
    ''' <summary>
    ''' Sprite.Move takes SCREEN_X + SCREEN_W, 480, as the right edge and SCREEN_Y + SCREEN_H, 480,
    ''' as the bottom edge.
    ''' </summary>
    Public Const SCREEN_W As Integer = 320
    Public Const SCREEN_H As Integer = 480

    'gazou'
    Public Const G_TITLE As Integer = 0
    ''' <summary>
    ''' Image ids are handed to EasyDX.ImageHnd, as Shot does with G_SHOT1 and G_SHOT2.
    ''' </summary>
    Public Const G_P6 As Integer = 1
    Public Const G_SHOT1 As Integer = 2
    Public Const G_SHOT2 As Integer = 3
    Public Const G_QD As Integer = 4
    Public Const G_CASSET As Integer = 5
    Public Const G_ALGO As Integer = 6
    Public Const G_CART As Integer = 7
    Public Const G_TAMORI As Integer = 8
    Public Const G_MZ700 As Integer = 9
    Public Const G_MZ80 As Integer = 10
    Public Const G_MZ2500 As Integer = 11
    Public Const G_BAL As Integer = 12
    Public Const G_AREA1 As Integer = 13
    Public Const G_AREA2 As Integer = 14
    Public Const G_AREA3 As Integer = 15
    Public Const G_AREA4 As Integer = 16
    Public Const G_OVER As Integer = 17
    Public Const G_POW_P As Integer = 18
    Public Const G_POW_B As Integer = 19
    Public Const G_BOMB As Integer = 20

    'onnpu'
    Public Const S_SHOT As Integer = 0
    ''' <summary>
    ''' Sound ids are passed to PlaySE, as with S_SHOT and S_SHOTDOWN.
    ''' </summary>
    Public Const S_BOMB As Integer = 1
    Public Const S_SHOTDOWN As Integer = 2
    Public Const S_DAMAGE As Integer = 3
    Public Const S_GAMEOVER As Integer = 4
    Public Const S_POWERUP As Integer = 5
    Public Const S_BGM As Integer = 6

    'bomb_type'
    Public Const BOMB_NORMAL As Integer = 0
    Public Const BOMB_QUICK As Integer = 1

    'fade'
    Public Const FADE_NONE As Integer = 0
    ''' <summary>
    ''' SetFade receives FADE_GAMEOVER when the player's explosion finishes.
    ''' </summary>
    Public Const FADE_CLEAR As Integer = 1
    Public Const FADE_GAMEOVER As Integer = 2

    'enemy character'
    Public Const EC_ZAKO As Integer = 0
    Public Const EC_BIGZAKO As Integer = 1
    Public Const EC_BOSS As Integer = 2

    'power-up
    Public Const P_POW As Integer = 0
    Public Const P_BOMB As Integer = 1

    ''' <summary>
    ''' Rounded to two decimals, so 180 degrees times PI / 180 gives 3.14 rather than 3.14159.
    ''' </summary>
    Public Const PI As Double = 3.14

End Module
