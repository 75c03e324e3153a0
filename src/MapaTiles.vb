''' <summary>
''' El laberinto del nivel, Mapa(fila, columna): 20 filas y FondoX \ 32 columnas, de Mapas\Mapa{FondoX}.txt.
''' 0 suelo, 1 punto, 2 punto grande, 3 casa, 4 puerta de la casa, 5 vacio, 6 muro, 7 muro que parpadea.
''' </summary>
Public Module MapaTiles
    Public Mapa(,) As Integer

    Public Sub CARGAR_MAPA(FondoX As Integer)
        Dim Lineas() As String = File.ReadAllLines(Path.Combine(AppContext.BaseDirectory, "Mapas", "Mapa" & FondoX & ".txt"))
        ReDim Mapa(19, FondoX \ 32 - 1)
        For y As Integer = 0 To 19
            For x As Integer = 0 To FondoX \ 32 - 1
                Mapa(y, x) = Val(Lineas(y)(x))
            Next
        Next
    End Sub
End Module
