' Flies a sprite in straight lines, bouncing off the left, right and top edges. Once Falling is
' set, the flight becomes a curving dive drawn along its path. Update runs once per frame and
' moves the sprite only while Y is less than 350; after that it stays put, and past 350 Draw shows
' the Fire texture instead. While falling, each Update points Angle from the velocity and bends
' the velocity toward a steeper drop. Draw chooses its flips from Falling and Angle.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.GamerServices
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input
Imports Microsoft.Xna.Framework.Input.Touch
Imports Microsoft.Xna.Framework.Media
Imports Microsoft.Devices
Public Class JetClass

    ' Public position and velocity.
    Public texture As Texture2D
    Dim Fire As Texture2D
    Public Position As Vector2
    Public origin As Vector2
    Public velocity As Vector2
    Public speed As Double
    Public Angle As Double
    Public scale As Int64
    Public Falling As Boolean

    Public Timer As Integer

    Public Sub New(ByVal texture As Texture2D, ByVal Position As Vector2, ByVal velocity As Vector2, ByVal origin As Vector2, ByVal scale As Int64, ByVal speed As Double, ByVal FireTexture As Texture2D)
        Me.texture = texture
        'Initialize the position, velocity, origin, scale, texture, and angle
        Me.Position = Position
        Me.velocity = velocity
        Me.origin = origin
        Me.scale = scale
        Me.speed = speed
        ' The speed argument replaces the X part of the given velocity, and Angle starts at 0.
        Me.velocity.X = speed
        Me.Angle = 0
        Me.Fire = FireTexture
        Falling = False
        Me.Timer = 5
    End Sub

    Public Sub Update()

        If Me.Position.Y < 350 Then
            Me.Position.X += Me.velocity.X
            Me.Position.Y += Me.velocity.Y
        End If

        If Falling Then

            ' Atan2 of the negated velocity gives the direction opposite to travel, in degrees
            ' from -180 to 180. Velocity (2, 0) gives 180, and (-2, 0) gives 0.
            Angle = Math.Atan2(Position.Y - (Position.Y + velocity.Y), Position.X - (Position.X + velocity.X)) * 180 / Math.PI

            If Me.Position.Y < 350 Then
                ' Horizontal speed moves by 0.1 toward zero, and fall speed grows by 0.1 until it
                ' reaches 10, so the path curves downward.
                If Me.velocity.X > 0 Then
                    Me.velocity.X -= 0.1
                ElseIf Me.velocity.X < 0 Then
                    Me.velocity.X += 0.1
                End If

                If Me.velocity.Y < 10 Then
                    Me.velocity.Y += 0.1
                End If


            End If

            ' Starting from 5, falling Updates leave Timer cycling through 4, 3, 2, 1, 0 and then
            ' 4 again.
            If Me.Timer = 0 Then
                Me.Timer = 5

            End If

            Timer -= 1
        End If

        If Me.Position.X > 800 Or Me.Position.X < 0 Then
            Me.velocity.X = -Me.velocity.X
            ' The angle is mirrored about the vertical: 30 becomes 150, and -30 becomes -150.
            If Angle >= 0 And Angle <= 180 Then
                Angle = 180 - Angle

            ElseIf Angle < 0 And Angle > -180 Then

                Angle = -180 - Angle
            End If


        End If

        If Me.Position.Y < 0 Then
            Me.velocity.Y = -Me.velocity.Y
            ' Both branches give -Angle, mirroring it about the horizontal: -30 becomes 30 and
            ' -120 becomes 120.
            If Me.Angle > -90 Then
                Me.Angle = -Me.Angle
            Else
                Me.Angle = 180 + (-180 - Me.Angle)

            End If

        End If

    End Sub

    Public Sub Draw(ByVal batch As SpriteBatch)

        batch.Begin()

        ' Past Y 350 the Fire texture is drawn in place of the sprite, rotated by -90 degrees at a
        ' fixed scale of 2.
        If Position.Y > 350 Then
            batch.Draw(Fire, Position, Nothing, Color.White, MathHelper.ToRadians(-90), origin, 2, SpriteEffects.None, 0)
        Else
            ' While falling, Angle points against the motion, so the texture is always flipped
            ' horizontally. A vertical flip is added outside ±89 degrees.
            If Falling = True Then
                If Angle > -89 And Angle < 89 Then
                    batch.Draw(texture, Position, Nothing, Color.White, MathHelper.ToRadians(Me.Angle), origin, scale, SpriteEffects.FlipHorizontally, 0)
                Else
                    batch.Draw(texture, Position, Nothing, Color.White, MathHelper.ToRadians(Me.Angle), origin, scale, SpriteEffects.FlipHorizontally Or SpriteEffects.FlipVertically, 0)

                End If

            Else

                ' In level flight an Angle outside ±90 degrees follows a side bounce to the left.
                ' There a vertical flip keeps the 180-degree rotation from drawing the sprite
                ' upside down.
                If Angle > -90 And Angle < 90 Then
                    batch.Draw(texture, Position, Nothing, Color.White, MathHelper.ToRadians(Me.Angle), origin, scale, SpriteEffects.None, 0)
                Else
                    batch.Draw(texture, Position, Nothing, Color.White, MathHelper.ToRadians(Me.Angle), origin, scale, SpriteEffects.FlipVertically, 0)

                End If

            End If

        End If

        batch.End()

    End Sub


End Class
