''' <summary>
''' Unit tests of Mover on small hand-built maps, with no window: eating dots, stopping at walls,
''' crossing the tunnel, and a ghost turning without entering walls. Each test replaces
''' MapaTiles.Mapa, which Mover reads.
''' </summary>
Public Class MoverPruebas
    ' Row 2 is open between walls: 0, dot, big dot, 0; column 0 and 5 are the tunnel's void.
    Private Shared Function Jugador(Columna As Integer) As Mover
        ' The player is placed on row 2 (y 64) at the given column, in pixels Columna x 32.
        MapaTiles.Mapa = New Integer(,) {{6, 6, 6, 6, 6, 6}, {6, 6, 6, 6, 6, 6}, {5, 0, 1, 2, 0, 5}, {6, 6, 6, 6, 6, 6}}
        Dim m As New Mover
        m.Load(32, New Vector2(Columna * 32, 64), 4, 4, 960, 640, 128, 2, 1)
        Return m
    End Function

    ' Eight frames at speed 4 are one tile.
    Private Shared Sub Pulsar(m As Mover, Tecla As Keys)
        ' Each frame passes a keyboard state with only that key down.
        For i As Integer = 1 To 8
            m.Update(New GameTime(), New KeyboardState(Tecla), Nothing, False)
        Next
    End Sub

    <Fact>
    Public Sub Come_un_punto_y_un_punto_grande()
        Dim m As Mover = Jugador(1)
        ' Going right from column 1 reaches x 64 and eats the dot (score 1). The next tile's big
        ' dot adds 20 and sets PG, and both tiles are then 0.
        Pulsar(m, Keys.Right)
        Assert.Equal(New Vector2(64, 64), m.Posicion)
        Assert.Equal(1, m.Score)
        Assert.False(m.PG)
        Pulsar(m, Keys.Right)
        Assert.Equal(21, m.Score)
        Assert.True(m.PG)
        Assert.Equal(0, MapaTiles.Mapa(2, 2) + MapaTiles.Mapa(2, 3))
    End Sub

    <Fact>
    Public Sub Un_muro_lo_para_y_el_tunel_lo_cruza()
        Dim m As Mover = Jugador(1)
        ' Up and Down are blocked by the walls in rows 1 and 3. Left from column 1 passes the void
        ' column 0 and comes out at x 128, and Right from there wraps back to x 32.
        Pulsar(m, Keys.Up)
        Pulsar(m, Keys.Down)
        Assert.Equal(New Vector2(32, 64), m.Posicion)
        Pulsar(m, Keys.Left)
        Assert.Equal(New Vector2(128, 64), m.Posicion)
        Pulsar(m, Keys.Right)
        Assert.Equal(New Vector2(32, 64), m.Posicion)
    End Sub

    <Fact>
    Public Sub Un_fantasma_gira_en_los_muros_sin_entrar()
        ' A ring of floor tiles around a wall block; the ghost starts in the top-left corner at
        ' (32, 32) and runs 600 frames of Update2.
        MapaTiles.Mapa = New Integer(,) {{6, 6, 6, 6, 6, 6}, {6, 0, 0, 0, 0, 6}, {6, 0, 6, 6, 0, 6}, {6, 0, 0, 0, 0, 6}, {6, 6, 6, 6, 6, 6}}
        Dim m As New Mover, SWC, Giro As Boolean, Casillas As New HashSet(Of Vector2)
        m.Load(32, New Vector2(32, 32), 2, 2, 960, 640, 128, 2, 6)
        For i As Integer = 1 To 600
            SWC = False
            m.Update2(New GameTime(), SWC, Vector2.Zero)
            Giro = Giro Or SWC
            ' Both tiles it overlaps are open to chasers.
            Assert.True(MapaTiles.Mapa(Math.Floor(m.Posicion.Y / 32), Math.Floor(m.Posicion.X / 32)) <= 4)
            Assert.True(MapaTiles.Mapa(Math.Ceiling(m.Posicion.Y / 32), Math.Ceiling(m.Posicion.X / 32)) <= 4)
            ' Grid-aligned positions are collected: it must visit at least 6 distinct tiles of the
            ' 10 in the ring and report at least one turn through SWC.
            If m.Posicion.X Mod 32 = 0 And m.Posicion.Y Mod 32 = 0 Then Casillas.Add(m.Posicion)
        Next
        Assert.True(Giro)
        Assert.True(Casillas.Count >= 6)
    End Sub
End Class
