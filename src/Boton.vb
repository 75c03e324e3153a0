''' <summary>
''' Un boton de menu: su imagen en una posicion fija de la pantalla. Rectangulo sirve para el clic.
''' </summary>
Public Class Boton
    Private Textura As Texture2D
    Public Rectangulo As Rectangle

    Public Sub New(Textura As Texture2D, Posicion As Vector2)
        Me.Textura = Textura
        Rectangulo = New Rectangle(Posicion.X, Posicion.Y, Textura.Width, Textura.Height)
    End Sub

    Public Sub Draw(spriteBatch As SpriteBatch)
        spriteBatch.Draw(Textura, Rectangulo, Color.White)
    End Sub
End Class
