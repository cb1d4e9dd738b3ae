''' <summary>
''' Entry point that creates Game1, runs its loop, then disposes it.
''' </summary>
Module Program

    Sub Main()
        Using game As New Game1()
            game.Run()
        End Using
    End Sub

End Module
