''' <summary>
''' Checks the end-of-game paths by reading and writing Game1's private fields through the Juego
''' helpers: GAME OVER with Enter, the boss fight on level 13 and the last level, 25. Each test
''' starts a game in its own working folder with Nuevo and puts it into play with Jugando. It then
''' changes fields with Poner, advances it with Cuadros or real key presses with Tecla, and reads
''' the result with Campo. MapaTiles.Mapa and the console are shared by the whole process, so these
''' tests depend on the assembly running them one at a time.
''' </summary>
Public Class FinalPruebas
    <Fact>
    Public Sub GAME_OVER_con_Enter_va_al_menu_o_pide_el_nombre_de_un_record()
        ' The console reader and writer are kept so the Finally can put them back even if the key
        ' press throws, since the stubbed InputBox and MsgBox use them.
        Dim Entrada As TextReader = Console.In, Salida As New StringWriter, Consola As TextWriter = Console.Out
        Using g As Game1 = Nuevo()
            Jugando(g)
            Poner(g, "OnGV", True)
            Tecla(g, "Return")
            Assert.True(Campo(g, "MenuP"))
            Assert.False(Campo(g, "OnGV"))
            ' Jugando resets the game for a second GAME OVER, this time with a score of 4500,
            ' which is high enough to enter the record table.
            Jugando(g)
            Poner(g, "OnGV", True)
            Campo(g, "PlayerM").Score = 4500
            ' Two answers are queued for the name prompt: "Ana#" is expected to be refused with
            ' "Nombre no valido", then "Ana" is accepted.
            Console.SetIn(New StringReader("Ana#" & vbLf & "Ana" & vbLf))
            Console.SetOut(Salida)
            Try
                Tecla(g, "Return")
            Finally
                Console.SetIn(Entrada)
                Console.SetOut(Consola)
            End Try
            ' Once the name is stored the score table (MenuS) is shown, the name prompt flag is
            ' off and the player's score is back to 0.
            Assert.Contains("Nombre no valido", Salida.ToString())
            Assert.True(Campo(g, "MenuS"))
            Assert.False(Campo(g, "SWName"))
            Assert.Equal(0, Campo(g, "PlayerM").Score)
        End Using
        ' The table is saved: a new start reads the name in its sorted place.
        Using g As Game1 = Nuevo(Directory.GetCurrentDirectory())
            ' A new game in the same folder reloads the saved table: the name is upper-cased at
            ' index 6 with 4499 points, and the 4000 entry has moved down to index 7.
            Assert.Equal("ANA", CStr(Campo(g, "AName")(6)))
            Assert.Equal(4499, Campo(g, "APuntos")(6))
            Assert.Equal(4000, Campo(g, "APuntos")(7))
        End Using
    End Sub

    <Fact>
    Public Sub El_jefe_azul_comido_pierde_salud_y_a_cero_desaparece()
        Using g As Game1 = Nuevo()
            ' Level 13 is expected to have a fifth ghost, the boss at index 4, drawn from sheet
            ' row 19.
            Jugando(g, 13)
            Dim Jugador As Mover = Campo(g, "PlayerM"), Jefe As Mover = Campo(g, "GhostM")(4), Sprite As Animacion = Campo(g, "Ghost")(4)
            Assert.Equal(19, Sprite.Fila)
            ' Setting PG by hand has the same effect as eating a big dot, so the next frame turns
            ' the ghosts blue.
            Jugador.PG = True
            Cuadros(g)
            ' Putting the boss on the player counts as a hit on the next frame: health drops to
            ' 120 and the boss returns to its start, PosG(4), instead of vanishing.
            Jefe.Posicion = Jugador.Posicion
            Cuadros(g)
            Assert.Equal(120, Campo(g, "Salud"))
            Assert.Equal(Campo(g, "PosG")(4), Jefe.Posicion)
            ' Three more hits take the health to zero, which clears SWVerB and stops the boss
            ' animation.
            For i As Integer = 1 To 3
                Jefe.Posicion = Jugador.Posicion
                Cuadros(g)
            Next
            Assert.False(Campo(g, "SWVerB"))
            Assert.False(Sprite.Activo)
            ' Gone: left where it is and harmless.
            Jefe.Posicion = Jugador.Posicion
            ' After 70 frames on top of the player the boss has not moved and no life was lost.
            Cuadros(g, 70)
            Assert.Equal(Jugador.Posicion, Jefe.Posicion)
            Assert.False(Campo(g, "SWVida"))
            Assert.Equal(0, Campo(g, "Salud"))
        End Using
    End Sub

    <Fact>
    Public Sub En_el_nivel_25_los_mensajes_paran_al_jugador_y_el_ultimo_punto_acaba_el_juego()
        Using g As Game1 = Nuevo()
            ' On level 25 with OK false, the player is moved to tile column 5, row 9 (160 / 32,
            ' 288 / 32); PVI is still false after one frame.
            Jugando(g, 25)
            Poner(g, "OK", False)
            Dim Jugador As Mover = Campo(g, "PlayerM"), Rojo As Mover = Campo(g, "GhostM")(0), Casa As Vector2 = Rojo.Posicion
            Jugador.Posicion = New Vector2(160, 288)
            Cuadros(g)
            Assert.False(Campo(g, "PVI"))
            ' Enter moves to message 1 (Ms) and sets PVI, while the red ghost stays at its house
            ' position.
            Tecla(g, "Return")
            Assert.Equal(1, Campo(g, "Ms"))
            Assert.True(Campo(g, "PVI"))
            Assert.Equal(Casa, Rojo.Posicion)
            ' The level 25 map has 60 columns. Zeroing all 20 x 60 tiles removes every dot, so one
            ' frame is enough to set FIN and finr.
            For y As Integer = 0 To 19
                For x As Integer = 0 To 59
                    MapaTiles.Mapa(y, x) = 0
                Next
            Next
            Cuadros(g)
            Assert.True(Campo(g, "FIN"))
            Assert.True(Campo(g, "finr"))
            ' Enter on the final screen goes back to the main menu with Nivel reset to 1 and no
            ' level change pending.
            Tecla(g, "Return")
            Assert.True(Campo(g, "MenuP"))
            Assert.Equal(1, Campo(g, "Nivel"))
            Assert.False(Campo(g, "GoNivel"))
        End Using
    End Sub
End Class
