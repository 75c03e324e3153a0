''' <summary>
''' Entry point that creates Game1, runs its loop until exit, then disposes it.
''' </summary>
Module Program
    <STAThread>
    Sub Main(args() As String)
        Using myGame As New Game1()
            myGame.Run()
        End Using
    End Sub
End Module
