Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' The program opens at the startup form; its buttons start the game loop.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SuperMZ2.Form1
        End Sub

    End Class

End Namespace
