''' <summary>
''' Exercises play on the early levels: the READY wait, moving with the arrows, big dots and blue
''' ghosts, losing lives, the fruit bonus, the one-minute speed-up and clearing a level. Real clicks
''' and keys go through xdotool, and the helpers from Juego set up state and advance frames. Several
''' tests edit MapaTiles.Mapa in place, so they depend on running one at a time.
''' </summary>
Public Class JuegoPruebas
    <Fact>
    Public Sub Jugar_espera_READY_hasta_Enter_y_el_jugador_anda_con_las_flechas()
        Using g As Game1 = Nuevo()
            ' (480, 255) is the JUGAR button; play is expected to wait in READY (OK false) until
            ' Enter is pressed.
            Clic(g, 480, 255)
            Assert.False(Campo(g, "OK"))
            Assert.True(Campo(g, "SWClickJUGAR"))
            Tecla(g, "Return")
            Assert.True(Campo(g, "OK"))
            Dim Antes As Vector2 = Campo(g, "PlayerM").Posicion
            ' Holding Left for 16 frames moves the player left over dots, which raises the score
            ' and switches the sprite to sheet row 1.
            Tecla(g, "Left", 16)
            Assert.True(Campo(g, "PlayerM").Posicion.X < Antes.X)
            Assert.True(Campo(g, "PlayerM").Score > 0)
            Assert.Equal(1, CType(Campo(g, "Player"), Animacion).Fila)
        End Using
    End Sub

    <Fact>
    Public Sub El_punto_grande_vuelve_azules_a_los_fantasmas_y_comerlos_da_200_y_400()
        Using g As Game1 = Nuevo()
            Jugando(g)
            Dim Jugador As Mover = Campo(g, "PlayerM"), GhostM() As Mover = Campo(g, "GhostM"), Ghost() As Animacion = Campo(g, "Ghost")
            ' With PG set, one frame puts every ghost on the blue row, 16.
            Jugador.PG = True
            Cuadros(g)
            Assert.All(Ghost, Sub(f) Assert.Equal(16, f.Fila))
            GhostM(1).Posicion = Jugador.Posicion
            Cuadros(g)
            GhostM(2).Posicion = Jugador.Posicion
            Cuadros(g)
            ' The first ghost eaten gives 200 and the second 400, on top of the expected base of
            ' -1.
            Assert.Equal(-1 + 200 + 400, Campo(g, "Puntos"))
            Assert.Equal(1, Campo(g, "ImgPF"))
            ' An eaten ghost goes back to its start, PosG(1), and stands still with an X speed of
            ' 0.
            Assert.Equal(Campo(g, "PosG")(1), GhostM(1).Posicion)
            Assert.Equal(0F, GhostM(1).Velocidad.X)
            ' A second later the eaten ones come back to normal, the others stay blue.
            Cuadros(g, 61)
            ' 61 frames later TempoP reads -1 and the eaten ghost has speed 2 and a normal row (4
            ' to 7), while ghost 0 is still blue.
            Assert.Equal(-1, Campo(g, "TempoP"))
            Assert.Equal(2.0F, GhostM(1).Velocidad.X)
            Assert.InRange(Ghost(1).Fila, 4, 7)
            Assert.Equal(16, Ghost(0).Fila)
            ' LapsusPG at 6.99 plus one 1/60 s frame goes past 7; it then reads -1 and ghost 0 is
            ' back on rows 0 to 3.
            Poner(g, "LapsusPG", 6.99F)
            Cuadros(g)
            Assert.Equal(-1.0F, Campo(g, "LapsusPG"))
            Assert.InRange(Ghost(0).Fila, 0, 3)
        End Using
    End Sub

    <Fact>
    Public Sub Un_fantasma_quita_una_vida_y_reinicia_el_nivel_y_sin_vidas_es_GAME_OVER()
        Using g As Game1 = Nuevo()
            Jugando(g)
            ' Emptying tile (2, 2) and setting a score of 30 show what a lost life keeps: the tile
            ' holds a big dot (2) again and the score stays at 30.
            MapaTiles.Mapa(2, 2) = 0
            Campo(g, "PlayerM").Score = 30
            Campo(g, "GhostM")(0).Posicion = Campo(g, "PlayerM").Posicion
            ' A ghost on the player sets SWVida. After 40 more frames the level restarts with one
            ' life fewer, in READY, and with the player at PosP.
            Cuadros(g)
            Assert.True(Campo(g, "SWVida"))
            Cuadros(g, 40)
            Assert.False(Campo(g, "SWVida"))
            Assert.Equal(2, Campo(g, "Vidas"))
            Assert.Equal(30, Campo(g, "PlayerM").Score)
            Assert.False(Campo(g, "OK"))
            Assert.Equal(Campo(g, "PosP"), Campo(g, "PlayerM").Posicion)
            Assert.Equal(2, MapaTiles.Mapa(2, 2))
            ' With one life left, the same collision ends after 41 frames with zero lives and OnGV
            ' set.
            Poner(g, "Vidas", 1)
            Poner(g, "OK", True)
            Campo(g, "GhostM")(0).Posicion = Campo(g, "PlayerM").Posicion
            Cuadros(g, 41)
            Assert.Equal(0, Campo(g, "Vidas"))
            Assert.True(Campo(g, "OnGV"))
        End Using
    End Sub

    <Fact>
    Public Sub La_fruta_sale_una_vez_y_da_su_bonus()
        Using g As Game1 = Nuevo()
            Jugando(g, 3)
            ' On level 3, one frame with Tiempo equal to TiFruta is expected to add the 200 bonus,
            ' clear SWF and set ONFruta.
            Poner(g, "Tiempo", CSng(Campo(g, "TiFruta")))
            Cuadros(g)
            Assert.Equal(-1 + 200, Campo(g, "Puntos"))
            Assert.False(Campo(g, "SWF"))
            Assert.True(Campo(g, "ONFruta"))
            ' Repeating it adds nothing, because the fruit comes out only once.
            Poner(g, "Tiempo", CSng(Campo(g, "TiFruta")))
            Cuadros(g)
            Assert.Equal(-1 + 200, Campo(g, "Puntos"))
        End Using
    End Sub

    <Fact>
    Public Sub Pasado_un_minuto_los_fantasmas_aceleran_una_sola_vez()
        Using g As Game1 = Nuevo()
            Jugando(g)
            Dim Rojo As Mover = Campo(g, "GhostM")(0)
            ' 59.99 s plus one frame passes the minute, and the red ghost's X speed reads 2.
            Poner(g, "Tiempo", 59.99F)
            Cuadros(g)
            Assert.Equal(2.0F, Rojo.Velocidad.X)
            ' A speed forced to 1 stays at 1 over five frames, so the speed-up is not applied
            ' again.
            Rojo.Velocidad = New Vector2(1, 1)
            Cuadros(g, 5)
            Assert.Equal(1.0F, Rojo.Velocidad.X)
        End Using
    End Sub

    <Fact>
    Public Sub Un_nivel_limpio_parpadea_y_carga_el_siguiente_con_su_ancho_y_la_camara_lo_sigue()
        Using g As Game1 = Nuevo()
            Jugando(g, 3)
            ' Setting every floor, dot and big dot tile (0 to 2) to 0 leaves the level clear.
            For y As Integer = 0 To 19
                For x As Integer = 0 To 29
                    If MapaTiles.Mapa(y, x) <= 2 Then MapaTiles.Mapa(y, x) = 0
                Next
            Next
            Cuadros(g)
            Assert.True(Campo(g, "GoNivel"))
            ' 15 frames into the flashing, PPo reads false. After 165 more, level 4 is loaded with
            ' 36 columns and four ghosts.
            Cuadros(g, 15)
            Assert.False(Campo(g, "PPo"))
            Cuadros(g, 165)
            Assert.Equal(4, Campo(g, "Nivel"))
            Assert.False(Campo(g, "GoNivel"))
            Assert.Equal(36, MapaTiles.Mapa.GetLength(1))
            Assert.Equal(4, Campo(g, "GhostM").Length)
            Poner(g, "MenuP", True)
            ' Camera trace: with the field 1152 wide (36 x 32), X = Clamp(1088 + 16 - 480, 0, 1152
            ' - 960) = Clamp(624, 0, 192) = 192, so M41 is -192.
            Campo(g, "PlayerM").Posicion = New Vector2(1088, 384)
            Cuadros(g)
            Assert.Equal(-192.0F, CType(Campo(g, "camara"), Camara2D).Viewmatrix.M41)
        End Using
    End Sub
End Class
