' Moves a puff sprite on each Update and hides it once its life runs out, though it keeps moving
' afterward.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.GamerServices
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input
Imports Microsoft.Xna.Framework.Input.Touch
Imports Microsoft.Xna.Framework.Media
Imports Microsoft.Devices
''' <summary>
''' A smoke puff moving at constant velocity.
''' </summary>
Public Class SmokeClass

    ' Public position and velocity.
    Public texture As Texture2D
    Dim Fire As Texture2D
    Public Position As Vector2
    Public origin As Vector2
    Public velocity As Vector2
    Public scale As Int64
    ''' <summary>
    ''' Counts the Updates left before the puff disappears and stops at 0. With life 3, every Draw
    ''' after the third Update draws nothing.
    ''' </summary>
    Public life As Int64

    ''' <summary>
    ''' origin is never set, so it stays the zero vector, and the texture is placed and scaled from
    ''' its top-left corner.
    ''' </summary>
    Public Sub New(ByVal texture As Texture2D, ByVal Position As Vector2, ByVal velocity As Vector2, ByVal scale As Int64, ByVal life As Int64)
        Me.texture = texture
        Me.Position = Position
        Me.velocity = velocity
        Me.scale = scale
        Me.life = life
    End Sub

    Public Sub Update()

        ' Movement goes on after life reaches 0; only Draw checks life.
        Me.Position.X += Me.velocity.X
        Me.Position.Y += Me.velocity.Y

        If life > 0 Then
            life -= 1
        End If
    End Sub

    Public Sub Draw(ByVal batch As SpriteBatch)

        ' Draw opens and closes its own batch, so it cannot be nested inside another open Begin on
        ' the same batch.
        batch.Begin()

        If life > 0 Then
            batch.Draw(texture, Position, Nothing, Color.White, 0, origin, scale, SpriteEffects.None, 0)
        End If

        batch.End()

    End Sub


End Class
