' Dims the screen step by step. SetFade restarts the counter and records a mode, and each Fade
' call lowers DxLib draw brightness by one, returning True on the 255th call. CancelFade restores
' full brightness.
Imports DxLibDLL

Module FadeModule
    Dim vFade As Integer '暗い〇になる
    Dim vFadeMode As Integer 'pModeがフェードとしては0なだけ
    Public Sub SetFade(ByVal pMode As Integer)
        vFade = 0
        vFadeMode = pMode
    End Sub
    Public Function Fade() As Boolean
        Fade = False
        '指定の値を徐々に変える
        DX.SetDrawBright(255 - vFade, 255 - vFade, 255 - vFade)
        vFade += 1 'それが暗くなっていく数字
        If vFade >= 255 Then
            Fade = True 'フェード終了
        End If
    End Function
    Public Function FadeMode() As Integer
        Return vFadeMode
    End Function
    Public Function isFading() As Integer
        If vFade > 0 Then Return -1 Else Return 0
    End Function
    Public Sub CancelFade()
        DX.SetDrawBright(255, 255, 255)
        vFade = 0
        vFadeMode = 0
    End Sub
End Module
