''' <summary>
''' Una fila de una hoja de sprites: FrameCount cuadros de izquierda a derecha, cada uno FrameTime
''' milisegundos. Sin bucle se queda inactiva al acabar la fila y deja de dibujarse.
''' </summary>
Public Class Animacion
    Private Textura As Texture2D, Ancho, Alto, Cuadros, Cuadro, TiempoCuadro As Integer
    Private Transcurrido As Double, Voltear As Boolean, Escala As Single, Bucle As Boolean
    Public Posicion As Vector2, Fila As Integer, Activo As Boolean

    Public Sub Load(Textura As Texture2D, Posicion As Vector2, Ancho As Integer, Alto As Integer, Fila As Integer, Cuadros As Integer, TiempoCuadro As Integer, Voltear As Boolean, Escala As Single, Bucle As Boolean)
        Me.Textura = Textura
        Me.Posicion = Posicion
        Me.Ancho = Ancho
        Me.Alto = Alto
        Me.Fila = Fila
        Me.Cuadros = Cuadros
        Me.TiempoCuadro = TiempoCuadro
        Me.Voltear = Voltear
        Me.Escala = Escala
        Me.Bucle = Bucle
        Cuadro = 0
        Transcurrido = 0
        Activo = True
    End Sub

    Public Sub Update(gameTime As GameTime)
        If Not Activo Then Exit Sub
        Transcurrido += gameTime.ElapsedGameTime.TotalMilliseconds
        If Transcurrido < TiempoCuadro Then Exit Sub
        Transcurrido = 0
        Cuadro += 1
        If Cuadro = Cuadros Then
            Cuadro = 0
            If Not Bucle Then Activo = False
        End If
    End Sub

    Public Sub Draw(spriteBatch As SpriteBatch, color As Color)
        If Not Activo Then Exit Sub
        spriteBatch.Draw(Textura, Posicion, New Rectangle(Cuadro * Ancho, Fila * Alto, Ancho, Alto), color, 0, Vector2.Zero, Escala, If(Voltear, SpriteEffects.FlipHorizontally, SpriteEffects.None), 0)
    End Sub
End Class
