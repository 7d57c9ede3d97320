' Moves a sprite back and forth along X, decides when it may fire, and draws it facing its
' direction of travel. Update runs once per frame. It bounces the sprite between wide off-screen
' limits until the sprite first enters the middle band, then keeps it between X 0 and 800. It also
' counts frames down to raising Shooting. This class only ever sets Shooting to True, so the
' countdown resumes only once other code clears it. Draw skips destroyed sprites, but Update keeps
' moving them.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.GamerServices
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input
Imports Microsoft.Xna.Framework.Input.Touch
Imports Microsoft.Xna.Framework.Media
Imports Microsoft.Devices
Public Class HowClass

    ' Public position and velocity.
    Public texture As Texture2D
    Dim Fire As Texture2D
    Public Position As Vector2
    Public origin As Vector2
    Public velocity As Vector2
    Public speed As Double
    Public Angle As Double
    Public scale As Int64
    Public Destroyed As Boolean
    Public inPlay As Boolean
    Public Shooting As Boolean

    ''' <summary>
    ''' Frames left before Shooting is raised. It starts at 0, so the first Update of a sprite that
    ''' is not destroyed raises Shooting at once.
    ''' </summary>
    Dim SecondsToShoot As Integer
    ' One generator for every gun, so that guns firing in the same frame still draw different waits.
    Shared R As New Random

    Public Sub New(ByVal texture As Texture2D, ByVal Position As Vector2, ByVal velocity As Vector2, ByVal origin As Vector2, ByVal scale As Int64, ByVal speed As Double, ByVal FireTexture As Texture2D, ByVal angle As Double)
        Me.texture = texture
        'Initialize the position, velocity, origin, scale, texture, and angle
        Me.Position = Position
        Me.velocity = velocity
        Me.origin = origin
        Me.scale = scale
        Me.speed = speed
        Me.Angle = angle
        Me.Destroyed = False
        Me.Fire = FireTexture
        Me.inPlay = False
    End Sub

    Public Sub Update()

        ' inPlay latches once X is strictly between 100 and 700 and is never cleared here. Before
        ' that the sprite may roam from -1000 to 1800; after it, the 0 to 800 bounds apply.
        If Me.Position.X > 100 And Me.Position.X < 700 Then
            Me.inPlay = True
        End If

        If Me.Position.X < -1000 Or Me.Position.X > 1800 Then
            Me.velocity.X = -Me.velocity.X

        End If

        If (Me.Position.X > 800 Or Me.Position.X < 0) And inPlay Then
            Me.velocity.X = -Me.velocity.X

        End If


        ' Bounds are tested before the move, so a reversal takes effect on this frame's step.
        Me.Position.X += Me.velocity.X
        Me.Position.Y += Me.velocity.Y

        If Not Me.Destroyed Then
            If Me.Shooting = False Then
                If Me.SecondsToShoot = 0 Then
                    Me.Shooting = True
                    ' R.Next(1, 8) returns 1 to 7, so the next wait is 30, 60 and so on up to 210
                    ' Updates. While Shooting stays True this countdown is paused.
                    Me.SecondsToShoot = R.Next(1, 8) * 30
                Else
                    Me.SecondsToShoot -= 1
                End If
            End If
        End If

    End Sub

    Public Sub Draw(ByVal batch As SpriteBatch)

        ' Begin and End are called here, so Draw must not be called while another Begin on the
        ' same batch is still open.
        batch.Begin()

        If Not Me.Destroyed Then
            ' Negative X velocity draws the texture as it is; zero or positive flips it
            ' horizontally. Angle is kept in degrees.
            If Me.velocity.X < 0 Then
                batch.Draw(texture, Position, Nothing, Color.White, MathHelper.ToRadians(Me.Angle), origin, scale, SpriteEffects.None, 0)
            Else
                batch.Draw(texture, Position, Nothing, Color.White, MathHelper.ToRadians(Me.Angle), origin, scale, SpriteEffects.FlipHorizontally, 0)
            End If

        End If

        batch.End()

    End Sub


End Class
