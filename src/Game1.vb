' Runs a maze-chase game on the XNA Game loop, with a main menu, an options screen, a ten-entry
' record table kept in ComeCome.dat, and twenty-five levels, the last of which has no chasers.
' Update picks exactly one state per frame through an If/ElseIf chain of flags: menus, name entry,
' game over, level-clear delay, death animation, then play. Draw paints the camera-transformed
' world, then a screen-space HUD and menus on top, and it is also where a cleared level is
' detected. Initialize and LoadContent are called again by hand, in that order, to start every
' level, life and new game, so together they reset all per-level state. Chaser speeds live in
' shared fields set by difficulty and elapsed time, and are copied into each mover.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.Input
Imports System.IO
Imports Microsoft.Xna.Framework.Media
Imports Microsoft.Xna.Framework.Audio

Public Class Game1
    Inherits Microsoft.Xna.Framework.Game
    Private WithEvents graphics As GraphicsDeviceManager
    Private WithEvents spriteBatch As SpriteBatch
    ''' <summary>
    ''' Size is the 32-pixel tile edge used for every grid and collision rectangle. FondoX and
    ''' FondoY give the world size that the camera is clamped to. PPo flips to make walls blink
    ''' while GoNivel marks a cleared level. MenuP starts True, so the game opens on the main menu.
    ''' </summary>
    Private AnchoP, AltoP, FondoX, FondoY As Integer, OK As Boolean, Tiles(53) As Texture2D, Size As Integer = 32, Nivel As Integer = 1, GoNivel As Boolean, PPo As Boolean, MenuP As Boolean = True, ComeCome As Texture2D
    Private btnJugar As Boton, btnOpcion As Boton, btnScore As Boton, btnSalir As Boton, btnCanal As Boton, OnCanal As Boolean
    Private MenuO As Boolean = False, Info As Texture2D, btnVolver As Boton, SFX As Texture2D, SMU As Texture2D, DF(2) As Texture2D, TI(3) As Texture2D
    Private rectMouse, rectSFX, rectSMU As Rectangle, rectDF(2), rectTI(3) As Rectangle
    ''' <summary>
    ''' The record table is four parallel arrays with index 0 as the best score. Slot 9 holds the
    ''' lowest entry, and it is the one a new record overwrites before sorting.
    ''' </summary>
    Private MenuS As Boolean = False, Score As Texture2D, APuntos(9) As Integer, AName(9) As String, ANivel(9) As Byte, AModo(9) As Byte, Name As String, SWName As Boolean = False
    ''' <summary>
    ''' Every shown, compared or saved total is PlayerM.Score + Puntos. Puntos collects fruit and
    ''' chaser points and starts at -1 on a new game.
    ''' </summary>
    Private Player As New Animacion, PlayerM As New Mover, TextP As Texture2D, PosP As Vector2, rectPlayer As Rectangle, Puntos As Integer = -1, Vidas As Integer = 3, IcoVida As Texture2D
    ''' <summary>
    ''' PVI gates player movement: it is False while a level-25 message is shown or after a level is
    ''' cleared. PASO is always FondoX - 64. Nu is the highest chaser index, so each chaser array
    ''' holds Nu + 1 entries.
    ''' </summary>
    Private PVI As Boolean, PASO As Integer, SWVida As Boolean, Nu As Integer
    Private Ghost() As Animacion, GhostM() As Mover, TextG As Texture2D, PosG() As Vector2, rectGhost() As Rectangle
    ''' <summary>
    ''' Gro, Gpn, Gcy and Gna are the current base speeds of chasers 0 to 3. Boss1 and Boss2 are the
    ''' boss speeds. Salud and Salud2 are boss health, which is also the width in pixels of their
    ''' green bars.
    ''' </summary>
    Private PF(5) As Texture2D, PosPF As Vector2, ImgPF As Integer = -1, Gro, Gpn, Gcy, Gna, Boss1, Boss2 As Single, NombreB, NombreB2 As String, BarraR, BarraV As Texture2D, Salud, Salud2 As Integer, SWVerB, SWVerB2 As Boolean
    ''' <summary>
    ''' Demora is -1 when idle; otherwise it counts frames of the level-clear delay. Tiempo counts
    ''' seconds, first of READY and then of play.
    ''' </summary>
    Private Fruta As Texture2D, SWF As Boolean, rectFruta As Rectangle, ONFruta As Boolean, NumT As New Random(), TiFruta As Integer, Tiempo As Single, TiempoPA As Boolean = False, Demora As Integer = -1
    ''' <summary>
    ''' LapsusPG counts seconds of blue mode, and TempoP and TempoF count milliseconds that points
    ''' and fruit values stay on screen. For all three, -1 means off.
    ''' </summary>
    Private LapsusPG As Single = -1, TempoP As Integer = -1, TempoF As Integer = -1, TeclaPul, TeclaAnt As KeyboardState, GAMEO As Texture2D, OnGV As Boolean = False
    ''' <summary>
    ''' Pau is the READY wait in seconds, chosen in options. Dif is the difficulty from 0 to 2 and
    ''' indexes both the speed tables and the DF indicators.
    ''' </summary>
    Private camara As Camara2D, Music As Song, Sonido(8) As SoundEffect, Fuente1, Fuente2, Fuente3, Fuente4 As SpriteFont, Son As Boolean = True, Mus As Boolean = True, Dif As Byte = 1, Pau As Integer = 36000, SWClickJUGAR As Boolean = False
    ''' <summary>
    ''' Ms is the index of the next level-25 message to show. FIN shows the final cover, and finr
    ''' marks a finish without a new record.
    ''' </summary>
    Private Mensaje(6) As Texture2D, Ms As Integer = 0, FIN As Boolean = False, finr As Boolean = False
    ''' <summary>
    ''' RatonAnt keeps the previous frame's left-button state, so a click fires only on the frame
    ''' the button goes down.
    ''' </summary>
    Private RatonAnt As ButtonState
    ''' <summary>
    ''' A 960x640 back buffer holds 30x20 tiles of 32 pixels. FondoY stays at 640 on every level,
    ''' while Initialize sets FondoX per level.
    ''' </summary>
    Public Sub New()
        graphics = New GraphicsDeviceManager(Me)
        AnchoP = 960
        AltoP = 640
        FondoY = 640
        graphics.PreferredBackBufferWidth = AnchoP
        graphics.PreferredBackBufferHeight = AltoP
        Content.RootDirectory = "Content"
        Window.Title = "ComeCome   v1.0"
        IsMouseVisible = True
    End Sub
    Protected Overrides Sub Initialize()
        ' Nu is the highest chaser index. Level 5 gives Nu 3, so four chasers 0..3, and level 22
        ' gives Nu 5, so six chasers. Levels 13 and 23 include bosses at indices 4 and 5.
        Select Case Nivel
            Case Is <= 6
                Nu = 3
            Case 7, 8, 9, 13 To 18
                Nu = 4
            Case 10, 11, 12, 19, 20, 25
                Nu = 3
            Case 21 To 24
                Nu = 5
        End Select
        ' ReDim throws away the previous chasers, and the loop below creates fresh Animacion and
        ' Mover objects for every index.
        ReDim Ghost(Nu), GhostM(Nu), PosG(Nu), rectGhost(Nu)
        Demora = -1
        LapsusPG = -1
        TempoP = -1
        TempoF = -1
        OnCanal = True
        Tiempo = 0
        SWClickJUGAR = False
        OK = False
        PVI = True
        ImgPF = -1
        OnGV = False
        SWF = False
        ONFruta = False
        TiempoPA = False
        Name = "pkjdr13i99"
        ' On boss levels 13 and 23, boss health carries over when a life is lost. A boss at 40
        ' stays at 40, and a boss already beaten comes back with 20 because the lines below
        ' replace zero or less.
        If Nivel <> 13 And Nivel <> 23 Then
            Salud = 160
            Salud2 = 160
        End If
        If Salud <= 0 Then Salud = 20
        If Salud2 <= 0 Then Salud2 = 20
        SWVerB = True
        SWVerB2 = True
        PPo = False
        Ms = 0
        FIN = False
        finr = False
        ' This is the same speed table as VELOCIDADES_GHOST. LoadContent calls that method, and so
        ' does pressing JUGAR, so the values chosen there are the ones play starts with.
        If Dif = 0 Then
            Gro = 1.5
            Gpn = 1.8
            Gcy = 1.3
            Gna = 1.2
            Boss1 = 1.2
            Boss2 = 1.3
        End If
        If Dif = 1 Then
            Gro = 1.7
            Gpn = 2.0
            Gcy = 1.5
            Gna = 1.3
            Boss1 = 1.4
            Boss2 = 1.5
        End If
        If Dif = 2 Then
            Gro = 2.0
            Gpn = 2.2
            Gcy = 1.8
            Gna = 1.6
            Boss1 = 1.6
            Boss2 = 1.7
        End If
        For i As Integer = 0 To Nu
            Ghost(i) = New Animacion
            GhostM(i) = New Mover
        Next
        ' On the first run the default table is written to disk. Otherwise the saved table is
        ' read, and Leer_Binario falls back to the defaults if reading fails.
        If Not File.Exists("ComeCome.dat") Then
            APuntos = New Integer() {10000, 9000, 8000, 7000, 6000, 5000, 4000, 3000, 2000, 1000}
            AName = New String() {".....", ".....", ".....", ".....", ".....", ".....", ".....", ".....", ".....", "....."}
            ANivel = New Byte() {10, 9, 8, 7, 6, 5, 4, 3, 2, 1}
            AModo = New Byte() {2, 1, 1, 1, 1, 1, 1, 1, 1, 0}
            Crear_Binario()
        Else
            Leer_Binario()
        End If
        ' World width and PASO follow the level. Levels 1-3, 10-12, 19 and 20 give 960/896, level
        ' 5 gives 1152/1088, levels 13 and 21-24 give 1280/1216, and level 25 gives 1920/1856.
        If (Nivel < 4 Or (Nivel >= 10 And Nivel < 13) Or Nivel = 19 Or Nivel = 20) Then
            FondoX = 960
            PASO = 896
        End If
        If Nivel = 13 Or (Nivel >= 21 And Nivel < 25) Then
            FondoX = 1280
            PASO = 1216
        End If
        If (Nivel >= 4 And Nivel < 10) Or (Nivel >= 14 And Nivel < 19) Then
            FondoX = 1152
            PASO = 1088
        End If
        If Nivel = 25 Then
            FondoX = 1920
            PASO = 1856
        End If
        ' The camera is built with the screen size. Update feeds it the player position and the
        ' world size each frame.
        camara = New Camara2D(AnchoP, AltoP)
        MyBase.Initialize()
    End Sub
    ''' <summary>
    ''' Runs after every Initialize (twice from REINICIO); Content returns what it already loaded.
    ''' </summary>
    Protected Overrides Sub LoadContent()
        ' These X positions match where Draw places the difficulty and READY-time indicators, so
        ' the click rectangles line up with the images.
        Dim XDF() As Integer = {580, 723, 851}, XTI() As Integer = {105, 227, 358, 503}
        ' The sprite batch is created only on the first load, because LoadContent runs again for
        ' every level, life and restart.
        If spriteBatch Is Nothing Then spriteBatch = New SpriteBatch(GraphicsDevice)
        For i As Integer = 0 To 7
            Tiles(i) = Content.Load(Of Texture2D)("Img\Bloque" & i)
        Next
        For i As Integer = 0 To 5
            PF(i) = Content.Load(Of Texture2D)("Img\Puntos" & i)
            Sonido(i) = Content.Load(Of SoundEffect)("Son\Efecto" & i)
        Next
        For i As Integer = 0 To 6
            Mensaje(i) = Content.Load(Of Texture2D)("Img\Mensaje" & i)
        Next
        ComeCome = Content.Load(Of Texture2D)("Img\ComeCome")
        Info = Content.Load(Of Texture2D)("Img\Info")
        Score = Content.Load(Of Texture2D)("Img\Score")
        TextP = Content.Load(Of Texture2D)("Img\Jugador")
        TextG = Content.Load(Of Texture2D)("Img\Fantasmas")
        IcoVida = Content.Load(Of Texture2D)("Img\Vida")
        Fruta = Content.Load(Of Texture2D)("Img\Fruta")
        BarraR = Content.Load(Of Texture2D)("Img\BarraR")
        BarraV = Content.Load(Of Texture2D)("Img\BarraV")
        GAMEO = Content.Load(Of Texture2D)("Img\JuegoTerminado")
        Fuente1 = Content.Load(Of SpriteFont)("Fuentes\Normal")
        Fuente2 = Content.Load(Of SpriteFont)("Fuentes\Grande")
        Fuente3 = Fuente1
        btnJugar = New Boton(Content.Load(Of Texture2D)("Img\BotonJugar"), New Vector2(380, 230))
        btnOpcion = New Boton(Content.Load(Of Texture2D)("Img\BotonOpciones"), New Vector2(380, 300))
        btnScore = New Boton(Content.Load(Of Texture2D)("Img\BotonScore"), New Vector2(380, 370))
        btnSalir = New Boton(Content.Load(Of Texture2D)("Img\BotonSalir"), New Vector2(380, 440))
        btnCanal = New Boton(Content.Load(Of Texture2D)("Img\BotonCanal"), New Vector2(380, 510))
        btnVolver = New Boton(Content.Load(Of Texture2D)("Img\BotonVolver"), New Vector2(740, 570))
        ' Opciones: los rectangulos de clic son donde Draw pone cada indicador
        SFX = Content.Load(Of Texture2D)(If(Son, "Img\On", "Img\Off"))
        SMU = Content.Load(Of Texture2D)(If(Mus, "Img\On", "Img\Off"))
        ' The indicator textures must be loaded before the rectangles below read their Width and
        ' Height.
        DIFICULTAD_JUEGO()
        INICIO_READY()
        rectSFX = New Rectangle(140, 491, SFX.Width, SFX.Height)
        rectSMU = New Rectangle(394, 491, SMU.Width, SMU.Height)
        For i As Integer = 0 To 2
            rectDF(i) = New Rectangle(XDF(i), 491, DF(i).Width, DF(i).Height)
        Next
        For i As Integer = 0 To 3
            rectTI(i) = New Rectangle(XTI(i), 596, TI(i).Width, TI(i).Height)
        Next
        ' Nivel: mapa, musica, salida del jugador y casa de los fantasmas en el centro del campo
        MapaTiles.CARGAR_MAPA(FondoX)
        Music = Content.Load(Of Song)("Son\Musica1")
        ' The fruit later appears on the player's start square. On a 960-wide level that is (480,
        ' 384).
        If Nivel = 25 Then PosP = New Vector2(64, 288) Else PosP = New Vector2(FondoX \ 2, 384)
        rectFruta = New Rectangle(PosP.X, PosP.Y, Size, Size)
        ' Random.Next excludes its upper bound, so the fruit appears somewhere from 10 to 30
        ' seconds into play.
        TiFruta = NumT.Next(10, 31)
        ' Chasers sit four to a row, 32 pixels apart, centred on the field. With FondoX 960: i=0
        ' is at (416, 288), i=3 at (512, 288), i=4 at (416, 256) and i=5 at (448, 256).
        For i As Integer = 0 To Nu
            PosG(i) = New Vector2(FondoX \ 2 - 64 + (i Mod 4) * Size, 288 - (i \ 4) * Size)
        Next
        PlayerM.Load(Size, PosP, 2, 2, AnchoP, AltoP, PASO, 2, 1)
        ' The player's animation row is Movimiento - 1, and JUEGO reloads the row whenever the
        ' direction changes.
        Player.Load(TextP, PosP, 32, 32, PlayerM.Movimiento - 1, 4, 72, False, 1.0F, True)
        ' Movers are first loaded at their home squares with the current speeds.
        ' FANTASMAS_NORMAL(1) then gives each chaser its normal colour row.
        VELOCIDADES_GHOST()
        FANTASMAS_NORMAL(1)
        NombreB = "EL GRANDE"
        NombreB2 = "LA SOMBRA"
    End Sub
    Protected Overrides Sub UnloadContent()

    End Sub
    Protected Overrides Sub Update(gameTime As GameTime)
        Dim Raton As MouseState = Mouse.GetState(), Click, Enter As Boolean
        TeclaAnt = TeclaPul
        TeclaPul = Keyboard.GetState()
        ' Enter counts only on the frame it goes from up to down, so holding the key does not act
        ' again.
        Enter = TeclaPul.IsKeyDown(Keys.Enter) And TeclaAnt.IsKeyUp(Keys.Enter)
        ' Un clic es el boton izquierdo que baja en este cuadro
        Click = Raton.LeftButton = ButtonState.Pressed And RatonAnt = ButtonState.Released
        RatonAnt = Raton.LeftButton
        rectMouse = New Rectangle(Raton.X, Raton.Y, 1, 1)
        ' Only one branch runs per frame, and earlier flags win. A menu, name entry or game-over
        ' screen stops all play logic.
        If MenuP Then
            ' Speeds are reloaded here because the difficulty may have changed in options after
            ' Initialize ran.
            If Click And btnJugar.Rectangulo.Intersects(rectMouse) Then
                ' La dificultad elegida en opciones llega a los fantasmas
                MenuP = False
                VELOCIDADES_GHOST()
                FANTASMAS_NORMAL(1)
            ElseIf Click And btnOpcion.Rectangulo.Intersects(rectMouse) Then
                MenuP = False
                MenuO = True
            ElseIf Click And btnScore.Rectangulo.Intersects(rectMouse) Then
                MenuP = False
                MenuS = True
            ElseIf Click And btnSalir.Rectangulo.Intersects(rectMouse) Then
                Me.Exit()
            ElseIf Click And btnCanal.Rectangulo.Intersects(rectMouse) And OnCanal Then
                OnCanal = False
                Process.Start(New ProcessStartInfo(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Canal.txt")).Trim()) With {.UseShellExecute = True})
            End If
        ElseIf MenuO Then
            If Click And rectSFX.Intersects(rectMouse) Then
                Son = Not Son
                ' Toggling sound swaps the indicator texture between On and Off, and Draw shows
                ' that texture at the same spot as rectSFX.
                SFX = Content.Load(Of Texture2D)(If(Son, "Img\On", "Img\Off"))
            End If
            If Click And rectSMU.Intersects(rectMouse) Then
                Mus = Not Mus
                SMU = Content.Load(Of Texture2D)(If(Mus, "Img\On", "Img\Off"))
            End If
            For i As Integer = 0 To 2
                If Click And rectDF(i).Intersects(rectMouse) Then
                    Dif = i
                    DIFICULTAD_JUEGO()
                End If
            Next
            For i As Integer = 0 To 3
                If Click And rectTI(i).Intersects(rectMouse) Then
                    ' The four boxes map to 5, 7, 11 or 36000 seconds of READY. 36000 seconds is
                    ' ten hours, so in practice only Enter ends READY.
                    Pau = {5, 7, 11, 36000}(i)
                    INICIO_READY()
                End If
            Next
            If Click And btnVolver.Rectangulo.Intersects(rectMouse) Then
                MenuO = False
                MenuP = True
            End If
        ElseIf MenuS Then
            If Click And btnVolver.Rectangulo.Intersects(rectMouse) Then
                MenuS = False
                MenuP = True
            End If
        ElseIf SWName Then
            ' InputBox blocks the game loop. If the name fails validation, SWName stays set and
            ' the box opens again next frame.
            Name = InputBox("Nuevo record. Escribe tu nombre:", "ComeCome")
            If Not ValidoName(Name) Then
                MsgBox("Nombre no valido: solo letras, numeros, espacio y . - + * : _", MsgBoxStyle.Exclamation, "ComeCome")
            Else
                ' The record is saved before REINICIO, and the record table is shown afterwards
                ' instead of the main menu.
                Nombre_Score(Name)
                SWName = False
                REINICIO()
                MenuS = True
            End If
        ElseIf OnGV Or finr Then
            ' Only a game over asks for a name here. A finish on level 25 with a record is routed
            ' to name entry directly from Draw. The score must beat slot 9 strictly, so a tie is
            ' not entered.
            If Enter And OnGV And PlayerM.Score + Puntos > APuntos(9) Then
                SWName = True
            ElseIf Enter Then
                REINICIO()
                MenuP = True
            End If
        ElseIf Demora >= 0 Then
            ' Nivel superado: los muros parpadean tres segundos y empieza el siguiente
            Demora += 1
            ' At the usual 60 frames a second, 180 frames is about three seconds. Flipping every
            ' 15 frames gives 12 flips, which Draw shows as blinking walls.
            If Demora Mod 15 = 0 Then PPo = Not PPo
            If Demora = 180 Then
                ' Initialize does not touch Vidas or Puntos, so they carry over to the next level.
                Nivel += 1
                GoNivel = False
                Initialize()
                LoadContent()
            End If
        ElseIf SWVida Then
            ' La fila de muerte se ve una vez y luego se pierde la vida
            Player.Update(gameTime)
            ' When the death row stops being active, a life is taken. With lives left, the same
            ' level restarts; at zero, the game-over image shows and the music stops.
            If Not Player.Activo Then
                SWVida = False
                Vidas -= 1
                If Vidas > 0 Then
                    Initialize()
                    LoadContent()
                Else
                    OnGV = True
                    PlaySongs.StopMusic()
                End If
            End If
        Else
            ' Music starts on the first play frame after each Initialize, because Initialize
            ' clears SWClickJUGAR.
            If Not SWClickJUGAR Then
                SWClickJUGAR = True
                If Mus Then PlaySongs.PlayMusic(Music, True)
            End If
            ' Level 25 skips READY and goes straight to play.
            If OK Or Nivel = 25 Then
                JUEGO(gameTime)
            Else
                ' READY! hasta Pau segundos o Enter
                Tiempo += gameTime.ElapsedGameTime.TotalSeconds
                If Tiempo >= Pau Or Enter Then
                    OK = True
                    ' Tiempo is reset, so the fruit timer and the speed-ups in JUEGO count from
                    ' the end of READY.
                    Tiempo = 0
                End If
            End If
            ' On level 25, Enter closes the message Draw has shown (which set PVI False) and moves
            ' Ms on, so the next message appears when the player reaches its spot.
            If Nivel = 25 And Enter And Not PVI And Not FIN Then
                Ms += 1
                PVI = True
            End If
        End If
        ' The camera follows the player every frame, including while menus are open, so the world
        ' behind them stays framed.
        camara.Update(PlayerM.Posicion, FondoX, FondoY)
        MyBase.Update(gameTime)
    End Sub
    ''' <summary>
    ''' One frame of play: the player, the big dot and point timers, the fruit, the speed-ups and the
    ''' chasers with their touches.
    ''' </summary>
    Private Sub JUEGO(gameTime As GameTime)
        ' Antes keeps the clock from before this frame, so the speed-up checks below fire only on
        ' the frame that crosses each minute mark.
        Dim SWC As Boolean, Antes As Single = Tiempo
        Tiempo += gameTime.ElapsedGameTime.TotalSeconds
        If PVI Then PlayerM.Update(gameTime, TeclaPul, Sonido(0), Son)
        ' The row is reloaded only when the direction has changed. Reloading every frame would
        ' restart the animation.
        If Player.Fila <> PlayerM.Movimiento - 1 Then Player.Load(TextP, PlayerM.Posicion, 32, 32, PlayerM.Movimiento - 1, 4, 72, False, 1.0F, True)
        Player.Posicion = PlayerM.Posicion
        Player.Update(gameTime)
        rectPlayer = New Rectangle(PlayerM.Posicion.X, PlayerM.Posicion.Y, Size, Size)
        ' PG is set by PlayerM when a big dot is eaten. FANTASMAS_AZUL clears it, so blue mode
        ' starts once per dot.
        If PlayerM.PG Then
            FANTASMAS_AZUL()
            If Son Then Sonido(1).Play()
        End If
        ' Blue mode lasts 7 seconds from its last start, after which every chaser returns to
        ' normal speed and rows.
        If LapsusPG >= 0 Then
            LapsusPG += gameTime.ElapsedGameTime.TotalSeconds
            If LapsusPG >= 7 Then
                LapsusPG = -1
                FANTASMAS_NORMAL(1)
            End If
        End If
        ' The points picture stays for one second. Then FANTASMAS_NORMAL(2) wakes only the chasers
        ' parked at home with zero speed.
        If TempoP >= 0 Then
            TempoP += gameTime.ElapsedGameTime.TotalMilliseconds
            If TempoP >= 1000 Then
                TempoP = -1
                FANTASMAS_NORMAL(2)
            End If
        End If
        If TempoF >= 0 Then
            TempoF += gameTime.ElapsedGameTime.TotalMilliseconds
            If TempoF >= 1000 Then TempoF = -1
        End If
        ' La fruta sale una vez por nivel, a los TiFruta segundos, y dura 10
        If Not ONFruta And Tiempo >= TiFruta Then
            ONFruta = True
            SWF = True
        End If
        If SWF And Tiempo >= TiFruta + 10 Then SWF = False
        If SWF And rectPlayer.Intersects(rectFruta) Then
            SWF = False
            ' Fruit is worth Nivel * 50 + 50, so on level 4 it gives 250.
            Puntos += (Nivel * 50) + 50
            TempoF = 0
            If Son Then Sonido(4).Play()
        End If
        ' The speed tables step up at 60, 120 and 180 seconds of play. Each step fires once,
        ' because it needs Antes below the mark and Tiempo at or above it.
        For c As Integer = 1 To 3
            If Antes < 60 * c And Tiempo >= 60 * c Then VELOCIDADES_TIEMPOExcesivo(c)
        Next
        For i As Integer = 0 To Nu
            ' Sin fantasmas en el nivel 25; un jefe vencido ya no se mueve ni toca
            If Nivel = 25 Or ((Nivel = 13 Or Nivel = 23) And ((i = 4 And Not SWVerB) Or (i = 5 And Not SWVerB2))) Then Continue For
            SWC = False
            GhostM(i).Update2(gameTime, SWC, PlayerM.Posicion)
            ' Al girar, un fantasma normal mira a su nueva direccion (su fila es Movimiento + d - 1)
            If SWC And Ghost(i).Fila < 16 Then Ghost(i).Load(TextG, GhostM(i).Posicion, 32, 32, Ghost(i).Fila - Ghost(i).Fila Mod 4 + GhostM(i).Movimiento - 1, 4, 72, False, 1.0F, True)
            Ghost(i).Posicion = GhostM(i).Posicion
            Ghost(i).Update(gameTime)
            rectGhost(i) = New Rectangle(GhostM(i).Posicion.X, GhostM(i).Posicion.Y, Size, Size)
            If rectGhost(i).Intersects(rectPlayer) Then
                ' Row 16 is the blue row, so touching a blue chaser eats it. Any other touch
                ' starts the death animation.
                If Ghost(i).Fila = 16 Then
                    FANTASMA_COMIDO(i)
                Else
                    SWVida = True
                    ' The player is loaded with death row 4, which Update plays out while SWVida
                    ' is set. Exit For stops after the first fatal touch in a frame.
                    Player.Load(TextP, PlayerM.Posicion, 32, 32, 4, 4, 150, False, 1.0F, False)
                    If Son Then Sonido(3).Play()
                    Exit For
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' A blue chaser eaten: 200, 400, 800... points, and it waits at home with speed 0 until
    ''' FANTASMAS_NORMAL(2). A boss loses 40 health and is gone at 0.
    ''' </summary>
    Private Sub FANTASMA_COMIDO(i As Integer)
        ' ImgPF climbs once per chaser eaten in one blue spell and stops at 5, giving 200, 400,
        ' 800, 1600, 3200 and then 6400 for every later one. FANTASMAS_AZUL sets it back to -1.
        If ImgPF < 5 Then ImgPF += 1
        Puntos += 200 * 2 ^ ImgPF
        PosPF = GhostM(i).Posicion
        TempoP = 0
        If Son Then Sonido(2).Play()
        ' A boss needs four hits: 160 to 120, 80, 40 and 0. At 0, SWVerB goes False, which hides
        ' its bar and removes it from JUEGO's loop.
        If i = 4 And (Nivel = 13 Or Nivel = 23) Then
            Salud -= 40
            SWVerB = Salud > 0
            Ghost(i).Activo = SWVerB
        End If
        If i = 5 And Nivel = 23 Then
            Salud2 -= 40
            SWVerB2 = Salud2 > 0
            Ghost(i).Activo = SWVerB2
        End If
        GhostM(i).Posicion = PosG(i)
        ' PX and PY are tile coordinates, for example 416 / 32 = 13. With speed zero, the chaser
        ' waits at home until FANTASMAS_NORMAL(2) picks it out by Velocidad.X = 0.
        GhostM(i).PX = PosG(i).X / Size
        GhostM(i).PY = PosG(i).Y / Size
        GhostM(i).Movimiento = 4
        GhostM(i).Velocidad = Vector2.Zero
        Ghost(i).Posicion = PosG(i)
    End Sub
    ''' <summary>
    ''' Draws the world in one camera-transformed batch and then a second, untransformed batch for
    ''' the HUD, menus and end screens. It also sets the flags that start the level-clear delay or
    ''' the ending.
    ''' </summary>
    Protected Overrides Sub Draw(gameTime As GameTime)
        ' Limpio stays True only if no tile with value 1 or 2 is left on the map, and that is the
        ' test for a cleared level.
        Dim Valor, x, y, i, i2 As Integer, PASEOP As Boolean = False, Modo As String = "NORMAL", Limpio As Boolean = True
        If Nivel < 25 Then
            GraphicsDevice.Clear(Color.Black)
        Else
            GraphicsDevice.Clear(New Color(241, 218, 151))
        End If
        spriteBatch.Begin(SpriteSortMode.Immediate, BlendState.AlphaBlend, Nothing, Nothing, Nothing, Nothing, camara.Viewmatrix)
        ' When the player is in the outer ring (X below 32 or beyond PASO, Y below 32 or beyond
        ' 544), it is drawn before the map so tiles cover it. PASEOP then skips the later draw.
        If PlayerM.Posicion.X < Size Or PlayerM.Posicion.X > PASO Or PlayerM.Posicion.Y < Size Or PlayerM.Posicion.Y > 544 Then
            Player.Draw(spriteBatch, Color.White)
            PASEOP = True
        End If
        For y = 0 To MapaTiles.Mapa.GetLength(0) - 1
            For x = 0 To MapaTiles.Mapa.GetLength(1) - 1
                Valor = MapaTiles.Mapa(y, x)
                ' During the clear delay, when PPo is on, every tile value above 3 except 5 is
                ' drawn as tile 7. Flipping PPo makes these walls blink.
                If PPo And GoNivel Then
                    If Valor <= 3 Or Valor = 5 Then
                        spriteBatch.Draw(Tiles(Valor), New Rectangle(x * Size, y * Size, Size, Size), Color.White)
                    Else
                        spriteBatch.Draw(Tiles(7), New Rectangle(x * Size, y * Size, Size, Size), Color.White)
                    End If
                Else
                    spriteBatch.Draw(Tiles(Valor), New Rectangle(x * Size, y * Size, Size, Size), Color.White)
                End If
                If Valor = 1 Or Valor = 2 Then Limpio = False
            Next
        Next
        If SWF Then spriteBatch.Draw(Fruta, PosP, Color.White)
        If Nivel <> 25 Then
            For i = 0 To Nu
                Ghost(i).Draw(spriteBatch, Color.White)
            Next
        Else
            ' On level 25, each message appears once the player passes its spot and Ms matches.
            ' Setting PVI False freezes the player until Enter moves Ms on in Update.
            spriteBatch.Draw(Content.Load(Of Texture2D)("Img\CasitaPacMan"), New Vector2(1696, 32), Color.White)
            If PlayerM.Posicion.X >= 160 And Ms = 0 Then
                spriteBatch.Draw(Mensaje(0), New Vector2(192, 128), Color.White)
                PVI = False
            End If
            If PlayerM.Posicion.X >= 256 And Ms = 1 Then
                spriteBatch.Draw(Mensaje(1), New Vector2(288, 128), Color.White)
                PVI = False
            End If
            If PlayerM.Posicion.X >= 352 And Ms = 2 Then
                spriteBatch.Draw(Mensaje(2), New Vector2(384, 128), Color.White)
                PVI = False
            End If
            If PlayerM.Posicion.Y <= 160 And Ms = 3 Then
                spriteBatch.Draw(Mensaje(3), New Vector2(384, 96), Color.White)
                PVI = False
            End If
            If PlayerM.Posicion.X >= 896 And Ms = 4 Then
                spriteBatch.Draw(Mensaje(4), New Vector2(928, PlayerM.Posicion.Y - 64), Color.White)
                PVI = False
            End If
            If PlayerM.Posicion.X >= 1248 And Ms = 5 Then
                spriteBatch.Draw(Mensaje(5), New Vector2(1275, 148), Color.White)
                PVI = False
            End If
            If PlayerM.Posicion.X >= 1568 And Ms = 6 Then
                spriteBatch.Draw(Mensaje(6), New Vector2(1600, 148), Color.White)
                PVI = False
            End If
        End If
        If Not PASEOP Then Player.Draw(spriteBatch, Color.White)
        ' The points picture shows at the eaten chaser's spot while TempoP runs. PF(ImgPF) matches
        ' the value just added.
        If Not TempoP = -1 And Not ImgPF = -1 Then spriteBatch.Draw(PF(ImgPF), PosPF, Color.White)
        If Not TempoF = -1 Then spriteBatch.DrawString(Fuente3, (((Nivel * 50) + 50).ToString), New Vector2(PosP.X, PosP.Y + 5), Color.Red)
        spriteBatch.End()
        ' Begin with no matrix draws in screen pixels, so the HUD stays fixed while the camera
        ' scrolls.
        spriteBatch.Begin()
        spriteBatch.DrawString(Fuente1, "Puntos: " & Format$(PlayerM.Score + Puntos, "000000"), New Vector2(15, 610), Color.Yellow)
        ' One life icon is drawn per remaining life, starting at x = 412 and stepping 32 pixels.
        For i2 = 1 To Vidas
            spriteBatch.Draw(IcoVida, New Vector2(380 + (i2 * 32), 610), Color.White)
        Next
        spriteBatch.DrawString(Fuente1, "Vidas ", New Vector2(350, 610), Color.Red)
        spriteBatch.DrawString(Fuente1, "Nivel " & Format$(Nivel, "00"), New Vector2(800, 610), Color.White)
        If (Nivel = 13 Or Nivel = 23) And SWVerB Then
            spriteBatch.DrawString(Fuente1, NombreB, New Vector2(15, 580), Color.DarkCyan)
            spriteBatch.Draw(BarraR, New Vector2(167, 591), Color.White)
            ' BarraV is drawn Salud pixels wide over the full red bar, so 80 health fills half of
            ' a 160-wide bar.
            spriteBatch.Draw(BarraV, New Rectangle(167, 591, Salud, BarraV.Height), Color.White)
        End If
        If Nivel = 23 And SWVerB2 Then
            spriteBatch.DrawString(Fuente1, NombreB2, New Vector2(350, 580), Color.DarkCyan)
            spriteBatch.Draw(BarraR, New Vector2(483, 591), Color.White)
            spriteBatch.Draw(BarraV, New Rectangle(483, 591, Salud2, BarraV.Height), Color.White)
        End If
        spriteBatch.Draw(Fruta, New Vector2(910, 605), Color.White)
        If OK = False And Nivel <> 25 Then
            spriteBatch.DrawString(Fuente2, "READY!", New Vector2(425, 320), Color.Yellow)
        End If
        If OnGV Then spriteBatch.Draw(GAMEO, New Vector2(330, 240), Color.White)
        ' Menus are drawn after the world and HUD, so they cover the level behind them.
        If MenuP = True Then
            spriteBatch.Draw(Me.ComeCome, New Vector2(10, 5), Color.White)
            btnJugar.Draw(spriteBatch)
            btnOpcion.Draw(spriteBatch)
            btnScore.Draw(spriteBatch)
            btnSalir.Draw(spriteBatch)
            btnCanal.Draw(spriteBatch)
        End If
        If MenuO = True Then
            spriteBatch.Draw(Info, New Vector2(10, 5), Color.White)
            spriteBatch.Draw(SFX, New Vector2(140, 491), Color.White)
            spriteBatch.Draw(SMU, New Vector2(394, 491), Color.White)
            spriteBatch.Draw(DF(0), New Vector2(580, 491), Color.White)
            spriteBatch.Draw(DF(1), New Vector2(723, 491), Color.White)
            spriteBatch.Draw(DF(2), New Vector2(851, 491), Color.White)
            spriteBatch.Draw(TI(0), New Vector2(105, 596), Color.White)
            spriteBatch.Draw(TI(1), New Vector2(227, 596), Color.White)
            spriteBatch.Draw(TI(2), New Vector2(358, 596), Color.White)
            spriteBatch.Draw(TI(3), New Vector2(503, 596), Color.White)
            btnVolver.Draw(spriteBatch)
        End If
        If MenuS = True Then
            spriteBatch.Draw(Score, New Vector2(10, 5), Color.White)
            btnVolver.Draw(spriteBatch)
            For i = 0 To 9
                ' Rows are 33 pixels apart from y = 211. Score, level and mode are joined with
                ' fixed padding into one string per row.
                spriteBatch.DrawString(Fuente1, AName(i), New Vector2(195, 211 + (i * 33)), Color.Black)
                If AModo(i) = 0 Then Modo = "FACIL"
                If AModo(i) = 1 Then Modo = "NORMAL"
                If AModo(i) = 2 Then Modo = "DIFICIL"
                spriteBatch.DrawString(Fuente1, Format$(APuntos(i), "000000") & Space(13) & Format$(ANivel(i), "00") & Space(9) & Modo, New Vector2(482, 211 + (i * 33)), Color.Black)
            Next
        End If
        ' GoNivel makes this fire once per level. Demora = 0 starts the three-second count in
        ' Update, and PVI False stops the player meanwhile.
        If Limpio = True And GoNivel = False And Nivel <> 25 Then
            If Son Then Sonido(5).Play()
            GoNivel = True
            PVI = False
            Demora = 0
            PPo = True
        End If
        ' Clearing level 25 switches the music and then goes either to name entry (a record) or to
        ' finr, whose Enter starts a new game.
        If Limpio = True And GoNivel = False And Nivel = 25 Then
            PlaySongs.StopMusic()
            Music = Content.Load(Of Song)("Son\Musica11")
            If Mus Then PlaySongs.PlayMusic(Music, True)
            GoNivel = True
            PVI = False
            If PlayerM.Score + Puntos > APuntos(9) Then
                SWName = True
            Else
                finr = True
            End If
            FIN = True
        End If
        If FIN Then spriteBatch.Draw(Content.Load(Of Texture2D)("Img\PortadaFinal"), New Vector2(10, 5), Color.White)
        spriteBatch.End()
        MyBase.Draw(gameTime)
    End Sub
    ''' <summary>
    ''' Starts a fresh game from level 1 with three lives and the score reset. The caller decides
    ''' which menu to show next.
    ''' </summary>
    Private Sub REINICIO()
        Vidas = 3
        PlayerM.Score = 0
        Puntos = -1
        Nivel = 1
        GoNivel = False
        FIN = False
        OK = False
        PlaySongs.StopMusic()
        Initialize()
        LoadContent()
    End Sub
    ''' <summary>
    ''' Turns every living chaser blue (row 16) at reduced speed: minus 0.5 for most, 0.6 for the
    ''' Gpn chasers and 0.4 for bosses. With Dif 1, chaser 0 drops from 1.7 to 1.2. A beaten boss is
    ''' skipped through Activo.
    ''' </summary>
    Private Sub FANTASMAS_AZUL()
        Dim Activo As Boolean = True
        PlayerM.PG = False
        ImgPF = -1
        For i As Integer = 0 To Nu
            If i = 0 Then GhostM(i).Velocidad = New Vector2(Gro - 0.5F, Gro - 0.5F)
            If i = 1 Or (i = 4 And Nivel >= 14 And Nivel <> 23) Then GhostM(i).Velocidad = New Vector2(Gpn - 0.6F, Gpn - 0.6F)
            If i = 2 Then GhostM(i).Velocidad = New Vector2(Gcy - 0.5F, Gcy - 0.5F)
            If i = 3 Or (i = 4 And Nivel < 13) Then GhostM(i).Velocidad = New Vector2(Gna - 0.5F, Gna - 0.5F)
            If i = 4 And (Nivel = 13 Or Nivel = 23) Then
                If Not SWVerB Then Activo = False
                If Activo Then GhostM(i).Velocidad = New Vector2(Boss1 - 0.4F, Boss1 - 0.4F)
            End If
            If i = 5 And Nivel <> 23 Then GhostM(i).Velocidad = New Vector2(Gna - 0.5F, Gna - 0.5F)
            If i = 5 And Nivel = 23 Then
                ' Activo is set True again so that boss 4's state does not decide boss 5's.
                If Not Activo Then Activo = True
                If Not SWVerB2 Then Activo = False
                If Activo Then GhostM(i).Velocidad = New Vector2(Boss2 - 0.4F, Boss2 - 0.4F)
            End If
            If Activo Then Ghost(i).Load(TextG, GhostM(i).Posicion, 32, 32, 16, 4, 72, False, 1.0F, True)
            ' On the last chaser, LapsusPG goes to 0, so a second big dot restarts the full 7
            ' seconds.
            If i = Nu Then LapsusPG = 0
        Next
    End Sub
    ''' <summary>
    ''' Mode 1 restores all chasers, while mode 2 restores only those parked at home with zero
    ''' speed. d picks each chaser's block of four rows: 0, 4, 8 or 12. A chaser with d 8 moving
    ''' with Movimiento 3 gets row 10.
    ''' </summary>
    Private Sub FANTASMAS_NORMAL(ByVal Modo As Byte)
        Dim i As Integer, d As Integer
        For i = 0 To Nu
            If Modo = 1 Or (Modo = 2 And GhostM(i).Velocidad.X = 0) Then
                If i = 0 Then
                    GhostM(i).Velocidad = New Vector2(Gro, Gro)
                    d = 0
                End If
                If i = 1 Or (i = 4 And Nivel >= 14 And Nivel <> 23) Then
                    GhostM(i).Velocidad = New Vector2(Gpn, Gpn)
                    d = 4
                End If
                If i = 2 Then
                    GhostM(i).Velocidad = New Vector2(Gcy, Gcy)
                    d = 8
                End If
                If i = 3 Or (i = 4 And Nivel < 13) Then
                    GhostM(i).Velocidad = New Vector2(Gna, Gna)
                    d = 12
                End If
                If i = 5 And Nivel <> 23 Then
                    GhostM(i).Velocidad = New Vector2(Gna, Gna)
                    d = 12
                End If
                If (i < 4) Or (i = 4 And Nivel <> 13 And Nivel <> 23) Or (i = 5 And Nivel <> 23) Then Ghost(i).Load(TextG, GhostM(i).Posicion, 32, 32, GhostM(i).Movimiento + d - 1, 4, 72, False, 1.0F, True)
                ' A living boss always uses row 19 at its own speed, whatever its direction.
                If i = 4 And SWVerB And (Nivel = 13 Or Nivel = 23) Then
                    GhostM(i).Velocidad = New Vector2(Boss1, Boss1)
                    Ghost(i).Load(TextG, GhostM(i).Posicion, 32, 32, 19, 4, 72, False, 1.0F, True)
                ElseIf i = 5 And SWVerB2 And Nivel = 23 Then
                    GhostM(i).Velocidad = New Vector2(Boss2, Boss2)
                    Ghost(i).Load(TextG, GhostM(i).Posicion, 32, 32, 19, 4, 72, False, 1.0F, True)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Exactly one of the three difficulty indicators gets the On texture, matching Dif.
    ''' </summary>
    Private Sub DIFICULTAD_JUEGO()
        If Dif = 0 Then
            DF(0) = Content.Load(Of Texture2D)("Img\On")
            DF(1) = Content.Load(Of Texture2D)("Img\Off")
            DF(2) = Content.Load(Of Texture2D)("Img\Off")
        ElseIf Dif = 1 Then
            DF(0) = Content.Load(Of Texture2D)("Img\Off")
            DF(1) = Content.Load(Of Texture2D)("Img\On")
            DF(2) = Content.Load(Of Texture2D)("Img\Off")
        ElseIf Dif = 2 Then
            DF(0) = Content.Load(Of Texture2D)("Img\Off")
            DF(1) = Content.Load(Of Texture2D)("Img\Off")
            DF(2) = Content.Load(Of Texture2D)("Img\On")
        End If
    End Sub
    ''' <summary>
    ''' Sets base speeds from Dif and reloads every mover at its home square. The last Load argument
    ''' differs per chaser: 3, 5, 4 and 6, or 7 for bosses.
    ''' </summary>
    Private Sub VELOCIDADES_GHOST()
        If Dif = 0 Then
            Gro = 1.5
            Gpn = 1.8
            Gcy = 1.3
            Gna = 1.2
            Boss1 = 1.2
            Boss2 = 1.3
        End If
        If Dif = 1 Then
            Gro = 1.7
            Gpn = 2.0
            Gcy = 1.5
            Gna = 1.3
            Boss1 = 1.4
            Boss2 = 1.5
        End If
        If Dif = 2 Then
            Gro = 2.0
            Gpn = 2.2
            Gcy = 1.8
            Gna = 1.6
            Boss1 = 1.6
            Boss2 = 1.7
        End If
        GhostM(0).Load(Size, PosG(0), Gro, Gro, AnchoP, AltoP, PASO, 2, 3)
        GhostM(1).Load(Size, PosG(1), Gpn, Gpn, AnchoP, AltoP, PASO, 2, 5)
        GhostM(2).Load(Size, PosG(2), Gcy, Gcy, AnchoP, AltoP, PASO, 2, 4)
        GhostM(3).Load(Size, PosG(3), Gna, Gna, AnchoP, AltoP, PASO, 2, 6)
        ' Chaser 4 copies chaser 3's settings before level 13, is the boss on level 13, and copies
        ' chaser 1's settings from level 14 on.
        If Nu = 4 And Nivel < 13 Then GhostM(4).Load(Size, PosG(4), Gna, Gna, AnchoP, AltoP, PASO, 2, 6)
        If Nu = 4 And Nivel = 13 Then GhostM(4).Load(Size, PosG(4), Boss1, Boss1, AnchoP, AltoP, PASO, 2, 7)
        If Nu = 4 And Nivel >= 14 Then GhostM(4).Load(Size, PosG(4), Gpn, Gpn, AnchoP, AltoP, PASO, 2, 5)
        If Nu = 5 And Nivel <> 23 Then
            GhostM(4).Load(Size, PosG(4), Gpn, Gpn, AnchoP, AltoP, PASO, 2, 5)
            GhostM(5).Load(Size, PosG(5), Gna, Gna, AnchoP, AltoP, PASO, 2, 6)
        ElseIf Nu = 5 And Nivel = 23 Then
            GhostM(4).Load(Size, PosG(4), Boss1, Boss1, AnchoP, AltoP, PASO, 2, 7)
            GhostM(5).Load(Size, PosG(5), Boss2, Boss2, AnchoP, AltoP, PASO, 2, 7)
        End If
    End Sub
    ''' <summary>
    ''' Raises base speeds by elapsed play time: Caso 1, 2 and 3 at 60, 120 and 180 seconds. With
    ''' Dif 1 at 120 seconds, Gro becomes 2.2. Boss speeds are not changed.
    ''' </summary>
    Private Sub VELOCIDADES_TIEMPOExcesivo(ByVal Caso As Integer)
        Select Case Caso
            Case 1
                If Dif = 0 Then
                    Gro = 1.7
                    Gpn = 2.0
                    Gcy = 1.5
                    Gna = 1.3
                End If
                If Dif = 1 Then
                    Gro = 2.0
                    Gpn = 2.3
                    Gcy = 1.8
                    Gna = 1.6
                End If
                If Dif = 2 Then
                    Gro = 2.2
                    Gpn = 2.5
                    Gcy = 2.0
                    Gna = 1.8
                End If
            Case 2
                If Dif = 0 Then
                    Gro = 2.0
                    Gpn = 2.3
                    Gcy = 1.8
                    Gna = 1.6
                End If
                If Dif = 1 Then
                    Gro = 2.2
                    Gpn = 2.6
                    Gcy = 2.0
                    Gna = 1.8
                End If
                If Dif = 2 Then
                    Gro = 2.4
                    Gpn = 2.8
                    Gcy = 2.2
                    Gna = 2.0
                End If
            Case 3
                If Dif = 0 Then
                    Gro = 2.5
                    Gpn = 2.8
                    Gcy = 2.3
                    Gna = 2.0
                End If
                If Dif = 1 Then
                    Gro = 2.6
                    Gpn = 3.0
                    Gcy = 2.4
                    Gna = 2.2
                End If
                If Dif = 2 Then
                    Gro = 3.0
                    Gpn = 3.4
                    Gcy = 2.8
                    Gna = 2.5
                End If
        End Select
        ' Current velocities are overwritten directly. The raised base values also feed later blue
        ' (base minus offset) and normal modes until the next Initialize.
        GhostM(0).Velocidad = New Vector2(Gro, Gro)
        GhostM(1).Velocidad = New Vector2(Gpn, Gpn)
        GhostM(2).Velocidad = New Vector2(Gcy, Gcy)
        GhostM(3).Velocidad = New Vector2(Gna, Gna)
        If Nu = 4 And Nivel < 13 Then GhostM(4).Velocidad = New Vector2(Gna, Gna)
        If Nu = 4 And Nivel >= 14 Then GhostM(4).Velocidad = New Vector2(Gpn, Gpn)
        If Nu = 5 And Nivel <> 23 Then
            GhostM(4).Velocidad = New Vector2(Gpn, Gpn)
            GhostM(5).Velocidad = New Vector2(Gna, Gna)
        End If
    End Sub
    ''' <summary>
    ''' Exactly one of the four READY-time indicators gets the On texture, matching Pau.
    ''' </summary>
    Private Sub INICIO_READY()
        If Pau = 5 Then
            TI(0) = Content.Load(Of Texture2D)("Img\On")
            TI(1) = Content.Load(Of Texture2D)("Img\Off")
            TI(2) = Content.Load(Of Texture2D)("Img\Off")
            TI(3) = Content.Load(Of Texture2D)("Img\Off")
        ElseIf Pau = 7 Then
            TI(0) = Content.Load(Of Texture2D)("Img\Off")
            TI(1) = Content.Load(Of Texture2D)("Img\On")
            TI(2) = Content.Load(Of Texture2D)("Img\Off")
            TI(3) = Content.Load(Of Texture2D)("Img\Off")
        ElseIf Pau = 11 Then
            TI(0) = Content.Load(Of Texture2D)("Img\Off")
            TI(1) = Content.Load(Of Texture2D)("Img\Off")
            TI(2) = Content.Load(Of Texture2D)("Img\On")
            TI(3) = Content.Load(Of Texture2D)("Img\Off")
        ElseIf Pau = 36000 Then
            TI(0) = Content.Load(Of Texture2D)("Img\Off")
            TI(1) = Content.Load(Of Texture2D)("Img\Off")
            TI(2) = Content.Load(Of Texture2D)("Img\Off")
            TI(3) = Content.Load(Of Texture2D)("Img\On")
        End If
    End Sub
    ''' <summary>
    ''' Upper-cases each character and accepts it only if it is A-Z, 0-9, space or one of . - + * :
    ''' _. An empty text passes, because the loop never runs.
    ''' </summary>
    Private Function ValidoName(ByVal texto As String) As Boolean
        Dim c As Integer, s As String
        For c = 1 To Len(texto)
            s = Mid(UCase(texto), c, 1)
            If InStr(1, s, "A") = 0 And InStr(1, s, "B") = 0 And InStr(1, s, "C") = 0 And InStr(1, s, "D") = 0 And InStr(1, s, "E") = 0 And InStr(1, s, "F") = 0 And InStr(1, s, "G") = 0 And InStr(1, s, "H") = 0 And InStr(1, s, "I") = 0 And InStr(1, s, "J") = 0 And InStr(1, s, "K") = 0 And InStr(1, s, "L") = 0 And InStr(1, s, "M") = 0 And InStr(1, s, "N") = 0 And InStr(1, s, "O") = 0 And InStr(1, s, "P") = 0 And InStr(1, s, "Q") = 0 And InStr(1, s, "R") = 0 And InStr(1, s, "S") = 0 And InStr(1, s, "T") = 0 And InStr(1, s, "U") = 0 And InStr(1, s, "V") = 0 And InStr(1, s, "W") = 0 And InStr(1, s, "X") = 0 And InStr(1, s, "Y") = 0 And InStr(1, s, "Z") = 0 And InStr(1, s, "0") = 0 And InStr(1, s, "1") = 0 And InStr(1, s, "2") = 0 And InStr(1, s, "3") = 0 And InStr(1, s, "4") = 0 And InStr(1, s, "5") = 0 And InStr(1, s, "6") = 0 And InStr(1, s, "7") = 0 And InStr(1, s, "8") = 0 And InStr(1, s, "9") = 0 And InStr(1, s, " ") = 0 And InStr(1, s, ".") = 0 And InStr(1, s, "-") = 0 And InStr(1, s, "+") = 0 And InStr(1, s, "*") = 0 And InStr(1, s, ":") = 0 And InStr(1, s, "_") = 0 Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Writes ten records in order, each as an Int32 score, a length-prefixed string, a level byte
    ''' and a mode byte. FileMode.Create overwrites the old file.
    ''' </summary>
    Private Sub Crear_Binario()
        Dim _Archivo As Stream = File.Open("ComeCome.dat", FileMode.Create, FileAccess.Write)
        Using writer As BinaryWriter = New BinaryWriter(_Archivo)
            For i As Short = 0 To 9
                writer.Write(APuntos(i))
                writer.Write(AName(i))
                writer.Write(ANivel(i))
                writer.Write(AModo(i))
            Next
            writer.Close()
            _Archivo.Close()
        End Using
    End Sub
    ''' <summary>
    ''' Reads the ten records in the same field order Crear_Binario writes. Any failure shows the
    ''' message, restores the default table and rewrites the file.
    ''' </summary>
    Private Sub Leer_Binario()
        Dim _Archivo As Stream
        Try
            _Archivo = File.Open("ComeCome.dat", FileMode.Open, FileAccess.Read)
            Using reader As BinaryReader = New BinaryReader(_Archivo)
                For i As Short = 0 To 9
                    APuntos(i) = reader.ReadInt32()
                    AName(i) = reader.ReadString()
                    ANivel(i) = reader.ReadByte()
                    AModo(i) = reader.ReadByte()
                Next
                reader.Close()
                _Archivo.Close()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ERROR archivo ComeCome.dat")
            APuntos = New Integer() {10000, 9000, 8000, 7000, 6000, 5000, 4000, 3000, 2000, 1000}
            AName = New String() {".....", ".....", ".....", ".....", ".....", ".....", ".....", ".....", ".....", "....."}
            ANivel = New Byte() {10, 9, 8, 7, 6, 5, 4, 3, 2, 1}
            AModo = New Byte() {2, 1, 1, 1, 1, 1, 1, 1, 1, 0}
            Crear_Binario()
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites the lowest entry, slot 9, with the new score, then bubble-sorts all ten in
    ''' descending order. Against the default table, 5500 starts at index 9 and rises one place per
    ''' pass, reaching index 5 after four passes.
    ''' </summary>
    Private Sub Nombre_Score(ByVal ElNombre As String)
        Dim Pasada, Fila As Short, tempIN As Integer, tempNO As String, bNIVEL, BMODO As Byte
        APuntos(9) = PlayerM.Score + Puntos
        ' The name is stored in capitals and cut to 12 characters.
        AName(9) = UCase(Left(ElNombre, 12))
        ANivel(9) = Nivel
        AModo(9) = Dif
        For Pasada = 0 To 8
            For Fila = 0 To 8
                ' The strict less-than leaves equal scores in place, so an older entry stays above
                ' a new one with the same score.
                If APuntos(Fila) < APuntos(Fila + 1) Then
                    tempIN = APuntos(Fila)
                    APuntos(Fila) = APuntos(Fila + 1)
                    APuntos(Fila + 1) = tempIN
                    tempNO = AName(Fila)
                    AName(Fila) = AName(Fila + 1)
                    AName(Fila + 1) = tempNO
                    bNIVEL = ANivel(Fila)
                    ANivel(Fila) = ANivel(Fila + 1)
                    ANivel(Fila + 1) = bNIVEL
                    BMODO = AModo(Fila)
                    AModo(Fila) = AModo(Fila + 1)
                    AModo(Fila + 1) = BMODO
                End If
            Next
        Next
        ' The table is saved, then read back, so the arrays match what is on disk.
        Crear_Binario()
        Leer_Binario()
    End Sub
End Class
