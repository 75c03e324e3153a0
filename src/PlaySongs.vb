Imports Microsoft.Xna.Framework.Media

Public Class PlaySongs

    Public Shared Sub PlayMusic(gameplayMusic As Song, Repetir As Boolean)
        ' Any player failure is shown in a message box instead of ending the game, and IsRepeating
        ' is then left unchanged.
        Try 'Metodo try Catch para el Manejo de Error
            MediaPlayer.Play(gameplayMusic)
            ' Play the music
            'True = Reproducir en Bucle  False = Solo una repeticion 
            MediaPlayer.IsRepeating = Repetir
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Reproductor Windows")
        End Try

    End Sub

    Public Shared Sub StopMusic()
        MediaPlayer.Stop()
    End Sub
End Class
