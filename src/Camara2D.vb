''' <summary>
''' Sigue al jugador en campos mas grandes que la pantalla, sin salirse del campo.
''' </summary>
Public Class Camara2D
    Private Ancho, Alto As Integer
    Public Viewmatrix As Matrix = Matrix.Identity

    Public Sub New(Ancho As Integer, Alto As Integer)
        Me.Ancho = Ancho
        Me.Alto = Alto
    End Sub

    Public Sub Update(Objetivo As Vector2, FondoX As Integer, FondoY As Integer)
        ' El centro de la pantalla sobre el centro del tile del jugador, limitado a los bordes del campo.
        Dim X As Single = MathHelper.Clamp(Objetivo.X + 16 - Ancho \ 2, 0, FondoX - Ancho)
        Dim Y As Single = MathHelper.Clamp(Objetivo.Y + 16 - Alto \ 2, 0, FondoY - Alto)
        Viewmatrix = Matrix.CreateTranslation(-X, -Y, 0)
    End Sub
End Class
