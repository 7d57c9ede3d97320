' Models a falling bomb that slows sideways, speeds up downward and turns to face against its
' motion, then switches to the fire sprite once it reaches Y = 350. After that it steps State
' through 0, 1 and 2 on successive updates. It then burns for Decay updates, vibrating the device
' each time, and Draw hides it once Decay is spent.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.GamerServices
Imports Microsoft.Xna.Framework.Input
Imports Microsoft.Xna.Framework.Media
Imports Microsoft.Devices
Imports Microsoft.Devices.Radio

Public Class BombClass
    Public texture As Texture2D
    Dim Fire As Texture2D
    Public Position As Vector2
    Public origin As Vector2
    Public velocity As Vector2
    Public speed As Double
    Public Angle As Double
    Public scale As Int64
    Public State As Integer
    Public Decay As Integer

    '0 = Live
    '1 = Burn
    '2 = Out
    Public Sub New(ByVal texture As Texture2D, ByVal Position As Vector2, ByVal velocity As Vector2, ByVal origin As Vector2, ByVal scale As Int64, ByVal speed As Double, ByVal FireTexture As Texture2D, ByVal angle As Double)
        Me.texture = texture
        Me.Position = Position
        Me.velocity = velocity
        Me.origin = origin
        Me.scale = scale
        Me.speed = speed
        Me.Angle = angle
        State = 0
        Me.Fire = FireTexture
        Decay = 30
    End Sub

    Public Sub Update()

        ' Atan2 of the negated velocity, in degrees, points opposite the motion. For example,
        ' velocity (1, 0) gives atan2(0, -1) = pi, so Angle is 180.
        Me.Angle = ((Math.Atan2((Position.Y - (Position.Y + velocity.Y)), (Position.X - (Position.X + velocity.X)))) * 180) / Math.PI
        If Position.Y < 350 Then
            ' Each update moves horizontal speed 0.1 toward zero, while vertical speed grows by
            ' 0.1 until it reaches 10.
            If velocity.X > 0 Then
                velocity.X -= 0.1
            ElseIf velocity.X < 0 Then
                velocity.X += 0.1
            End If
            If velocity.Y < 10 Then
                velocity.Y += 0.1
            End If
            Position.X = Position.X + velocity.X
            Position.Y = Position.Y + velocity.Y
        Else
            texture = Fire
            If State = 0 Then
                State = 1
            ElseIf State = 1 Then
                State = 2
            ElseIf State = 2 Then
                ' The position no longer changes after impact. With Decay starting at 30, the bomb
                ' shows fire for 2 state steps plus 30 vibrating updates, 32 updates in all.
                If Decay > 0 Then
                    Decay -= 1
                    VibrateController.Default.Start(TimeSpan.FromMilliseconds(100))
                End If
            End If
        End If

    End Sub

    Public Sub Draw(ByVal batch As SpriteBatch)
        batch.Begin()
        If Decay > 0 Then
            batch.Draw(texture, Position, Nothing, Color.White, MathHelper.ToRadians(Angle), origin, scale, SpriteEffects.None, 0)
        End If
        batch.End()
    End Sub
End Class
