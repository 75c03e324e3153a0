Imports Microsoft.Xna.Framework                                 'PBR
Imports Microsoft.Xna.Framework.Audio                           'P Sonido
''' <summary>
''' One maze actor, either a keyboard player (JU 1 or 2) or a computer chaser driven by Update2. Pos
''' is in pixels, PX and PY are the column and row in Mapa, and Mov holds the direction: 1 right, 2
''' left, 3 down, 4 up.
''' </summary>
Public Class Mover
    Private Size As Integer 'TAMAÑO DEL BLOQUE
    Private Pos, Speed As Vector2                               'Coordenadas/velocidad del jugador y movimiento IA
    Public PX, PY As Single                                     'Posicion Bloques
    ''' <summary>
    ''' True while the actor is sliding into the next tile. New keys and new steps are ignored until
    ''' it has been snapped onto the grid.
    ''' </summary>
    Private SW As Boolean                                       'Detiene el Hueco Blanco
    Private Mov, Width, Height As Integer                       'Mov=posicion obtenida
    Private Modo As Byte = 0                                    'Establece el modo juego 1 vs 1 , L Ai , Ai vs Ai
    Private JU As Byte                                          'recive el valor de quien es el Jugador
    Private Punto As Integer = 0                                'Establece los puntos logrrados
    Private NumA As New Random                                  'Establece un numero randon para la Posicion aleatoria
    Private SWCome As Boolean = False                           'SW de la posicion del Todo
    Private PPX, PPY, PAS As Integer                            'PPX y PPY= Almacenan la posicion de IA y el Player  Pas= ingresa un numero para de borde a borde saver si se siguen moviendo 
    '========================PROPIEDADES=====================
    Public Property Posicion() As Vector2
        Get
            Return Me.Pos
        End Get
        Set(value As Vector2)
            Pos = value
        End Set
    End Property
    Public Property Velocidad() As Vector2
        Get
            Return Speed
        End Get
        Set(value As Vector2)
            Speed = value
        End Set
    End Property
    Public Property Movimiento() As Integer
        Get
            Return Mov
        End Get
        Set(value As Integer)
            Mov = value
        End Set
    End Property
    Public Property Score() As Integer
        Get
            Return Punto
        End Get
        Set(value As Integer)
            Punto = value
        End Set
    End Property
    Public Property PG() As Boolean
        Get
            Return SWCome
        End Get
        Set(value As Boolean)
            SWCome = value
        End Set
    End Property
    'Coloca al actor en su casilla de salida; empieza hacia arriba (los fantasmas salen de su casa)
    Public Sub Load(Size As Integer, Pos As Vector2, VelX As Single, VelY As Single, AnchoP As Integer, AltoP As Integer, PASO As Integer, Modo As Byte, JU As Byte)
        Me.Size = Size
        Me.Pos = Pos
        Speed = New Vector2(VelX, VelY)
        Width = AnchoP
        Height = AltoP
        PAS = PASO
        Me.Modo = Modo
        Me.JU = JU
        PX = Int(Pos.X / Size)
        PY = Int(Pos.Y / Size)
        SW = False
        Mov = 4
    End Sub
    ''' <summary>
    ''' Moves a keyboard player. The arrows drive JU 1 and F, S, D, E drive JU 2. Keys are tested in
    ''' the order right, left, down, up, and a key that sets SW blocks the ones tested after it in
    ''' the same frame.
    ''' </summary>
    Public Sub Update(gameTime As GameTime, TeclaPulsada As Input.KeyboardState, Waka As SoundEffect, Son As Boolean)
        'SW, detecta si el jugador se choca con un muro
        If (TeclaPulsada.IsKeyDown(Input.Keys.Right) And SW = False And JU = 1) Or (TeclaPulsada.IsKeyDown(Input.Keys.F) And SW = False And JU = 2) Then
            Pos.X += Speed.X
            Mov = 1
            If Modo = 2 Then 'reduce peso en los movimientos de Ia si solo es 1 VS 1 MAN
                If (Pos.X Mod Size <> 0) Then
                    ' Rounding up gives the tile being entered. With Size 32, Pos.X 36 gives PX 2,
                    ' and an aligned 64 also gives 2.
                    PX = Int(Pos.X / Size) + 1
                Else
                    PX = Int(Pos.X / Size)
                End If
                ' Cells up to 2 are walkable for players. Going past PAS is let through so the
                ' wrap below can move the player to the left edge.
                If Mapa(PY, PX) <= 2 Or Pos.X > PAS Then 'para el coco si se pone el 1 el fantasma o si se pone el o no lo detecta asi lo recorre de borde a borde
                    SW = True
                Else
                    ' Blocked, so the step is undone. PX minus one gives back the starting tile
                    ' only when the player started aligned on it.
                    Pos.X -= Speed.X
                    PX -= 1
                End If
            End If
        End If
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If (TeclaPulsada.IsKeyDown(Input.Keys.Left) And SW = False And JU = 1) Or (TeclaPulsada.IsKeyDown(Input.Keys.S) And SW = False And JU = 2) Then
            Pos.X -= Speed.X
            Mov = 2
            If Modo = 2 Then
                PX = Int(Pos.X / Size)
                ' Clamps the index so a step left of column 0 cannot read Mapa at -1.
                If PX = -1 Then
                    PX = 0
                End If
                ' Positions under 32 are let through so the wrap below can move the player to the
                ' right edge.
                If Mapa(PY, PX) <= 2 Or Pos.X < Size Then ' se pone Size por que el muro es de un bloque es la inicial 
                    SW = True
                Else
                    Pos.X += Speed.X
                    PX += 1
                End If
            End If
        End If
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        If (TeclaPulsada.IsKeyDown(Input.Keys.Down) And SW = False And JU = 1) Or (TeclaPulsada.IsKeyDown(Input.Keys.D) And SW = False And JU = 2) Then
            Pos.Y += Speed.Y
            Mov = 3
            If Modo = 2 Then
                If (Pos.Y Mod Size <> 0) Then
                    PY = Int(Pos.Y / Size) + 1
                Else
                    PY = Int(Pos.Y / Size)
                End If
                ' 544 is the lowest row (17 × 32). Going past it is let through for the vertical
                ' wrap.
                If Mapa(PY, PX) <= 2 Or Pos.Y > 544 Then
                    SW = True
                Else
                    Pos.Y -= Speed.Y
                    PY -= 1
                End If
            End If
        End If

        If (TeclaPulsada.IsKeyDown(Input.Keys.Up) And SW = False And JU = 1) Or (TeclaPulsada.IsKeyDown(Input.Keys.E) And SW = False And JU = 2) Then
            Pos.Y -= Speed.Y
            Mov = 4
            If Modo = 2 Then
                PY = Int(Pos.Y / Size)
                If PY = -1 Then
                    PY = 0
                End If
                If Mapa(PY, PX) <= 2 Or Pos.Y < Size Then
                    SW = True
                Else
                    Pos.Y += Speed.Y
                    PY += 1
                End If
            End If
        End If
        ' Keeps moving in Mov until the pixel position reaches the target tile, then snaps onto
        ' it. This way a step that does not divide Size cannot drift off the grid.
        If SW = True Then 'detiene la posicion X o Y del hueco blanco cuandoViro
            If Mov = 1 And Pos.X < PX * Size Then
                Pos.X += Speed.X
            ElseIf Mov = 2 And Pos.X > PX * Size Then
                Pos.X -= Speed.X
            ElseIf Mov = 1 Or Mov = 2 Then
                Pos.X = PX * Size
                ' Horizontal wrap: leaving past x 32 reappears at PAS, on column PAS \ 32, and
                ' leaving past PAS reappears on column 1.
                If Pos.X < Size Then
                    Pos.X = PAS
                    PX = PAS \ Size
                End If
                If Pos.X > PAS Then
                    Pos.X = Size
                    PX = 1
                End If
                'SONIDO
                If Mapa(PY, PX) > 0 Then
                    If Son = True Then 'para reproducir el sonido dependiendo de la programacion en el menu
                        Waka.Play()
                    End If
                    If Mapa(PY, PX) = 1 Then
                        Punto += 1
                    End If
                    If Mapa(PY, PX) = 2 Then
                        Punto += 20
                        SWCome = True   'para saber cuando el pac man se come el coco grande
                    End If
                    Mapa(PY, PX) = 0
                End If
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                SW = False
            ElseIf Mov = 3 And Pos.Y < PY * Size Then
                Pos.Y += Speed.Y
            ElseIf Mov = 4 And Pos.Y > PY * Size Then
                Pos.Y -= Speed.Y
            ElseIf Mov = 3 Or Mov = 4 Then
                Pos.Y = PY * Size
                ' Vertical wrap between row 1 (y 32) and row 17 (y 544).
                If Pos.Y < Size Then
                    Pos.Y = 544
                    PY = 17
                End If
                If Pos.Y > 544 Then

                    Pos.Y = Size
                    PY = 1
                End If
                'SONIDO
                If Mapa(PY, PX) > 0 Then
                    If Son = True Then
                        Waka.Play()
                    End If
                    If Mapa(PY, PX) = 1 Then
                        Punto += 1
                    End If
                    If Mapa(PY, PX) = 2 Then
                        Punto += 20
                        SWCome = True
                    End If
                    Mapa(PY, PX) = 0
                    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                End If
                ' Clearing SW lets keys be read again on the next frame.
                SW = False
            End If
        End If

    End Sub
    'SW, detecta si el jugador se choca con un muro
    Public Sub Update2(gameTime As GameTime, ByRef SWC As Boolean, PacMan As Vector2)
        ' Computer chaser step, with PacMan as the target for turns. Cells above 4 are walls for
        ' chasers, so they also pass cells 3 and 4. SWC is only ever set True here, on a wall hit
        ' or a turn, so the caller has to clear it.
        PPX = PacMan.X 'asigna las posiciones obtenidas de PacMan
        PPY = PacMan.Y
        If Mov = 1 And SW = False Then
            Pos.X += Speed.X
            If (Pos.X Mod Size <> 0) Then
                PX = Int(Pos.X / Size) + 1
            Else
                PX = Int(Pos.X / Size)
            End If
            ' Wall ahead: step back to the aligned tile and let IA_MovimientoGhost choose a side
            ' turn or a reversal. Only Mov changes here, and the chaser moves on the next call.
            If Mapa(PY, PX) > 4 Then
                Pos.X -= Speed.X
                PX -= 1
                IA_MovimientoGhost(Mov) 'obtiene la posicion donde hay una pared
                SWC = True 'detecta el choque con una pared
            Else
                SW = True 'detine el hueco

            End If

        ElseIf Mov = 2 And SW = False Then
            Pos.X -= Speed.X
            PX = Int(Pos.X / Size)
            If PX = -1 Then
                PX = 0
            End If
            If Mapa(PY, PX) > 4 Then
                Pos.X += Speed.X
                PX += 1
                IA_MovimientoGhost(Mov)
                SWC = True
            Else
                SW = True
            End If

        ElseIf Mov = 3 And SW = False Then
            Pos.Y += Speed.Y
            If (Pos.Y Mod Size <> 0) Then
                PY = Int(Pos.Y / Size) + 1
            Else
                PY = Int(Pos.Y / Size)
            End If
            If Mapa(PY, PX) > 4 Then
                Pos.Y -= Speed.Y
                PY -= 1
                IA_MovimientoGhost(Mov)
                SWC = True
            Else
                SW = True
            End If

        ElseIf Mov = 4 And SW = False Then
            Pos.Y -= Speed.Y
            PY = Int(Pos.Y / Size)
            If PY = -1 Then
                PY = 0
            End If
            If Mapa(PY, PX) > 4 Then
                Pos.Y += Speed.Y
                PY += 1
                IA_MovimientoGhost(Mov)
                SWC = True
            Else
                SW = True
            End If

        End If
        'Detiene la posicion X o Y dependiendo
        If SW = True Then


            ' Unlike Update, there is no wrap and no eating here. At every aligned tile,
            ' IA_MovimientoGhost2 may turn the chaser.
            If Mov = 1 And Pos.X < PX * Size Then
                Pos.X += Speed.X
            ElseIf Mov = 2 And Pos.X > PX * Size Then
                Pos.X -= Speed.X
            ElseIf Mov = 1 Or Mov = 2 Then
                Pos.X = PX * Size
                SW = False
                If IA_MovimientoGhost2(Mov) = True Then 'si en esta posicion choca y no hay camino entonces gira
                    SWC = True
                End If
            ElseIf Mov = 3 And Pos.Y < PY * Size Then
                Pos.Y += Speed.Y
            ElseIf Mov = 4 And Pos.Y > PY * Size Then
                Pos.Y -= Speed.Y
            ElseIf Mov = 3 Or Mov = 4 Then
                Pos.Y = PY * Size
                ' Disminuye los caculos
                SW = False
                If IA_MovimientoGhost2(Mov) = True Then
                    SWC = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Called on a wall hit. Next(0, 5) gives 0 to 4. Rolls 1 or 2 try down (or right when moving
    ''' vertically), 3 or 4 try up (or left), and 0 tries no side at all. If no side is open, the
    ''' chaser reverses.
    ''' </summary>
    Private Sub IA_MovimientoGhost(V As Integer) 'En estas opciones solo se mueve de acuerdo a los siguientes valores para SALIR DEL MURO
        ' 1,2 Solo podra moverse a la derecha o izquerda
        ' 3,4 Solo podra moverse abajo o arriba
        Dim SeMovio As Boolean = False
        Dim MOOK As Integer = NumA.Next(0, 5)

        If V = 1 Or V = 2 Then
            If MOOK = 1 Or MOOK = 2 Then
                MOVER_ABAJO(SeMovio)
            End If
            If MOOK = 3 Or MOOK = 4 Then
                MOVER_ARRIBA(SeMovio)
            End If
            If SeMovio = True Then Exit Sub
            If V = 1 Then
                Mov = 2
            Else
                Mov = 1
            End If
        ElseIf V = 3 Or V = 4 Then
            If MOOK = 1 Or MOOK = 2 Then
                MOVER_DERECHA(SeMovio)
            End If
            If MOOK = 3 Or MOOK = 4 Then
                MOVER_IZQUIERDA(SeMovio)
            End If
            If SeMovio = True Then Exit Sub
            If V = 3 Then
                Mov = 4
            Else
                Mov = 3
            End If
        End If


    End Sub
    ''' <summary>
    ''' Called at each tile. Next(1, 5) gives 1 to 4. JU 3 and 7 turn toward the target (PPX, PPY),
    ''' JU 4 turns away from it, JU 5, 6 and above 7 turn at random on half the rolls, and other JU
    ''' values never turn. Several probes can succeed; Mov keeps the last one, and the result is
    ''' True if any did.
    ''' </summary>
    Public Function IA_MovimientoGhost2(V As Integer) As Boolean 'Estas opciones son para cuando se detecte el borde de un muro o en una esquina
        ' 1,2 Solo podra moverse a la derecha o izquerda, si la pos X del pacman es la misma que la IA
        ' 3,4 Solo podra moverse abajo o arriba, si la pos Y del pacman es la misma que la IA
        Dim SeMovio As Boolean = False
        Dim MOOK As Integer = NumA.Next(1, 5)
        ' *************************************  El MOK lanza un numero random para que tome una decicion la IA a la hora de buscarlo 
        If (JU = 3 Or JU = 7) And Pos.Y < PPY And (V = 1 Or V = 2) Then MOVER_ABAJO(SeMovio)
        If (JU = 3 Or JU = 7) And Pos.Y > PPY And (V = 1 Or V = 2) Then MOVER_ARRIBA(SeMovio)
        ' These run after the vertical probes, so on rolls 1 and 2 a move toward the target column
        ' overrides a turn up or down.
        If (JU = 3 Or JU = 7) And MOOK = 1 And Pos.X < PPX And (V = 1 Or V = 2) Then MOVER_DERECHA(SeMovio)
        If (JU = 3 Or JU = 7) And MOOK = 2 And Pos.X > PPX And (V = 1 Or V = 2) Then MOVER_IZQUIERDA(SeMovio)
        If (JU = 3 Or JU = 7) And Pos.X < PPX And (V = 3 Or V = 4) Then MOVER_DERECHA(SeMovio)
        If (JU = 3 Or JU = 7) And Pos.X > PPX And (V = 3 Or V = 4) Then MOVER_IZQUIERDA(SeMovio)

        If JU = 4 And Pos.Y < PPY And (V = 1 Or V = 2) Then MOVER_ARRIBA(SeMovio)
        If JU = 4 And Pos.Y > PPY And (V = 1 Or V = 2) Then MOVER_ABAJO(SeMovio)
        If JU = 4 And MOOK = 3 And Pos.X < PPX And (V = 1 Or V = 2) Then MOVER_IZQUIERDA(SeMovio)
        If JU = 4 And MOOK = 4 And Pos.X > PPX And (V = 1 Or V = 2) Then MOVER_DERECHA(SeMovio)
        If JU = 4 And Pos.X < PPX And (V = 3 Or V = 4) Then MOVER_IZQUIERDA(SeMovio)
        If JU = 4 And Pos.X > PPX And (V = 3 Or V = 4) Then MOVER_DERECHA(SeMovio)

        If JU > 4 And JU <> 7 And (V = 1 Or V = 2) Then
            If MOOK = 1 Then MOVER_ABAJO(SeMovio)
            If MOOK = 2 Then MOVER_ARRIBA(SeMovio)
        End If
        If JU > 4 And JU <> 7 And (V = 3 Or V = 4) Then
            If MOOK = 3 Then MOVER_DERECHA(SeMovio)
            If MOOK = 4 Then MOVER_IZQUIERDA(SeMovio)
        End If
        If SeMovio = True Then Return True Else Return False

    End Function
    '==============================================================================
    Private Sub MOVER_ABAJO(ByRef Mok As Boolean)
        ' This is only a probe. It tests the tile below against the chaser limit of 4, sets Mok
        ' and Mov if the tile is open, and then always restores Pos and PY. The PY minus one
        ' restore assumes the chaser was aligned. Mok is only ever set True, so it stays True
        ' across several probes.
        Pos.Y += Speed.Y
        If (Pos.Y Mod Size <> 0) Then
            PY = Int(Pos.Y / Size) + 1
        Else
            PY = Int(Pos.Y / Size)
        End If
        If Mapa(PY, PX) <= 4 Then
            Mok = True
            Mov = 3
        End If
        Pos.Y -= Speed.Y
        PY -= 1
    End Sub
    '==============================================================================
    Private Sub MOVER_ARRIBA(ByRef Mok As Boolean)
        ' Same probe upward. PY plus one restores the row.
        Pos.Y -= Speed.Y
        PY = Int(Pos.Y / Size)
        If PY = -1 Then PY = 0
        If Mapa(PY, PX) <= 4 Then
            Mok = True
            Mov = 4
        End If
        Pos.Y += Speed.Y
        PY += 1
    End Sub
    '==============================================================================
    Private Sub MOVER_DERECHA(ByRef Mok As Boolean)
        ' Same probe to the right. PX minus one restores the column.
        Pos.X += Speed.X
        If (Pos.X Mod Size <> 0) Then
            PX = Int(Pos.X / Size) + 1
        Else
            PX = Int(Pos.X / Size)
        End If
        If Mapa(PY, PX) <= 4 Then
            Mok = True
            Mov = 1
        End If
        Pos.X -= Speed.X
        PX -= 1
    End Sub
    '==============================================================================
    Private Sub MOVER_IZQUIERDA(ByRef Mok As Boolean)
        ' Same probe to the left. PX plus one restores the column.
        Pos.X -= Speed.X
        PX = Int(Pos.X / Size)
        If PX = -1 Then PX = 0
        If Mapa(PY, PX) <= 4 Then
            Mok = True
            Mov = 2
        End If
        Pos.X += Speed.X
        PX += 1
    End Sub
End Class
