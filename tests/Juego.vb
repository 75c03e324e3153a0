Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives Game1 a frame at a time as its own loop does (SDL's events read, then Update and Draw),
''' with real mouse and keys from xdotool on the Xvfb display.
''' </summary>
Module Juego
    Private Const Todo As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>A game started in a new working folder, loaded and on its main menu.</summary>
    Function Nuevo(Optional Carpeta As String = Nothing) As Game1
        Directory.SetCurrentDirectory(If(Carpeta, Directory.CreateTempSubdirectory().FullName))
        Dim g As New Game1()
        g.RunOneFrame()
        ' Lets the window be mapped and placed before any click.
        Cuadros(g, 10)
        Return g
    End Function

    Function Campo(g As Game1, Nombre As String) As Object
        Return GetType(Game1).GetField(Nombre, Todo).GetValue(g)
    End Function

    Sub Poner(g As Game1, Nombre As String, Valor As Object)
        GetType(Game1).GetField(Nombre, Todo).SetValue(g, Valor)
    End Sub

    Sub Llamar(g As Game1, Nombre As String, ParamArray Args() As Object)
        GetType(Game1).GetMethod(Nombre, Todo).Invoke(g, Args)
    End Sub

    ''' <summary>Starts level N as a level change does, then plays past the READY wait.</summary>
    Sub Jugando(g As Game1, Optional N As Integer = 1)
        Poner(g, "Nivel", N)
        Llamar(g, "Initialize")
        Llamar(g, "LoadContent")
        Poner(g, "MenuP", False)
        Poner(g, "OK", True)
    End Sub

    Sub Cuadros(g As Game1, Optional N As Integer = 1)
        Dim Plataforma As Object = GetType(Game).GetField("Platform", Todo).GetValue(g)
        Dim t As New GameTime(TimeSpan.Zero, TimeSpan.FromSeconds(1 / 60))
        For i As Integer = 1 To N
            Threading.Thread.Sleep(5)
            Plataforma.GetType().GetMethod("SdlRunLoop", Todo).Invoke(Plataforma, Nothing)
            Llamar(g, "Update", t)
            Llamar(g, "Draw", t)
        Next
    End Sub

    Sub Xdotool(Orden As String)
        Process.Start("xdotool", Orden).WaitForExit()
    End Sub

    ''' <summary>A click held for a few frames at (X, Y) of the window.</summary>
    Sub Clic(g As Game1, X As Integer, Y As Integer)
        Xdotool($"mousemove {g.Window.ClientBounds.X + X} {g.Window.ClientBounds.Y + Y}")
        Cuadros(g, 2)
        Xdotool("mousedown 1")
        Cuadros(g, 3)
        Xdotool("mouseup 1")
        Cuadros(g, 3)
    End Sub

    ''' <summary>A key held for N frames.</summary>
    Sub Tecla(g As Game1, Nombre As String, Optional N As Integer = 3)
        Xdotool("search --name ""^ComeCome   v1.0$"" keydown --window %1 " & Nombre)
        Cuadros(g, N)
        Xdotool("search --name ""^ComeCome   v1.0$"" keyup --window %1 " & Nombre)
        Cuadros(g, 3)
    End Sub
End Module
