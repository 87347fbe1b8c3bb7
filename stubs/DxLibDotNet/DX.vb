' STAND-IN for the DX Library's .NET wrapper (DxLibDotNet.dll, namespace DxLibDLL, class DX).
' The real library needs a Windows DLL that this machine cannot load. This one draws with
' System.Drawing into a Windows Forms window, reads the keyboard, and keeps sounds as state only:
' there is no audio device, so nothing is heard. It holds only the members that SuperMZ2 calls,
' with the DX Library's signatures and constants; GetPixel and CheckSoundMem let tests read back.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Namespace DxLibDLL

    Public NotInheritable Class DX

        Public Const DX_SCREEN_BACK As Integer = -2
        Public Const DX_INPUT_KEY_PAD1 As Integer = &H1001
        Public Const DX_PLAYTYPE_BACK As Integer = 1
        Public Const DX_PLAYTYPE_LOOP As Integer = 3

        Public Const PAD_INPUT_DOWN As Integer = &H1
        Public Const PAD_INPUT_LEFT As Integer = &H2
        Public Const PAD_INPUT_RIGHT As Integer = &H4
        Public Const PAD_INPUT_UP As Integer = &H8

        Public Const KEY_INPUT_ESCAPE As Integer = &H1
        Public Const KEY_INPUT_Q As Integer = &H10
        Public Const KEY_INPUT_W As Integer = &H11
        Public Const KEY_INPUT_A As Integer = &H1E
        Public Const KEY_INPUT_S As Integer = &H1F
        Public Const KEY_INPUT_D As Integer = &H20
        Public Const KEY_INPUT_Z As Integer = &H2C
        Public Const KEY_INPUT_X As Integer = &H2D
        Public Const KEY_INPUT_C As Integer = &H2E
        Public Const KEY_INPUT_SPACE As Integer = &H39
        Public Const KEY_INPUT_UP As Integer = &HC8
        Public Const KEY_INPUT_LEFT As Integer = &HCB
        Public Const KEY_INPUT_RIGHT As Integer = &HCD
        Public Const KEY_INPUT_DOWN As Integer = &HD0

        ''' <summary>
        ''' The keys held now, by DX key code. The game window's key events set them.
        ''' </summary>
        Public Shared ReadOnly KeyState(255) As Boolean

        ' Pad 1 from the keyboard, bit by bit from bit 0: down, left, right, up, then buttons 1 to
        ' 10 on Z X C A S D Q W Esc Space, as the DX Library assigns them.
        Shared ReadOnly PadKeys() As Integer = {KEY_INPUT_DOWN, KEY_INPUT_LEFT, KEY_INPUT_RIGHT,
            KEY_INPUT_UP, KEY_INPUT_Z, KEY_INPUT_X, KEY_INPUT_C, KEY_INPUT_A, KEY_INPUT_S,
            KEY_INPUT_D, KEY_INPUT_Q, KEY_INPUT_W, KEY_INPUT_ESCAPE, KEY_INPUT_SPACE}

        ' Each picture handle keeps the picture as loaded and a copy with black made transparent.
        Shared ReadOnly Pictures As New Dictionary(Of Integer, Bitmap())
        ' Each sound handle keeps whether it is playing.
        Shared ReadOnly Sounds As New Dictionary(Of Integer, Boolean)
        Shared NextHandle As Integer = 1

        Friend Shared ReadOnly BackBuffer As New Bitmap(640, 480)
        Shared ReadOnly Screen As Graphics = Graphics.FromImage(BackBuffer)
        Shared ReadOnly TextFont As New Font(FontFamily.GenericMonospace, 16, GraphicsUnit.Pixel)
        Shared ReadOnly Clock As Stopwatch = Stopwatch.StartNew()
        Shared ReadOnly Dice As New Random()
        Shared Bright As Single() = {1, 1, 1}
        Shared Windowed As Boolean = True
        Shared Title As String = ""
        Shared Window As GameWindow
        Shared LastFlip As Double

        Private Sub New()
        End Sub

        Public Shared Function ChangeWindowMode(Flag As Integer) As Integer
            Windowed = (Flag <> 0)
            Return 0
        End Function

        Public Shared Function DxLib_Init() As Integer
            Window = New GameWindow(Windowed) With {.Text = Title}
            Window.Show()
            Return 0
        End Function

        Public Shared Function DxLib_End() As Integer
            If Window IsNot Nothing Then Window.Dispose()
            Window = Nothing
            Return 0
        End Function

        Public Shared Function SetWindowText(WindowText As String) As Integer
            Title = WindowText
            If Window IsNot Nothing Then Window.Text = WindowText
            Return 0
        End Function

        ''' <summary>
        ''' Drawing always goes to the back buffer, which ScreenFlip shows.
        ''' </summary>
        Public Shared Function SetDrawScreen(DrawScreen As Integer) As Integer
            Return 0
        End Function

        Public Shared Function ClearDrawScreen() As Integer
            Screen.Clear(Color.Black)
            Return 0
        End Function

        ''' <summary>
        ''' Shows the back buffer and, as vsync would, holds the caller to 60 frames a second.
        ''' </summary>
        Public Shared Function ScreenFlip() As Integer
            If Window Is Nothing OrElse Window.IsDisposed Then Return -1
            Window.Refresh()
            Do While Clock.Elapsed.TotalMilliseconds < LastFlip + 1000 / 60
                Threading.Thread.Sleep(1)
            Loop
            LastFlip = Clock.Elapsed.TotalMilliseconds
            Return 0
        End Function

        ''' <summary>
        ''' Handles the window's messages; -1 once the window has been closed.
        ''' </summary>
        Public Shared Function ProcessMessage() As Integer
            Application.DoEvents()
            If Window IsNot Nothing AndAlso Window.IsDisposed Then Return -1
            Return 0
        End Function

        Public Shared Function CheckHitKey(KeyCode As Integer) As Integer
            Return If(KeyState(KeyCode), 1, 0)
        End Function

        Public Shared Function GetJoypadInputState(InputType As Integer) As Integer
            Dim State As Integer = 0
            For i As Integer = 0 To PadKeys.Length - 1
                If KeyState(PadKeys(i)) Then State = State Or (1 << i)
            Next
            Return State
        End Function

        Public Shared Function GetRand(RandMax As Integer) As Integer
            Return Dice.Next(RandMax + 1)
        End Function

        ''' <summary>
        ''' Dims all that is drawn after it; 255 is full brightness.
        ''' </summary>
        Public Shared Function SetDrawBright(RedBright As Integer, GreenBright As Integer, BlueBright As Integer) As Integer
            Bright = New Single() {RedBright / 255.0F, GreenBright / 255.0F, BlueBright / 255.0F}
            Return 0
        End Function

        Public Shared Function GetColor(Red As Integer, Green As Integer, Blue As Integer) As Integer
            Return (Red << 16) Or (Green << 8) Or Blue
        End Function

        ''' <summary>
        ''' The colour of a pixel of the back buffer, as GetColor gives it.
        ''' </summary>
        Public Shared Function GetPixel(x As Integer, y As Integer) As Integer
            Return BackBuffer.GetPixel(x, y).ToArgb() And &HFFFFFF
        End Function

        Public Shared Function DrawString(x As Integer, y As Integer, String_ As String, Color_ As Integer) As Integer
            Dim Shade As Color = Color.FromArgb(CInt(((Color_ >> 16) And 255) * Bright(0)),
                CInt(((Color_ >> 8) And 255) * Bright(1)), CInt((Color_ And 255) * Bright(2)))
            Using Brush As New SolidBrush(Shade)
                Screen.DrawString(String_, TextFont, Brush, x, y)
            End Using
            Return 0
        End Function

        ''' <summary>
        ''' A "\" in the path is a folder separator; a missing file gives -1.
        ''' </summary>
        Public Shared Function LoadGraph(FileName As String) As Integer
            Dim Picture As Bitmap = LoadPicture(FileName)
            If Picture Is Nothing Then Return -1
            Return AddPicture(Picture)
        End Function

        ''' <summary>
        ''' Cuts the sheet into AllNum cells of XSize by YSize, XNum across, and fills HandleBuf.
        ''' </summary>
        Public Shared Function LoadDivGraph(FileName As String, AllNum As Integer, XNum As Integer, YNum As Integer,
                                            XSize As Integer, YSize As Integer, HandleBuf As Integer()) As Integer
            Dim Sheet As Bitmap = LoadPicture(FileName)
            If Sheet Is Nothing Then Return -1
            For i As Integer = 0 To AllNum - 1
                Dim Cell As New Rectangle((i Mod XNum) * XSize, (i \ XNum) * YSize, XSize, YSize)
                HandleBuf(i) = AddPicture(Sheet.Clone(Cell, PixelFormat.Format32bppArgb))
            Next
            Return 0
        End Function

        Public Shared Function GetGraphSize(GrHandle As Integer, ByRef SizeXBuf As Integer, ByRef SizeYBuf As Integer) As Integer
            If Not Pictures.ContainsKey(GrHandle) Then Return -1
            SizeXBuf = Pictures(GrHandle)(0).Width
            SizeYBuf = Pictures(GrHandle)(0).Height
            Return 0
        End Function

        ''' <summary>
        ''' With TransFlag set, black is transparent. An unknown handle draws nothing and gives -1.
        ''' </summary>
        Public Shared Function DrawGraph(x As Integer, y As Integer, GrHandle As Integer, TransFlag As Integer) As Integer
            If Not Pictures.ContainsKey(GrHandle) Then Return -1
            Dim Picture As Bitmap = Pictures(GrHandle)(If(TransFlag <> 0, 1, 0))
            Dim Place As New Rectangle(x, y, Picture.Width, Picture.Height)
            If Bright(0) = 1 AndAlso Bright(1) = 1 AndAlso Bright(2) = 1 Then
                Screen.DrawImage(Picture, Place)
            Else
                Dim Dimming As New ColorMatrix() With {.Matrix00 = Bright(0), .Matrix11 = Bright(1), .Matrix22 = Bright(2)}
                Using Attributes As New ImageAttributes()
                    Attributes.SetColorMatrix(Dimming)
                    Screen.DrawImage(Picture, Place, 0, 0, Picture.Width, Picture.Height, GraphicsUnit.Pixel, Attributes)
                End Using
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Checks that the file is there (else -1); with no audio device nothing more is loaded.
        ''' </summary>
        Public Shared Function LoadSoundMem(FileName As String) As Integer
            If Not IO.File.Exists(LocalPath(FileName)) Then Return -1
            NextHandle += 1
            Sounds(NextHandle) = False
            Return NextHandle
        End Function

        Public Shared Function PlaySoundMem(SoundHandle As Integer, PlayType As Integer) As Integer
            If Not Sounds.ContainsKey(SoundHandle) Then Return -1
            Sounds(SoundHandle) = True
            Return 0
        End Function

        Public Shared Function StopSoundMem(SoundHandle As Integer) As Integer
            If Not Sounds.ContainsKey(SoundHandle) Then Return -1
            Sounds(SoundHandle) = False
            Return 0
        End Function

        ''' <summary>
        ''' 1 while the sound plays, 0 when stopped, -1 for an unknown handle.
        ''' </summary>
        Public Shared Function CheckSoundMem(SoundHandle As Integer) As Integer
            If Not Sounds.ContainsKey(SoundHandle) Then Return -1
            Return If(Sounds(SoundHandle), 1, 0)
        End Function

        Private Shared Function LocalPath(FileName As String) As String
            Return FileName.Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function

        Private Shared Function LoadPicture(FileName As String) As Bitmap
            If Not IO.File.Exists(LocalPath(FileName)) Then Return Nothing
            Using File As New Bitmap(LocalPath(FileName))
                Return File.Clone(New Rectangle(0, 0, File.Width, File.Height), PixelFormat.Format32bppArgb)
            End Using
        End Function

        Private Shared Function AddPicture(Picture As Bitmap) As Integer
            Dim Keyed As Bitmap = CType(Picture.Clone(), Bitmap)
            Keyed.MakeTransparent(Color.Black)
            NextHandle += 1
            Pictures(NextHandle) = {Picture, Keyed}
            Return NextHandle
        End Function

    End Class

    ''' <summary>
    ''' The game window: 640x480, or the whole screen with the picture stretched over it.
    ''' </summary>
    Friend Class GameWindow
        Inherits Form

        Public Sub New(Windowed As Boolean)
            ClientSize = New Size(640, 480)
            DoubleBuffered = True
            KeyPreview = True
            If Windowed Then
                FormBorderStyle = FormBorderStyle.FixedSingle
                MaximizeBox = False
            Else
                FormBorderStyle = FormBorderStyle.None
                StartPosition = FormStartPosition.Manual
                Bounds = Screen.PrimaryScreen.Bounds
            End If
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
            e.Graphics.DrawImage(DX.BackBuffer, ClientRectangle)
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Return True
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            SetKey(e.KeyCode, True)
        End Sub

        Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
            SetKey(e.KeyCode, False)
        End Sub

        Private Shared Sub SetKey(Key As Keys, Down As Boolean)
            Dim Code As Integer
            Select Case Key
                Case Keys.Escape : Code = DX.KEY_INPUT_ESCAPE
                Case Keys.Q : Code = DX.KEY_INPUT_Q
                Case Keys.W : Code = DX.KEY_INPUT_W
                Case Keys.A : Code = DX.KEY_INPUT_A
                Case Keys.S : Code = DX.KEY_INPUT_S
                Case Keys.D : Code = DX.KEY_INPUT_D
                Case Keys.Z : Code = DX.KEY_INPUT_Z
                Case Keys.X : Code = DX.KEY_INPUT_X
                Case Keys.C : Code = DX.KEY_INPUT_C
                Case Keys.Space : Code = DX.KEY_INPUT_SPACE
                Case Keys.Up : Code = DX.KEY_INPUT_UP
                Case Keys.Left : Code = DX.KEY_INPUT_LEFT
                Case Keys.Right : Code = DX.KEY_INPUT_RIGHT
                Case Keys.Down : Code = DX.KEY_INPUT_DOWN
                Case Else : Return
            End Select
            DX.KeyState(Code) = Down
        End Sub

    End Class

End Namespace
