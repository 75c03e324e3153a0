''' <summary>
''' Checks the main menu and what surrounds it: the real program's window and exit, the state at
''' startup, the options screen, the score table, the Canal button and recovery from a broken record
''' file. One test runs the built program as its own process. The others drive Game1 in process,
''' with clicks sent through xdotool at window coordinates and fields read by reflection.
''' </summary>
Public Class MenuPruebas
    <Fact>
    Public Sub El_programa_abre_su_ventana_y_Salir_lo_cierra()
        ' The built game runs with dotnet in an empty temporary folder. xdotool waits up to 30 s
        ' for the window titled "ComeCome   v1.0" and prints its geometry, which must be 960 x
        ' 640.
        Dim Programa As Process = Process.Start(New ProcessStartInfo("dotnet", Path.Combine(AppContext.BaseDirectory, "ComeCome.dll")) With {.WorkingDirectory = Directory.CreateTempSubdirectory().FullName})
        Dim Busca As Process = Process.Start(New ProcessStartInfo("timeout", "30 xdotool search --sync --name ""^ComeCome   v1.0$"" getwindowgeometry --shell") With {.RedirectStandardOutput = True})
        Dim Geometria As String = Busca.StandardOutput.ReadToEnd()
        Assert.Contains("WIDTH=960", Geometria)
        Assert.Contains("HEIGHT=640", Geometria)
        Threading.Thread.Sleep(1000)
        ' A click at (480, 465) inside the window is expected to be Salir: the process must end
        ' with exit code 0 within 10 s.
        Xdotool("search --name ""^ComeCome   v1.0$"" mousemove --window %1 480 465 mousedown 1 sleep 0.2 mouseup 1")
        Assert.True(Programa.WaitForExit(10000))
        Assert.Equal(0, Programa.ExitCode)
    End Sub

    <Fact>
    Public Sub Arranca_en_el_menu_con_el_nivel_1_cargado()
        Using g As Game1 = Nuevo()
            ' At startup the menu is open, the level 1 map is 20 x 30, the player stands on a tile
            ' from 0 to 2, and the four ghosts stand on tiles from 0 to 4, which include the house
            ' and its door.
            Assert.True(Campo(g, "MenuP"))
            Assert.Equal(20, MapaTiles.Mapa.GetLength(0))
            Assert.Equal(30, MapaTiles.Mapa.GetLength(1))
            Dim P As Vector2 = Campo(g, "PlayerM").Posicion
            Assert.InRange(MapaTiles.Mapa(P.Y / 32, P.X / 32), 0, 2)
            Assert.Equal(4, Campo(g, "GhostM").Length)
            For Each Fantasma As Mover In Campo(g, "GhostM")
                Assert.InRange(MapaTiles.Mapa(Fantasma.Posicion.Y / 32, Fantasma.Posicion.X / 32), 0, 4)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Las_opciones_cambian_con_un_clic_y_la_dificultad_llega_a_los_fantasmas()
        Using g As Game1 = Nuevo()
            ' The same ContentManager is expected to hand back the same texture instance, so
            ' Assert.Same can tell whether an option shows the On image or the Off image.
            Dim Encendido As Texture2D = g.Content.Load(Of Texture2D)("Img\On"), Apagado As Texture2D = g.Content.Load(Of Texture2D)("Img\Off")
            ' (480, 325) opens the options. On row 506, x 610 sets Dif to 0 and x 170 and 424 turn
            ' sound and music off; (135, 611) sets Pau to 5 and (840, 595) goes back to the menu.
            Clic(g, 480, 325)
            Assert.True(Campo(g, "MenuO"))
            Clic(g, 610, 506)
            Assert.Equal(0, CInt(Campo(g, "Dif")))
            Assert.Same(Encendido, Campo(g, "DF")(0))
            Assert.Same(Apagado, Campo(g, "DF")(1))
            Clic(g, 170, 506)
            Clic(g, 424, 506)
            Assert.False(Campo(g, "Son"))
            Assert.False(Campo(g, "Mus"))
            Assert.Same(Apagado, Campo(g, "SFX"))
            Clic(g, 135, 611)
            Assert.Equal(5, Campo(g, "Pau"))
            Assert.Same(Encendido, Campo(g, "TI")(0))
            Clic(g, 840, 595)
            Assert.True(Campo(g, "MenuP"))
            ' Starting play afterwards gives the ghosts an X speed of 1.5, which shows that
            ' difficulty 0 reaches them.
            Clic(g, 480, 255)
            Assert.False(Campo(g, "MenuP"))
            Assert.Equal(1.5F, Campo(g, "GhostM")(0).Velocidad.X)
        End Using
    End Sub

    <Fact>
    Public Sub Score_muestra_la_tabla_y_Canal_abre_su_direccion_una_vez()
        ' PATH is prefixed with a temporary folder whose xdg-open script appends its argument to
        ' abierto.txt, so any xdg-open run during the test lands there; PATH is restored in the
        ' Finally.
        Dim Carpeta As String = Directory.CreateTempSubdirectory().FullName, Camino As String = Environment.GetEnvironmentVariable("PATH")
        ' An opener that writes down each address it is given.
        File.WriteAllText(Path.Combine(Carpeta, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> " & Path.Combine(Carpeta, "abierto.txt") & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(Carpeta, "xdg-open")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", Carpeta & ":" & Camino)
        Try
            Using g As Game1 = Nuevo(Carpeta)
                ' (480, 395) opens the score table; in a fresh folder, slot 9 holds ".....".
                Clic(g, 480, 395)
                Assert.True(Campo(g, "MenuS"))
                Assert.Equal(".....", CStr(Campo(g, "AName")(9)))
                Clic(g, 840, 595)
                Assert.True(Campo(g, "MenuP"))
                ' Two clicks on Canal at (480, 535) must leave exactly one line, the trimmed text
                ' of Canal.txt. The 1 s sleep gives the script time to write.
                Clic(g, 480, 535)
                Clic(g, 480, 535)
                Threading.Thread.Sleep(1000)
                Assert.Equal({File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Canal.txt")).Trim()}, File.ReadAllLines(Path.Combine(Carpeta, "abierto.txt")))
            End Using
        Finally
            Environment.SetEnvironmentVariable("PATH", Camino)
        End Try
    End Sub

    <Fact>
    Public Sub Un_archivo_de_records_roto_avisa_y_vuelve_a_la_tabla_inicial()
        Dim Carpeta As String = Directory.CreateTempSubdirectory().FullName, Salida As New StringWriter, Consola As TextWriter = Console.Out
        ' A three-byte ComeCome.dat in the working folder is expected to print an error at load
        ' and fall back to the initial table, which has 10000 at the top.
        File.WriteAllBytes(Path.Combine(Carpeta, "ComeCome.dat"), {16, 39, 0})
        Console.SetOut(Salida)
        Try
            Using g As Game1 = Nuevo(Carpeta)
                Assert.Contains("ERROR archivo ComeCome.dat", Salida.ToString())
                Assert.Equal(10000, Campo(g, "APuntos")(0))
            End Using
            ' A second start in the same folder prints nothing and has 1000 at slot 9, so the file
            ' now reads without error.
            Salida.GetStringBuilder().Clear()
            Using g As Game1 = Nuevo(Carpeta)
                Assert.Equal("", Salida.ToString())
                Assert.Equal(1000, Campo(g, "APuntos")(9))
            End Using
        Finally
            Console.SetOut(Consola)
        End Try
    End Sub
End Class
