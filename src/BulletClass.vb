' Models a shot that flies in a straight line until it reaches Y = 350. It then swaps to the fire
' sprite and advances State from 0 to 1 to 2, where it stays. Friendly is only stored here, for
' callers to read. Draw draws the shot whatever its State.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.GamerServices
Imports Microsoft.Xna.Framework.Input
Imports Microsoft.Xna.Framework.Media
Public Class BulletClass
    Public texture As Texture2D
    Dim Fire As Texture2D
    Public Position As Vector2
    Public origin As Vector2
    Public velocity As Vector2
    Public speed As Double
    Public Angle As Double
    Public scale As Int64
    Public State As Integer
    Public Friendly As Boolean
    '0 = Live
    '1 = Burn
    '2 = Out
    Public Sub New(ByVal texture As Texture2D, ByVal Position As Vector2, ByVal velocity As Vector2, ByVal origin As Vector2, ByVal scale As Int64, ByVal speed As Double, ByVal FireTexture As Texture2D, ByVal angle As Double, ByVal Friendly As Boolean)
        Me.texture = texture
        Me.Position = Position
        Me.velocity = velocity
        Me.origin = origin
        Me.scale = scale
        Me.speed = speed
        ' The velocity passed in is scaled by speed once, at construction. For example, a
        ' direction of (0.6, -0.8) with speed 10 moves the shot by (6, -8) per update.
        Me.velocity.X = Me.velocity.X * speed
        Me.velocity.Y = Me.velocity.Y * speed
        Me.Angle = angle
        State = 0
        Me.Fire = FireTexture
        Me.Friendly = Friendly
    End Sub

    Public Sub Update()


        If Position.Y < 350 Then
            Position.X = Position.X + velocity.X
            Position.Y = Position.Y + velocity.Y
        Else

            texture = Fire
            ' State advances one step per update after impact, so it is 2 from the second update
            ' at or below Y = 350 onward.
            If State = 0 Then
                State = 1
            ElseIf State = 1 Then
                State = 2
            End If
        End If


    End Sub

    Public Sub Draw(ByVal batch As SpriteBatch)
        batch.Begin()

        batch.Draw(texture, Position, Nothing, Color.White, MathHelper.ToRadians(Angle), origin, scale, SpriteEffects.None, 0)

        batch.End()
    End Sub


End Class
