''' <summary>
''' One test a job of the game, played through Game1 as Program joins it.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Swaps System.Console.Out for a StringWriter while play runs and returns what was written.
    ''' The name Console is shadowed inside this class, hence the System prefix.
    ''' </summary>
    Private Shared Function Console(ByVal play As Action) As String
        Dim Lines As New IO.StringWriter()
        Dim Before As IO.TextWriter = System.Console.Out
        System.Console.SetOut(Lines)
        Try
            play()
        Finally
            ' Restored in Finally so that a failed assertion inside play does not leave later
            ' tests writing into this writer.
            System.Console.SetOut(Before)
        End Try
        Return Lines.ToString()
    End Function

    <Fact>
    Public Sub StartShowsTheMainMenu()
        ' Three empty frames and no input. Finished is true only if the script ran out, which is
        ' what makes Player exit the game.
        Dim p = Player.Play(Function(pl) pl.Frames(3))
        Assert.True(p.Finished)
        Assert.Equal("Main", p.Read(Of String)("MenuState"))
        Assert.Equal(0, p.Read(Of Integer)("Score"))
    End Sub

    <Fact>
    Public Sub NewGameSetsUpLevelOne()
        ' NewGame is a tap at (400, 130), and the checks run after the finger has left. One
        ' bunker, one howitzer and no AA gun agree with level row (1, 0, 1, 1) of the table
        ' checked in RuleTests.
        Player.Play(Iterator Function(pl)
                        For Each f In pl.NewGame() : Yield f : Next
                        Assert.Equal("Game", pl.Read(Of String)("MenuState"))
                        Assert.Equal(2, pl.Read(Of Integer)("Lives"))
                        Assert.Equal(0, pl.Read(Of Integer)("Score"))
                        Assert.Equal(Levels.GetLevelInfo(1), pl.Read(Of Levels.Level)("CurrentLevel"))
                        Assert.Single(pl.Read(Of List(Of BuildingClass))("BuildingArray"))
                        Assert.Single(pl.Read(Of List(Of HowClass))("HowArray"))
                        Assert.Empty(pl.Read(Of List(Of AAClass))("AAArray"))
                    End Function)
    End Sub

    <Fact>
    Public Sub TapSteersTheJet()
        Player.Play(Iterator Function(pl)
                        For Each f In pl.NewGameUnderNoFire() : Yield f : Next
                        Dim Target As New Vector2(600, 300)
                        ' The expected velocity is this unit heading times the jet's speed of 6: a
                        ' jet at (400, 300) aiming at (600, 300) would get (6, 0).
                        Dim Heading As Vector2 = Vector2.Normalize(Target - pl.Jet().Position)
                        For Each f In pl.Tap(Target.X, Target.Y) : Yield f : Next
                        Assert.Equal(Heading.X * 6, pl.Jet().velocity.X, 0.01)
                        Assert.Equal(Heading.Y * 6, pl.Jet().velocity.Y, 0.01)
                        Dim Position As Vector2 = pl.Jet().Position
                        ' One frame later the jet must have moved by exactly its velocity, with no
                        ' tolerance.
                        Yield 0
                        Assert.Equal(Position + pl.Jet().velocity, pl.Jet().Position)

                        ' Within 25 px of the jet, or on a button, a tap does not steer.
                        Dim Velocity As Vector2 = pl.Jet().velocity
                        ' The point is one frame's travel ahead of the jet and 15 px below it, so
                        ' it is at most 6 + 15 = 21 px away.
                        For Each f In pl.Tap(pl.Jet().Position.X + Velocity.X, pl.Jet().Position.Y + Velocity.Y + 15) : Yield f : Next
                        ' (760, 30) lies in the sound button's zone, so this tap also toggles the
                        ' sound.
                        For Each f In pl.Tap(760, 30) : Yield f : Next
                        Assert.Equal(Velocity, pl.Jet().velocity)
                    End Function)
    End Sub

    <Fact>
    Public Sub BombDestroysTheTargetItLandsOn()
        Player.Play(Iterator Function(pl)
                        For Each f In pl.NewGameUnderNoFire() : Yield f : Next
                        ' The knocked-out howitzer waits under the bunker, and is not hit again.
                        Dim Bunker As BuildingClass = pl.Read(Of List(Of BuildingClass))("BuildingArray")(0)
                        Dim How As HowClass = pl.Read(Of List(Of HowClass))("HowArray")(0)
                        ' Parked at the bunker's X with zero velocity, the howitzer lies under the
                        ' same bomb.
                        How.Position.X = Bunker.Position.X
                        How.velocity = Vector2.Zero
                        For Each f In pl.BombBunker() : Yield f : Next
                        ' A hit is worth 1800 less LevelTime, read after the hit: with LevelTime
                        ' at 400 the expected score is 1400, and the parked howitzer adds nothing.
                        Assert.Equal(1800 - pl.Read(Of Integer)("LevelTime"), pl.Read(Of Integer)("Score"))
                        ' There is exactly one smoke at the bunker's X, so the already destroyed
                        ' howitzer leaves no second one.
                        Assert.Single(pl.Read(Of List(Of SmokeClass))("SmokeArray"), Function(s) s.Position.X = Bunker.Position.X)
                    End Function)
    End Sub

    <Fact>
    Public Sub GunFiresAlongTheHeadingAndDestroys()
        Player.Play(Iterator Function(pl)
                        ' A plain new game, because the howitzer must be live to be shot.
                        ' ShootHowitzer fires by tapping (700, 440), which is in the secondary
                        ' zone.
                        For Each f In pl.NewGame() : Yield f : Next
                        For Each f In pl.ShootHowitzer() : Yield f : Next
                        Dim Bullet As BulletClass = pl.Read(Of List(Of BulletClass))("BulletArray").Single(Function(b) b.Friendly)
                        ' The shot's speed is 12 to two decimal places, twice the jet's 6,
                        ' whatever the heading.
                        Assert.Equal(12, Bullet.velocity.Length(), 2)
                        Assert.Equal(1800 - pl.Read(Of Integer)("LevelTime"), pl.Read(Of Integer)("Score"))
                    End Function)
    End Sub

    <Fact>
    Public Sub SpeakerTurnsTheSoundOffAndOn()
        Player.Play(Iterator Function(pl)
                        For Each f In pl.NewGameUnderNoFire() : Yield f : Next
                        ' Read once, so each check after a tap looks at this same instance: the
                        ' game must stop and restart it rather than swap in another.
                        Dim JetSound As Audio.SoundEffectInstance = pl.Read(Of Audio.SoundEffectInstance)("JetSoundInstance")
                        Assert.Equal(Audio.SoundState.Playing, JetSound.State)
                        For Each f In pl.Tap(760, 30) : Yield f : Next
                        Assert.False(pl.Read(Of Boolean)("SoundEnabled"))
                        Assert.Equal(Audio.SoundState.Stopped, JetSound.State)
                        For Each f In pl.Tap(760, 30) : Yield f : Next
                        Assert.True(pl.Read(Of Boolean)("SoundEnabled"))
                        Assert.Equal(Audio.SoundState.Playing, JetSound.State)
                    End Function)
    End Sub

    <Fact>
    Public Sub EnemyHitDownsTheJetAndTheNextTapBringsANewOne()
        ' Console output is captured so that the vibration line can be checked after the game
        ' closes.
        Dim Lines As String = Console(
            Sub() Player.Play(Iterator Function(pl)
                                  For Each f In pl.NewGame() : Yield f : Next
                                  Dim Bullets As List(Of BulletClass) = pl.Read(Of List(Of BulletClass))("BulletArray")
                                  For Each f In pl.WaitFor(Function() Bullets.Any(Function(b) Not b.Friendly)) : Yield f : Next
                                  ' The jet is put in the way of the shot, which would otherwise take luck.
                                  pl.Jet().Position = Bullets.First(Function(b) Not b.Friendly).Position
                                  ' One frame lets the game find the hit: the jet starts falling
                                  ' and takes the fire texture.
                                  Yield 0
                                  Assert.True(pl.Jet().Falling)
                                  Assert.Same(pl.Read(Of Graphics.Texture2D)("JetFireTexture"), pl.Jet().texture)
                                  Dim Downed As JetClass = pl.Jet()
                                  ' When Lives reads 1, down from 2, Alive must already be false.
                                  For Each f In pl.WaitFor(Function() pl.Read(Of Integer)("Lives") = 1) : Yield f : Next
                                  Assert.False(pl.Read(Of Boolean)("Alive"))
                                  ' A tap at (400, 100), outside every button zone, brings a new
                                  ' jet object that is not falling.
                                  For Each f In pl.Tap(400, 100) : Yield f : Next
                                  Assert.True(pl.Read(Of Boolean)("Alive"))
                                  Assert.NotSame(Downed, pl.Jet())
                                  Assert.False(pl.Jet().Falling)
                              End Function))
        ' TimeSpan prints one second as 00:00:01, and WriteLine ends the line with
        ' Environment.NewLine.
        Assert.Contains("Vibrate for 00:00:01" & Environment.NewLine, Lines)
    End Sub

    <Fact>
    Public Sub NextLevelFollows150FramesAfterTheLastTarget()
        Player.Play(Iterator Function(pl)
                        For Each f In pl.NewGameUnderNoFire() : Yield f : Next
                        ' The howitzer is already knocked out, so destroying the only bunker
                        ' clears every level-one target.
                        pl.Read(Of List(Of BuildingClass))("BuildingArray")(0).Destroyed = True
                        Dim Jet As JetClass = pl.Jet()
                        ' After 150 frames the level is still 1 and changes on the 151st. Level
                        ' row (2, 1, 1, 1) brings one AA gun and a fresh bunker, while the jet
                        ' object carries over.
                        For Each f In pl.Frames(150) : Yield f : Next
                        Assert.Equal(1, pl.Read(Of Levels.Level)("CurrentLevel").Number)
                        Yield 0
                        Assert.Equal(Levels.GetLevelInfo(2), pl.Read(Of Levels.Level)("CurrentLevel"))
                        Assert.Single(pl.Read(Of List(Of AAClass))("AAArray"))
                        Assert.False(pl.Read(Of List(Of BuildingClass))("BuildingArray")(0).Destroyed)
                        Assert.Same(Jet, pl.Jet())
                    End Function)
    End Sub

    <Fact>
    Public Sub GameOverSavesTheScoreAndShowsTheTopFive()
        ' Starts from an empty score file, then stores six scores in the pipe-separated form that
        ' ReadScores returns.
        Player.ClearScores()
        Scores.WriteScore("300|1200|50|900|700|2000|")
        Player.Play(Iterator Function(pl)
                        For Each f In pl.NewGameUnderNoFire() : Yield f : Next
                        For Each f In pl.BombBunker() : Yield f : Next
                        Dim Score As Integer = pl.Read(Of Integer)("Score")
                        ' GameOver steers each jet into the ground at Y 395 until Lives reaches 0.
                        For Each f In pl.GameOver() : Yield f : Next
                        ' The new score is appended after the stored ones, not sorted into them.
                        Assert.Equal("300|1200|50|900|700|2000|" & Score & "|", Scores.ReadScores())
                        ' The list shown is highest first. For this order the bomb score must lie
                        ' between 1200 and 2000, and 300 and 50 drop out of the top five.
                        Assert.Equal({"2000", Score.ToString(), "1200", "900", "700"}, pl.Read(Of String())("Scores").Take(5))
                        For Each f In pl.Frames(2) : Yield f : Next
                    End Function)
    End Sub

    <Fact>
    Public Sub BackOnGameOverStartsANewGame()
        Player.ClearScores()
        ' Finished must be true: Back on the game over screen starts a new game instead of ending
        ' the program.
        Assert.True(Player.Play(Iterator Function(pl)
                        For Each f In pl.NewGame() : Yield f : Next
                        For Each f In pl.GameOver() : Yield f : Next
                        ' Back is held for three frames, as a finger holds it.
                        For Held As Integer = 1 To 3
                            ' PressBack holds the button for the next frame only, so it is pressed
                            ' again on each frame.
                            pl.Input.PressBack()
                            Yield 0
                        Next
                        Yield 0
                        Assert.Equal("Game", pl.Read(Of String)("MenuState"))
                        Assert.Equal(2, pl.Read(Of Integer)("Lives"))
                        Assert.Equal(1, pl.Read(Of Levels.Level)("CurrentLevel").Number)
                    End Function).Finished)
    End Sub

    <Fact>
    Public Sub BackWhilePlayingPausesAndResumeGoesOn()
        ' Finished must be true, so neither Back press ends the program.
        Assert.True(Player.Play(Iterator Function(pl)
                        For Each f In pl.NewGameUnderNoFire() : Yield f : Next
                        For Each f In pl.BombBunker() : Yield f : Next
                        pl.Input.PressBack()
                        Yield 0
                        Yield 0
                        Assert.Equal("Main", pl.Read(Of String)("MenuState"))
                        Dim Score As Integer = pl.Read(Of Integer)("Score")
                        Dim Lives As Integer = pl.Read(Of Integer)("Lives")
                        Dim Bunkers As List(Of BuildingClass) = pl.Read(Of List(Of BuildingClass))("BuildingArray")
                        ' Pressed on (400, 130), the spot that starts a new game from the menu,
                        ' here resumes play: score, lives and the same bunker list with its
                        ' destroyed bunker are all kept.
                        pl.Input.Touch(New Vector2(400, 130), TouchLocationState.Pressed)
                        Yield 0
                        Assert.Equal("Game", pl.Read(Of String)("MenuState"))
                        Assert.Equal(Score, pl.Read(Of Integer)("Score"))
                        Assert.Equal(Lives, pl.Read(Of Integer)("Lives"))
                        Assert.True(Bunkers(0).Destroyed)
                        Assert.Same(Bunkers, pl.Read(Of List(Of BuildingClass))("BuildingArray"))

                        ' Back held for three frames pauses, and the menu does not take it as a
                        ' second press.
                        pl.Input.Touch(New Vector2(400, 130), TouchLocationState.Released)
                        Yield 0
                        For Held As Integer = 1 To 3
                            pl.Input.PressBack()
                            Yield 0
                        Next
                        Yield 0
                        Assert.Equal("Main", pl.Read(Of String)("MenuState"))
                    End Function).Finished)
    End Sub

    <Fact>
    Public Sub BackOnTheMainMenuEndsTheProgram()
        Dim p = Player.Play(Iterator Function(pl)
                                ' Back is pressed only after the first frame has run.
                                Yield 0
                                pl.Input.PressBack()
                                For Each f In pl.Frames(30) : Yield f : Next
                            End Function)
        ' Finished is false: the game exited before the 30 frames ran out, so Back on the main
        ' menu ended the program.
        Assert.False(p.Finished)
    End Sub

    <Fact>
    Public Sub RateShowsTheReviewPage()
        ' Tapping (300, 270) on the main menu, with no game started, opens the review page, which
        ' shows up as its console line.
        Dim Lines As String = Console(Sub() Player.Play(Function(pl) pl.Tap(300, 270)))
        Assert.Contains("review page", Lines)
    End Sub

    <Fact>
    Public Sub AdComponentIsAddedAndAsked()
        Player.Play(Iterator Function(pl)
                        Yield 0
                        ' Current is shared and is set by each Initialize, so finding it in this
                        ' game's Components shows that this game made and added it. The Ad field
                        ' must hold a DrawableAd.
                        Assert.Contains(Microsoft.Advertising.Mobile.Xna.AdGameComponent.Current, pl.Game.Components)
                        Assert.IsType(Of Microsoft.Advertising.Mobile.Xna.DrawableAd)(pl.Read(Of Object)("Ad"))
                    End Function)
    End Sub
End Class
