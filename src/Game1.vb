' Runs a landscape touch game in which the player steers a jet, drops bombs and fires bullets at
' ground targets that shoot back, with a small main menu in front of it. Update and Draw switch on
' the MenuState string between the menu and play. GameUpdate moves every entity list, tests hits
' by X position, tracks lives through a per-frame alive edge, and advances or restarts levels.
' Touch input is read inside the update through HandleTouches, and Back is compared against
' BackHeld from the previous frame so one press acts once. A level's contents come from
' Levels.GetLevelInfo and are placed by SetupLevel after NewLevel and ClearEnemies have emptied
' the lists.
Imports Microsoft.Devices
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input
Imports Microsoft.Xna.Framework.Input.Touch
Imports Microsoft.Advertising.Mobile.Xna
Imports Microsoft.Phone.Tasks

Public Class Game1
    Inherits Microsoft.Xna.Framework.Game

    Public Sub New()
        graphics = New GraphicsDeviceManager(Me)
        graphics.IsFullScreen = True
        Content.RootDirectory = "Content"

        ' 333333 ticks of 100 ns is about 33.3 ms, so Update runs about 30 times a second. Every
        ' frame count in this class (the 15-update fire cooldowns, the 150-update level delay, the
        ' 1800 score base) is measured in these steps.
        TargetElapsedTime = TimeSpan.FromTicks(333333)
        InactiveSleepTime = TimeSpan.FromSeconds(1)
        ' An 800 by 480 back buffer matches the fixed pixel rectangles used by the touch tests and
        ' the HUD layout below.
        graphics.PreferredBackBufferWidth = 800
        graphics.PreferredBackBufferHeight = 480

    End Sub

    Private WithEvents graphics As GraphicsDeviceManager
    Private WithEvents spriteBatch As SpriteBatch
    Private BombArray As List(Of BombClass) = New List(Of BombClass)()
    Private BulletArray As List(Of BulletClass) = New List(Of BulletClass)()
    Private SmokeArray As List(Of SmokeClass) = New List(Of SmokeClass)
    Private AAArray As List(Of AAClass) = New List(Of AAClass)()
    Private HowArray As List(Of HowClass) = New List(Of HowClass)()
    Private BuildingArray As List(Of BuildingClass) = New List(Of BuildingClass)()
    Private TouchPos As Vector2
    Private JetTexture As Texture2D
    Private BackTexture As Texture2D
    Private BombTexture As Texture2D
    Private BulletTexture As Texture2D
    Private AATexture As Texture2D
    Private BunkerTexture As Texture2D
    Private HowTexture As Texture2D
    Private JetFireTexture As Texture2D
    Private FireTexture As Texture2D
    Private HoleTexture As Texture2D
    Private SmokeTexture As Texture2D
    Private PrimaryTexture As Texture2D
    Private SecondaryTexture As Texture2D
    Private GameOverTexture As Texture2D
    Private SoundTexture As Texture2D
    Private WavesTexture As Texture2D
    Private ExplosionSound As SoundEffect
    Private JetSound As SoundEffect
    Private JetSoundInstance As SoundEffectInstance
    Private BulletSound As SoundEffect
    Private FireSound As SoundEffect
    Private FireSoundInstance As SoundEffectInstance
    Private SoundEnabled As Boolean
    ''' <summary>
    ''' Holds the current level's Number and its AA, Bunker and How counts, which SetupLevel reads.
    ''' </summary>
    Private CurrentLevel As Levels.Level
    Private sfont As SpriteFont
    Private Segoe As SpriteFont
    ''' <summary>
    ''' True while at least one finger is down. It lets first-frame-only actions (sound toggle,
    ''' respawn, menu choices) fire once per touch instead of on every frame the finger stays down.
    ''' </summary>
    Private touching As Boolean
    ' Back as the last frame saw it. The phone reports Back for as long as it is held, so only a
    ' new press acts.
    Private BackHeld As Boolean
    ''' <summary>
    ''' Cleared when the jet sinks below GroundLevel and set again by NewLevel.
    ''' </summary>
    Private Alive As Boolean
    Private GroundLevel As Single
    Private angle As Double
    ''' <summary>
    ''' X coordinates already given to AA and bunker units in SetupLevel, so later placements keep
    ''' their distance. Both kinds share the array, so they also avoid each other.
    ''' </summary>
    Private TakenPositions(20) As Double
    Private RandomClass As New Random()
    Private MaxBombs As Integer
    ''' <summary>
    ''' Counts down the updates between clearing a level and starting the next one; see
    ''' TimeForNextLevel.
    ''' </summary>
    Private GlobalTimer As Integer
    ''' <summary>
    ''' Cooldowns in updates; GameTouches sets each to 15 (about half a second) after firing, and
    ''' GameUpdate counts them down to 0.
    ''' </summary>
    Private BombTimer As Integer
    Private BulletTimer As Integer
    Private Const BombDelay As Single = 0.5
    Private Const BulletDelay As Single = 0.5
    Private Score As Integer
    ''' <summary>
    ''' Score strings for the game-over screen; entries 0 to 4 are drawn as the top five.
    ''' </summary>
    Private Scores(1000) As String
    ''' <summary>
    ''' Updates since the level began; each kill is worth 1800 minus this value.
    ''' </summary>
    Private LevelTime As Integer
    Private Lives As Integer
    ''' <summary>
    ''' Alive as it was before this frame's ground check, so a change from alive to dead is seen
    ''' exactly once.
    ''' </summary>
    Private JustAlive As Boolean
    ''' <summary>
    ''' Either "Main" (menu) or "Game"; Update, Draw and HandleTouches all dispatch on this exact
    ''' string.
    ''' </summary>
    Private MenuState As String

    Private WithEvents LoadSB As SpriteBatch
    Private AdComponent As AdGameComponent
    Private Ad As DrawableAd
    Private JET As JetClass


    Protected Overrides Sub Initialize()
        ' Screen Y below which the jet counts as crashed (see the Alive check in GameUpdate).
        GroundLevel = 350
        graphics.SupportedOrientations = DisplayOrientation.LandscapeLeft
        graphics.ApplyChanges()
        AdGameComponent.Initialize(Me, "YOUR_APPLICATION_ID")

        AdComponent = AdGameComponent.Current
        AdComponent.Visible = True
        ' Adding the component to Components lets MyBase.Update and MyBase.Draw drive the ad along
        ' with the game.
        Components.Add(AdComponent)

        ' At most this many bombs in State 0 may exist at once; GameTouches enforces it.
        MaxBombs = 2
        GlobalTimer = 150

        MyBase.Initialize()
    End Sub
    ''' <summary>
    ''' Draws the load image and presents it at once, so it stays on screen while LoadContent loads
    ''' the remaining assets synchronously.
    ''' </summary>
    Private Sub LoadScreen()
        Dim LoadTexture As Texture2D = Content.Load(Of Texture2D)("load")
        LoadSB.Begin()
        LoadSB.Draw(LoadTexture, New Vector2(0, 0), Nothing, Color.White, 0, New Vector2(0, 0), 1, SpriteEffects.None, 0)
        LoadSB.End()

        GraphicsDevice.Present()
    End Sub
    Protected Overrides Sub LoadContent()
        ' LoadSB is created first because LoadScreen needs it before any other asset exists.
        LoadSB = New SpriteBatch(GraphicsDevice)
        LoadScreen()

        spriteBatch = New SpriteBatch(GraphicsDevice)
        sfont = Content.Load(Of SpriteFont)("Font")
        Segoe = Content.Load(Of SpriteFont)("Segoe")
        JetTexture = Content.Load(Of Texture2D)("jet")
        BackTexture = Content.Load(Of Texture2D)("back")
        BombTexture = Content.Load(Of Texture2D)("bomb")
        BulletTexture = Content.Load(Of Texture2D)("bullet")
        PrimaryTexture = Content.Load(Of Texture2D)("Primary")
        SecondaryTexture = Content.Load(Of Texture2D)("Secondary")
        GameOverTexture = Content.Load(Of Texture2D)("gameover")
        JetFireTexture = Content.Load(Of Texture2D)("jetfire")
        FireTexture = Content.Load(Of Texture2D)("fire")
        HoleTexture = Content.Load(Of Texture2D)("hole")
        SmokeTexture = Content.Load(Of Texture2D)("smoke")
        AATexture = Content.Load(Of Texture2D)("aa")
        HowTexture = Content.Load(Of Texture2D)("how")
        BunkerTexture = Content.Load(Of Texture2D)("bunker")

        SoundEnabled = True
        SoundTexture = Content.Load(Of Texture2D)("sound")
        WavesTexture = Content.Load(Of Texture2D)("waves")

        ExplosionSound = Content.Load(Of SoundEffect)("explosion")
        BulletSound = Content.Load(Of SoundEffect)("gunshot")
        JetSound = Content.Load(Of SoundEffect)("distant_plane")
        ' A looped instance is kept so the jet engine sound can be started and stopped as the
        ' jet's state changes, unlike the fire-and-forget effects.
        JetSoundInstance = JetSound.CreateInstance
        JetSoundInstance.IsLooped = True
        JetSoundInstance.Volume = 0.75
        FireSound = Content.Load(Of SoundEffect)("firesound")

        ' The ad rectangle sits at X 161 to 641, Y 400 to 480, between the Primary and Secondary
        ' buttons drawn along the bottom edge.
        Ad = AdGameComponent.Current.CreateAd("YOUR_AD_UNIT_ID", New Rectangle(161, 400, 480, 80), True)

        ' Play starts at the menu; nothing runs as "Game" until MainTouches switches the state.
        MenuState = "Main"

    End Sub
    ''' <summary>
    ''' Resets a full game to level 1 with two lives. Setting Alive to False first makes NewLevel
    ''' build a fresh jet; NewLevel then sets Alive back to True.
    ''' </summary>
    Private Sub NewGame()
        Lives = 2
        Score = 0
        Alive = False
        touching = False
        CurrentLevel.Number = 1
        NewLevel()
        ClearEnemies()
        ' The level info is fetched again after Number is set, so the counts used by SetupLevel
        ' are those of level 1.
        CurrentLevel = Levels.GetLevelInfo(CurrentLevel.Number)
        SetupLevel()

    End Sub
    ''' <summary>
    ''' Starts play for a level: clears shots and bombs and resets LevelTime. A jet is built at
    ''' (200, 200) only when the old one is dead. Between levels the surviving jet keeps its
    ''' position, heading and state.
    ''' </summary>
    Private Sub NewLevel()
        If Alive = False Then
            JET = New JetClass(JetTexture, New Vector2(200, 200), New Vector2(0, 0), New Vector2(25, 12.5), 1, 6, FireTexture)
        End If
        BulletArray.Clear()
        BombArray.Clear()
        Alive = True
        LevelTime = 0

    End Sub
    Private Sub ClearEnemies()
        AAArray.Clear()
        HowArray.Clear()
        BuildingArray.Clear()

    End Sub
    ''' <summary>
    ''' Places the level's units. AA units and bunkers are picked at random X in 0 to 749 on Y 300
    ''' and redrawn until each lies at least 50 px from all earlier ones. HowClass units go at
    ''' random X in -1000 to 1799 on Y 330 with no spacing, so many start off the 800 px screen.
    ''' </summary>
    Private Sub SetupLevel()
        Dim X As Double
        Dim VectorArrayCount As Integer = 0
        Dim rando = New Random()
        Dim counting As Integer
        Dim counting2 As Integer
        Dim PositionFree As Boolean
        ' Empties the recorded positions from the previous level before placing new ones.
        Array.Clear(TakenPositions, 0, 20)
        ' Blanks the first six score strings so earlier top scores are not shown during a new
        ' level.
        For counting = 0 To 5
            Scores(counting) = " "
        Next
        For counting = 1 To CurrentLevel.AA
            Do
                X = rando.Next(0, 750)
                PositionFree = True
                ' The check runs up to and including VectorArrayCount, the next slot, which still
                ' holds 0. So X from 0 to 49 is always rejected. Example with a unit at 300: 251
                ' to 349 are refused, while 250 and 350 are accepted.
                For counting2 = 0 To VectorArrayCount
                    If (X > TakenPositions(counting2) - 50) And (X < TakenPositions(counting2) + 50) Then
                        PositionFree = False
                    End If
                Next
            Loop Until PositionFree = True
            TakenPositions(VectorArrayCount) = X
            VectorArrayCount = VectorArrayCount + 1
            AAArray.Add(New AAClass(AATexture, New Vector2(X, 300), New Vector2(0, 0), New Vector2(0, 0), 1, 0, FireTexture, 0))

        Next

        ' Bunkers continue filling TakenPositions after the AA units, so the spacing rule spans
        ' both kinds.
        For counting = 1 To CurrentLevel.Bunker
            Do
                X = rando.Next(0, 750)
                PositionFree = True
                For counting2 = 0 To VectorArrayCount
                    If (X > TakenPositions(counting2) - 50) And (X < TakenPositions(counting2) + 50) Then
                        PositionFree = False
                    End If
                Next
            Loop Until PositionFree = True
            TakenPositions(VectorArrayCount) = X
            VectorArrayCount = VectorArrayCount + 1
            BuildingArray.Add(New BuildingClass(BunkerTexture, New Vector2(X, 300), New Vector2(0, 0), New Vector2(0, 0), 1, 0, FireTexture, 0))

        Next

        For counting = 1 To CurrentLevel.How
            X = rando.Next(0, 2800) - 1000
            HowArray.Add(New HowClass(HowTexture, New Vector2(X, 330), New Vector2(2, 0), New Vector2(0, 0), 1, 0, FireTexture, 0))
        Next

    End Sub
    Protected Overrides Sub UnloadContent()
    End Sub
    ''' <summary>
    ''' The menu or game step runs first, then BackHeld is updated. This order means, during the
    ''' step, BackHeld still holds last frame's Back state; updating it earlier would make every
    ''' press look already held.
    ''' </summary>
    Protected Overrides Sub Update(ByVal gameTime As GameTime)
        Select Case MenuState
            Case "Game"
                GameUpdate()
            Case "Main"
                MainUpdate()
        End Select
        BackHeld = GamePad.GetState(PlayerIndex.One).Buttons.Back = ButtonState.Pressed

        MyBase.Update(gameTime)
    End Sub
    ''' <summary>
    ''' One play frame in a fixed order. Sound, cooldowns, touches, then per-target hit tests and
    ''' enemy fire. Then jet, bombs, bullets and smoke move, then the crash and game-over edge, and
    ''' finally the level-complete or restart check.
    ''' </summary>
    Private Sub GameUpdate()
        ' The looped engine sound plays only while the jet is alive and not falling. It stops as
        ' soon as either fails, or whenever sound is muted.
        If SoundEnabled = True Then
            If JetSoundInstance.State = SoundState.Stopped Then
                If Alive = True And JET.Falling = False Then
                    JetSoundInstance.Play()
                End If
            End If
            If Alive = False Or JET.Falling = True Then
                JetSoundInstance.Stop()
            End If
        Else
            If JetSoundInstance.State = SoundState.Playing Then
                JetSoundInstance.Stop()
            End If
        End If
        If BombTimer > 0 Then
            BombTimer -= 1
        End If
        If BulletTimer > 0 Then
            BulletTimer -= 1
        End If
        LevelTime += 1
        ' Touches are handled inside the update, so fire and steering use this frame's cooldowns
        ' and jet state.
        HandleTouches()
        For Each AA As AAClass In AAArray
            For Each Bomb As BombClass In BombArray
                If Bomb.State = 1 Then
                    ' Hits test only X, against the 50 px span starting at the target's left edge.
                    ' Height is not checked, and the bomb only needs State 1 and a target not yet
                    ' destroyed.
                    If (Bomb.Position.X > AA.Position.X) And (Bomb.Position.X < (AA.Position.X + 50)) And Not AA.Destroyed Then
                        AA.Destroyed = True
                        SmokeArray.Add(New SmokeClass(SmokeTexture, AA.Position, New Vector2(0, -1), 1, 30))
                        ' The award falls by one per update into the level. Example: a kill 300
                        ' updates (about 10 s) in earns 1500; from 1800 updates (60 s) on it earns
                        ' nothing or less.
                        Score = Score + (1800 - LevelTime)
                        If SoundEnabled = True Then
                            ExplosionSound.Play()
                        End If
                    End If
                End If
            Next
            For Each Bullet As BulletClass In BulletArray
                If Bullet.State = 1 Then
                    If (Bullet.Position.X > AA.Position.X) And (Bullet.Position.X < (AA.Position.X + 50)) And Not AA.Destroyed Then
                        AA.Destroyed = True
                        SmokeArray.Add(New SmokeClass(SmokeTexture, AA.Position, New Vector2(0, -1), 1, 30))
                        Score = Score + (1800 - LevelTime)
                    End If
                End If
            Next
            ' Enemy fire is raised as a flag by the unit and turned into a BulletClass here. The
            ' flag is cleared at once so each flag yields one bullet.
            If AA.Shooting = True Then
                BulletArray.Add(New BulletClass(BulletTexture, AA.Position, New Vector2(0, -3), New Vector2(0, 0), 2, 2, HoleTexture, 0, False))
                AA.Shooting = False
                If SoundEnabled = True Then
                    BulletSound.Play()
                End If
            End If
            AA.Update()
        Next
        For Each How As HowClass In HowArray
            For Each Bomb As BombClass In BombArray
                If Bomb.State = 1 Then
                    If (Bomb.Position.X > How.Position.X) And (Bomb.Position.X < (How.Position.X + 50)) And Not How.Destroyed Then
                        How.Destroyed = True
                        SmokeArray.Add(New SmokeClass(SmokeTexture, How.Position, New Vector2(0, -1), 1, 30))
                        Score = Score + (1800 - LevelTime)
                        If SoundEnabled = True Then
                            ExplosionSound.Play()
                        End If
                    End If
                End If
            Next
            For Each Bullet As BulletClass In BulletArray
                If Bullet.State = 1 Then
                    If (Bullet.Position.X > How.Position.X) And (Bullet.Position.X < (How.Position.X + 50)) And Not How.Destroyed Then
                        How.Destroyed = True
                        SmokeArray.Add(New SmokeClass(SmokeTexture, How.Position, New Vector2(0, -1), 1, 30))
                        Score = Score + (1800 - LevelTime)
                    End If
                End If
            Next
            If How.Shooting = True Then
                ' The shot takes this unit's horizontal velocity with an upward Y of -3. The sound
                ' plays only while inPlay is True, so shots from units off the field stay silent.
                BulletArray.Add(New BulletClass(BulletTexture, How.Position, New Vector2(How.velocity.X, -3), New Vector2(0, 0), 2, 2, HoleTexture, 0, False))
                How.Shooting = False
                If How.inPlay = True Then
                    If SoundEnabled = True Then
                        BulletSound.Play()
                    End If
                End If
            End If
            How.Update()
        Next
        For Each Building As BuildingClass In BuildingArray
            For Each Bomb As BombClass In BombArray
                If Bomb.State = 1 Then
                    If (Bomb.Position.X > Building.Position.X) And (Bomb.Position.X < (Building.Position.X + 50)) And Not Building.Destroyed Then
                        Building.Destroyed = True
                        SmokeArray.Add(New SmokeClass(SmokeTexture, Building.Position, New Vector2(0, -1), 1, 30))
                        Score = Score + (1800 - LevelTime)
                        If SoundEnabled = True Then
                            ExplosionSound.Play()
                        End If
                        ' A bunker hit plays the fire sound on top of the explosion.
                        If SoundEnabled = True Then
                            FireSound.Play()
                        End If
                    End If
                End If
            Next
            Building.Update()
        Next
        JET.Update()
        ' When the jet's Timer reaches 0, a smoke puff is left at its position.
        If JET.Timer = 0 Then
            SmokeArray.Add(New SmokeClass(SmokeTexture, JET.Position, New Vector2(0, -1), 1, 30))
        End If
        For Each Bomb As BombClass In BombArray
            Bomb.Update()
        Next
        For Each Bullet As BulletClass In BulletArray
            Bullet.Update()
            If Bullet.Friendly = False Then
                ' An enemy bullet hits the jet when it is within 20 px of the jet's position on
                ' both axes. The jet then switches to the burning texture and falls; its own
                ' bullets (Friendly True) are skipped.
                If (Bullet.Position.X > JET.Position.X - 20) And (Bullet.Position.X < JET.Position.X + 20) And (Bullet.Position.Y > JET.Position.Y - 20) And (Bullet.Position.Y < JET.Position.Y + 20) Then
                    JET.texture = JetFireTexture
                    JET.Falling = True
                End If
            End If
        Next
        For Each Smoke As SmokeClass In SmokeArray
            Smoke.Update()
        Next


        ' Capture the alive state before the ground test, so the two If blocks below react only on
        ' the frame the jet first goes below GroundLevel.
        JustAlive = Alive
        If JET.Position.Y > GroundLevel Then
            Alive = False
        End If
        ' Losing a life vibrates the phone for one second. If this takes the last life, Lives
        ' becomes 0 here and the game-over block below runs in the same frame. With the starting
        ' two lives, the second crash ends the game.
        If Alive = False And JustAlive = True And Lives > 0 Then
            Lives = Lives - 1
            VibrateController.Default.Start(TimeSpan.FromSeconds(1))
            If SoundEnabled = True Then
                ExplosionSound.Play()
            End If
        End If

        If Alive = False And JustAlive = True And Lives = 0 Then
            ' The final score is stored with a "|" separator, then the stored text is read back
            ' and split on "|" into score strings.
            WriteScore(Score & "|")
            Dim sScores As String = ReadScores()
            Scores = sScores.Split("|")
            ReDim Preserve Scores(500)
            Dim sCount As Integer = Scores.Count
            For counting As Integer = sCount To 5
                Scores(counting) = " "
            Next
            Dim Temp As Integer
            ' Reorders the strings so larger numeric values (by Val) move toward the front,
            ' swapping as it scans. Empty entries, including the Nothing slots added by ReDim,
            ' count as 0.
            For Counting As Integer = 0 To Scores.Count - 1
                If Not Scores(Counting) = "" Then
                    Temp = Scores(Counting)
                Else
                    Temp = 0
                End If

                For Counting2 As Integer = Counting To Scores.Count - 1
                    If Val(Scores(Counting2)) > Val(Scores(Counting)) Then
                        Scores(Counting) = Scores(Counting2)
                        Scores(Counting2) = Temp
                        Temp = Val(Scores(Counting))
                    End If
                Next
            Next
        End If
        ' Re-synced so next frame's edge test starts from this frame's result.
        JustAlive = Alive

        ' Advancing needs the level cleared and its delay run out; NewLevel keeps the live jet,
        ' and the number is bumped before its info is fetched. With no lives left, only a fresh
        ' Back press restarts, through NewGame.
        If TimeForNextLevel() And Lives > 0 Then
            NewLevel()
            ClearEnemies()
            CurrentLevel.Number += 1
            CurrentLevel = Levels.GetLevelInfo(CurrentLevel.Number)
            SetupLevel()
        Else
            If Lives = 0 Then
                Dim state As GamePadState = GamePad.GetState(PlayerIndex.One)
                Dim buttons As GamePadButtons = state.Buttons
                If (buttons.Back = ButtonState.Pressed) And Not BackHeld Then
                    NewGame()
                End If
            End If
        End If

    End Sub
    Private Sub MainUpdate()
        HandleTouches()
    End Sub
    Protected Overrides Sub Draw(ByVal gameTime As GameTime)
        GraphicsDevice.Clear(Color.White)
        Select Case MenuState
            Case "Game"
                GameDraw()
            Case "Main"
                MainDraw()
        End Select

        MyBase.Draw(gameTime)
    End Sub
    ''' <summary>
    ''' The background gets its own batch, which is ended before the entity Draw calls and begun
    ''' again after them. Later draws appear on top, so the order runs ground units, jet, bombs,
    ''' bullets, smoke, then the HUD.
    ''' </summary>
    Private Sub GameDraw()
        spriteBatch.Begin()
        spriteBatch.Draw(BackTexture, New Vector2(0, 0), Nothing, Color.White, 0, New Vector2(0, 0), 1, SpriteEffects.None, 0)
        spriteBatch.End()
        For Each AA As AAClass In AAArray
            AA.Draw(spriteBatch)
        Next
        For Each Building As BuildingClass In BuildingArray
            Building.Draw(spriteBatch)
        Next
        For Each How As HowClass In HowArray
            How.Draw(spriteBatch)
        Next
        JET.Draw(spriteBatch)
        For Each Bomb As BombClass In BombArray
            Bomb.Draw(spriteBatch)
        Next
        For Each Bullet As BulletClass In BulletArray
            Bullet.Draw(spriteBatch)
        Next
        For Each Smoke As SmokeClass In SmokeArray
            Smoke.Draw(spriteBatch)
        Next

        spriteBatch.Begin()

        spriteBatch.DrawString(sfont, "Lives: " & Lives, New Vector2(10, 20), Color.Black, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)
        spriteBatch.DrawString(sfont, "Score = " & Score, New Vector2(10, 45), Color.Black, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)

        ' The Primary and Secondary images mark the bomb and gun touch zones tested by
        ' PrimaryClicked and SecondaryClicked; the sound icon matches SoundClicked. The waves
        ' image shows only while sound is on.
        spriteBatch.Draw(PrimaryTexture, New Vector2(0, 400), Nothing, Color.White, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)
        spriteBatch.Draw(SecondaryTexture, New Vector2(641, 400), Nothing, Color.White, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)
        spriteBatch.Draw(SoundTexture, New Vector2(730, 10), Nothing, Color.White, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)
        If SoundEnabled = True Then
            spriteBatch.Draw(WavesTexture, New Vector2(755, 10), Nothing, Color.White, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)
        End If
        ' With no lives left, the game-over image covers the scene, followed by the final score,
        ' the first five entries of Scores, and a restart hint.
        If Lives = 0 Then
            spriteBatch.Draw(GameOverTexture, New Vector2(0, 0), Nothing, Color.White, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)
            spriteBatch.DrawString(sfont, "Your Score: " & Score, New Vector2(330, 250), Color.Black, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)
            spriteBatch.DrawString(sfont, "****************************************Top Scores**************************************", New Vector2(80, 320), Color.Black, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)
            spriteBatch.DrawString(sfont, "#1 = " & Scores(0), New Vector2(115, 350), Color.Black, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)
            spriteBatch.DrawString(sfont, "#2 = " & Scores(1), New Vector2(240, 350), Color.Black, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)
            spriteBatch.DrawString(sfont, "#3 = " & Scores(2), New Vector2(365, 350), Color.Black, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)
            spriteBatch.DrawString(sfont, "#4 = " & Scores(3), New Vector2(490, 350), Color.Black, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)
            spriteBatch.DrawString(sfont, "#5 = " & Scores(4), New Vector2(615, 350), Color.Black, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)
            spriteBatch.DrawString(sfont, "Press Back to Restart", New Vector2(600, 5), Color.Black, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)

        End If
        spriteBatch.End()
    End Sub
    ''' <summary>
    ''' The label follows the same Score = 0 test that MainTouches uses to choose between a new game
    ''' and resuming.
    ''' </summary>
    Private Sub MainDraw()
        spriteBatch.Begin()
        If Score = 0 Then
            spriteBatch.DrawString(Segoe, "New Game", New Vector2(270, 100), Color.Black, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)
        Else
            spriteBatch.DrawString(Segoe, "Resume", New Vector2(290, 100), Color.Black, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)
        End If
        spriteBatch.DrawString(Segoe, "Rate This Game", New Vector2(180, 250), Color.Black, MathHelper.ToRadians(0), Vector2.Zero, 1, SpriteEffects.None, 0)


        spriteBatch.End()
    End Sub
    Private Sub HandleTouches()
        Select Case MenuState
            Case "Game"
                GameTouches()
            Case "Main"
                MainTouches()
        End Select
    End Sub
    ''' <summary>
    ''' Handles play input. A Back press with lives left returns to the menu and leaves the game
    ''' state intact for Resume. Each touch point is then tested against the bomb, gun and sound
    ''' zones in that order; any other touch steers the jet.
    ''' </summary>
    Private Sub GameTouches()
        Dim ts As TouchCollection = TouchPanel.GetState()
        Dim i As Integer = 0
        Dim state As GamePadState = GamePad.GetState(PlayerIndex.One)
        Dim buttons As GamePadButtons = state.Buttons
        If (buttons.Back = ButtonState.Pressed) And Lives > 0 And Not BackHeld Then
            MenuState = "Main"
        End If

        If ts.Count > 0 Then
            For touchIndex As Integer = 0 To ts.Count - 1
                If PrimaryClicked(ts(touchIndex).Position.X, ts(touchIndex).Position.Y) Then
                    ' i counts bombs still in State 0. Example with MaxBombs 2: two such bombs
                    ' give i = 2, and no new bomb is made until one leaves that state. i is not
                    ' reset between touch points, but the cooldown set here also blocks a second
                    ' bomb in the same frame.
                    If BombTimer = 0 Then
                        For Each Bomb As BombClass In BombArray
                            If Bomb.State = 0 Then
                                i += 1
                            End If
                        Next
                        If i < MaxBombs Then
                            ' The bomb starts at the jet's position with the jet's velocity and
                            ' angle; the gun shot below does the same and is marked friendly.
                            BombArray.Add(New BombClass(BombTexture, JET.Position, New Vector2(JET.velocity.X, JET.velocity.Y), New Vector2(0, 0), 1, 2, FireTexture, JET.Angle))
                            BombTimer = 15
                        End If
                    End If
                ElseIf SecondaryClicked(ts(touchIndex).Position.X, ts(touchIndex).Position.Y) Then
                    If BulletTimer = 0 Then
                        BulletArray.Add(New BulletClass(BulletTexture, JET.Position, New Vector2(JET.velocity.X, JET.velocity.Y), New Vector2(0, 0), 1, 2, HoleTexture, JET.Angle, True))
                        BulletTimer = 15
                        If SoundEnabled = True Then
                            BulletSound.Play()
                        End If
                    End If
                ElseIf SoundClicked(ts(touchIndex).Position.X, ts(touchIndex).Position.Y) Then

                Else
                    If JET.Falling = False Then
                        ' Touches within 25 px of the jet on both axes leave the heading
                        ' unchanged. Otherwise the heading points at the touch, in degrees, and
                        ' velocity is speed times its cosine and sine. Example: a touch straight
                        ' below gives 90 degrees and velocity (0, speed), since screen Y grows
                        ' downward.
                        If Not ((ts(touchIndex).Position.X > JET.Position.X - 25) And (ts(touchIndex).Position.X < JET.Position.X + 25) And (ts(touchIndex).Position.Y > JET.Position.Y - 25) And (ts(touchIndex).Position.Y < JET.Position.Y + 25)) Then
                            JET.Angle = Math.Atan2(ts(touchIndex).Position.Y - JET.Position.Y, ts(touchIndex).Position.X - JET.Position.X) * 180 / Math.PI
                            JET.velocity.X = Math.Cos(MathHelper.ToRadians(JET.Angle)) * JET.speed
                            JET.velocity.Y = Math.Sin(MathHelper.ToRadians(JET.Angle)) * JET.speed
                        End If
                    End If
                End If
            Next
        End If

        ' Runs only on the first frame of a touch, so holding a finger on the sound icon toggles
        ' it once. A new touch after a crash respawns the jet while lives remain.
        If touching = False And ts.Count > 0 Then
            touching = True
            For touchIndex As Integer = 0 To ts.Count - 1
                If SoundClicked(ts(touchIndex).Position.X, ts(touchIndex).Position.Y) Then
                    If SoundEnabled = True Then
                        SoundEnabled = False
                    Else
                        SoundEnabled = True
                    End If
                End If
            Next
            If Alive = False And Lives > 0 Then
                NewLevel()
            End If

        ElseIf ts.Count = 0 Then
            touching = False
        End If

    End Sub
    ''' <summary>
    ''' Menu input. A fresh Back press exits the game, and BackHeld keeps the same press that left
    ''' the game screen from also exiting. Only the first touch point is tested, once per touch.
    ''' </summary>
    Private Sub MainTouches()
        Dim ts As TouchCollection = TouchPanel.GetState()
        Dim state As GamePadState = GamePad.GetState(PlayerIndex.One)
        Dim buttons As GamePadButtons = state.Buttons
        If (buttons.Back = ButtonState.Pressed) And Not BackHeld Then
            Me.Exit()
        End If
        If touching = False And ts.Count > 0 Then
            touching = True
            ' The "New Game"/"Resume" zone spans X 250 to 550 and Y 80 to 180. A new game is set
            ' up only when Score is 0; otherwise play resumes from the kept state.
            If TouchedIn(ts(0).Position, New Rectangle(250, 80, 300, 100)) Then
                MenuState = "Game"
                If Score = 0 Then
                    NewGame()
                End If
            ElseIf TouchedIn(ts(0).Position, New Rectangle(150, 220, 300, 100)) Then
                ' Opens the store's review page for this app.
                Dim RateTask As New MarketplaceReviewTask
                RateTask.Show()
            End If
        ElseIf ts.Count = 0 Then
            touching = False
        End If

    End Sub
    ''' <summary>
    ''' Returns True only when every AA, HowClass and bunker unit is destroyed and at least one unit
    ''' existed. A level with no units never ends. Once cleared, each call counts GlobalTimer down
    ''' by one, and it returns True on the call that finds it at 0, resetting it to 150. With the
    ''' timer at 150 that is the 151st cleared update, about five seconds.
    ''' </summary>
    Private Function TimeForNextLevel() As Boolean
        Dim AAComplete As Boolean = True
        Dim HowComplete As Boolean = True
        Dim BuildingComplete As Boolean = True
        Dim ObjectsExist = False
        For Each AA As AAClass In AAArray
            If Not AA.Destroyed Then
                AAComplete = False
            End If
            ObjectsExist = True
        Next
        For Each How As HowClass In HowArray
            If Not How.Destroyed Then
                HowComplete = False
            End If
            ObjectsExist = True
        Next
        For Each Building As BuildingClass In BuildingArray
            If Not Building.Destroyed Then
                BuildingComplete = False
            End If
            ObjectsExist = True
        Next


        If GlobalTimer = 0 And AAComplete = True And HowComplete = True And BuildingComplete = True And ObjectsExist = True Then
            GlobalTimer = 150
            Return True
        ElseIf GlobalTimer > 0 And AAComplete = True And HowComplete = True And BuildingComplete = True And ObjectsExist = True Then
            GlobalTimer -= 1

        End If
        Return False


    End Function
    ''' <summary>
    ''' Bounds are exclusive, so a touch exactly on an edge of Rect is outside it.
    ''' </summary>
    Private Function TouchedIn(ByVal Location As Vector2, ByVal Rect As Rectangle) As Boolean
        If Location.X > Rect.Left And Location.X < Rect.Right Then
            If Location.Y > Rect.Top And Location.Y < Rect.Bottom Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Bottom-left zone X 0 to 250, Y 400 to 480, edges excluded; the bomb control.
    ''' </summary>
    Private Function PrimaryClicked(ByVal X As Single, ByVal Y As Single) As Boolean
        If (X > 0) And (X < 250) And (Y > 400) And (Y < 480) Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Bottom-right zone X 551 to 800, Y 400 to 480, edges excluded; the gun control.
    ''' </summary>
    Private Function SecondaryClicked(ByVal X As Single, ByVal Y As Single) As Boolean
        If (X > 551) And (X < 800) And (Y > 400) And (Y < 480) Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Top-right zone X 730 to 800, Y 10 to 60, around the sound icon drawn at (730, 10).
    ''' </summary>
    Private Function SoundClicked(ByVal X As Single, ByVal Y As Single) As Boolean
        If (X > 730) And (X < 800) And (Y > 10) And (Y < 60) Then
            Return True
        Else
            Return False
        End If

    End Function


End Class
