' Keeps one gun's position, a hidden flag and a random firing timer, and draws it in its own
' sprite batch pass. The owner calls Update each frame to move the gun and count down to raising
' Shooting, then calls Draw. Nothing here sets Shooting back to False, so the countdown pauses
' until outside code clears it.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.GamerServices
Imports Microsoft.Xna.Framework.Input
Imports Microsoft.Xna.Framework.Media
Public Class AAClass
    Public texture As Texture2D
    Dim Fire As Texture2D
    Public Position As Vector2
    Public origin As Vector2
    Public velocity As Vector2
    Public speed As Double
    Public Angle As Double
    Public scale As Int64
    Public Destroyed As Boolean
    Public Shooting As Boolean
    ''' <summary>
    ''' Updates left before Shooting is raised. It starts at 0, so the first Update of a live gun
    ''' raises Shooting at once.
    ''' </summary>
    Private SecondsToShoot As Integer
    ' One generator for every gun, so that guns firing in the same frame still draw different waits.
    Private Shared rand As New Random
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
        If Not Destroyed Then
            If Not Shooting Then
                If SecondsToShoot = 0 Then
                    Shooting = True
                    ' Random.Next(1, 5) yields 1 to 4, so the next wait is 30, 60, 90 or 120
                    ' updates.
                    SecondsToShoot = rand.Next(1, 5) * 30
                Else
                    SecondsToShoot -= 1
                End If

            End If
        End If


    End Sub

    Public Sub Draw(ByVal batch As SpriteBatch)
        ' Begin and End are both called here, so the caller must not already have this batch open.
        batch.Begin()
        If Destroyed = False Then


            batch.Draw(texture, Position, Nothing, Color.White, MathHelper.ToRadians(Angle), origin, scale, SpriteEffects.None, 0)
        End If
        batch.End()
    End Sub


End Class
