' Holds a building sprite that moves by its velocity on each Update. It is drawn rotated by Angle,
' in degrees, about origin until Destroyed is set. Nothing here sets Destroyed to True, so
' destruction is decided by outside code.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.GamerServices
Imports Microsoft.Xna.Framework.Input
Imports Microsoft.Xna.Framework.Media
Public Class BuildingClass
    Public texture As Texture2D
    Dim Fire As Texture2D
    Public Position As Vector2
    Public origin As Vector2
    Public velocity As Vector2
    Public speed As Double
    Public Angle As Double
    Public scale As Int64
    Public Destroyed As Boolean
    Public Sub New(ByVal texture As Texture2D, ByVal Position As Vector2, ByVal velocity As Vector2, ByVal origin As Vector2, ByVal scale As Int64, ByVal speed As Double, ByVal FireTexture As Texture2D, ByVal angle As Double)
        Me.texture = texture
        Me.Position = Position
        Me.velocity = velocity
        Me.origin = origin
        Me.scale = scale
        Me.speed = speed
        Me.Angle = angle
        Destroyed = False
        Me.Fire = FireTexture

    End Sub

    Public Sub Update()
        Position.X = Position.X + velocity.X
        Position.Y = Position.Y + velocity.Y

    End Sub

    Public Sub Draw(ByVal batch As SpriteBatch)
        ' Each Draw opens and closes its own batch, so the caller must call it outside any
        ' Begin/End pair.
        batch.Begin()
        If Destroyed = False Then


            ' Angle is kept in degrees and converted here. Because scale is an integer, the sprite
            ' can only be drawn at whole-number sizes.
            batch.Draw(texture, Position, Nothing, Color.White, MathHelper.ToRadians(Angle), origin, scale, SpriteEffects.None, 0)
        End If
        batch.End()
    End Sub


End Class
