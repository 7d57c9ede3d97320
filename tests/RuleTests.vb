''' <summary>
''' The rules that the jobs rest on.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub LevelTableEndsAtNine()
        ' Each tuple is (Number, AA, Bunker, How) and is compared with the returned level through
        ' tuple equality. Level 4, for example, has 1 AA gun, 2 bunkers and 3 howitzers.
        Dim Table = {(1, 0, 1, 1), (2, 1, 1, 1), (3, 1, 1, 2), (4, 1, 2, 3), (5, 2, 2, 3), (6, 3, 2, 3), (7, 3, 3, 3), (8, 3, 3, 4), (9, 4, 3, 4)}
        For Each Row In Table
            Dim Info As Levels.Level = Levels.GetLevelInfo(Row.Item1)
            Assert.Equal(Row, (Info.Number, Info.AA, Info.Bunker, Info.How))
        Next
        ' Past nine, GetLevelInfo returns a default Level rather than failing.
        Assert.Equal(New Levels.Level(), Levels.GetLevelInfo(10))
    End Sub

    <Fact>
    Public Sub ScoresAreAppendedAndReadBack()
        Player.ClearScores()
        Assert.Equal("", Scores.ReadScores())
        Scores.WriteScore("300|")
        ' Each write appends its text as given, separator included, and with no file ReadScores
        ' gives an empty string.
        Scores.WriteScore("1200|")
        Assert.Equal("300|1200|", Scores.ReadScores())
    End Sub

    <Fact>
    Public Sub BombSlowsFallsAndBurnsOnceAtTheGround()
        Dim Bomb As New BombClass(Nothing, New Vector2(100, 330), New Vector2(-1, 9.95), Vector2.Zero, 1, 2, Nothing, 0)
        ' One Update moves the X speed from -1 to -0.9 and the Y speed from 9.95 to 10.05.
        Bomb.Update()
        Assert.Equal(New Vector2(-0.9, 10.05), Bomb.velocity)
        Assert.Equal(0, Bomb.State)
        ' The second Update leaves the Y speed at 10.05, and the position after it is where the
        ' bomb stays.
        Bomb.Update()
        Assert.Equal(10.05, Bomb.velocity.Y, 3)
        Dim Landed As Vector2 = Bomb.Position
        ' State becomes 1 on the next Update and 2 on the one after, so state 1 lasts a single
        ' Update.
        Bomb.Update()
        Assert.Equal(1, Bomb.State)
        Bomb.Update()
        Assert.Equal(2, Bomb.State)
        ' Decay reads 30 once State is 2 and drops by one per Update. The extra Update below shows
        ' it stops at 0 while the bomb stays put.
        For counting As Integer = 1 To 30
            Assert.Equal(31 - counting, Bomb.Decay)
            Bomb.Update()
        Next
        Bomb.Update()
        Assert.Equal(0, Bomb.Decay)
        Assert.Equal(2, Bomb.State)
        Assert.Equal(Landed, Bomb.Position)
    End Sub

    <Fact>
    Public Sub BulletFliesStraightAndBurnsOnceAtTheGround()
        Dim Bullet As New BulletClass(Nothing, New Vector2(100, 340), New Vector2(1, 3), Vector2.Zero, 1, 2, Nothing, 0, True)
        ' Each Update moves the bullet by twice its velocity: (100 + 2×1, 340 + 2×3) = (102, 346).
        Bullet.Update()
        Assert.Equal(New Vector2(102, 346), Bullet.Position)
        ' The bullet reaches (104, 352) still at State 0. State turns 1 on the third Update and 2
        ' by the fifth, with no further movement.
        Bullet.Update()
        Assert.Equal(0, Bullet.State)
        Bullet.Update()
        Assert.Equal(1, Bullet.State)
        Bullet.Update()
        Bullet.Update()
        Assert.Equal(2, Bullet.State)
        Assert.Equal(New Vector2(104, 352), Bullet.Position)
    End Sub

    <Fact>
    Public Sub JetBouncesOffTheEdgesAndMirrorsItsHeading()
        ' At X 798 the jet turns back: X velocity becomes -6 and angle 30 becomes 180 - 30 = 150.
        ' From X -1, angle -30 becomes -150 and X velocity becomes 6.
        Dim Jet As New JetClass(Nothing, New Vector2(798, 100), Vector2.Zero, Vector2.Zero, 1, 6, Nothing) With {.Angle = 30}
        Jet.Update()
        Assert.Equal(-6, Jet.velocity.X)
        Assert.Equal(150, Jet.Angle)
        Jet.Position.X = -1
        Jet.Angle = -30
        Jet.Update()
        Assert.Equal(6, Jet.velocity.X)
        Assert.Equal(-150, Jet.Angle)

        ' At the top edge the Y velocity flips from -6 to 6 and the angle is negated, -120 to 120
        ' and -30 to 30.
        Jet = New JetClass(Nothing, New Vector2(400, 1), Vector2.Zero, Vector2.Zero, 1, 0, Nothing) With {.velocity = New Vector2(0, -6), .Angle = -120}
        Jet.Update()
        Assert.Equal(6, Jet.velocity.Y)
        Assert.Equal(120, Jet.Angle)
        Jet.Velocity.Y = -6
        Jet.Position.Y = 1
        Jet.Angle = -30
        Jet.Update()
        Assert.Equal(30, Jet.Angle)
    End Sub

    <Fact>
    Public Sub FallingJetDivesToTheGroundAndStops()
        Dim Jet As New JetClass(Nothing, New Vector2(400, 100), Vector2.Zero, Vector2.Zero, 1, 6, Nothing) With {.Falling = True}
        ' The first falling Update moves the jet 6 in X, then shifts 0.1 of its velocity from X to
        ' Y, giving (5.9, 0.1), with angle 180.
        Jet.Update()
        Assert.Equal(New Vector2(406, 100), Jet.Position)
        Assert.Equal(5.9, Jet.velocity.X, 3)
        Assert.Equal(0.1, Jet.velocity.Y, 3)
        Assert.Equal(180, Jet.Angle)
        Dim Timers As New List(Of Integer) From {Jet.Timer}
        For counting As Integer = 1 To 5
            Jet.Update()
            Timers.Add(Jet.Timer)
        Next
        ' Timer reads 4 after the first Update, counts down to 0, then starts again at 4, a cycle
        ' of five Updates.
        Assert.Equal({4, 3, 2, 1, 0, 4}, Timers)
        For counting As Integer = 1 To 200
            Jet.Update()
        Next
        Dim Down As Vector2 = Jet.Position
        ' After 200 more Updates the jet is at or below Y 350, and one more Update leaves it in
        ' place.
        Assert.True(Down.Y >= 350)
        Jet.Update()
        Assert.Equal(Down, Jet.Position)
    End Sub

    ''' <summary>
    ''' Updates until the gun shoots again, after its last shot was taken.
    ''' </summary>
    Private Shared Function Wait(ByVal update As Action, ByVal shooting As Func(Of Boolean)) As Integer
        ' Counts Updates until shooting reports True or more than 1000 have passed. A result of
        ' 1001 means the gun never shot.
        Dim Updates As Integer = 0
        Do
            update()
            Updates += 1
        Loop Until shooting() Or Updates > 1000
        Return Updates
    End Function

    <Fact>
    Public Sub AAGunCountsDownOnlyWhileItsShotIsTaken()
        Dim AA As New AAClass(Nothing, New Vector2(100, 300), Vector2.Zero, Vector2.Zero, 1, 0, Nothing, 0)
        AA.Update()
        Assert.True(AA.Shooting)
        For counting As Integer = 1 To 200
            AA.Update()
        Next
        ' Shooting stayed True for 200 Updates. Once it is cleared, the next shot still comes
        ' after 31, 61, 91 or 121 Updates, one more than a multiple of 30.
        AA.Shooting = False
        Assert.Contains(Wait(AddressOf AA.Update, Function() AA.Shooting), {31, 61, 91, 121})
        AA.Shooting = False
        ' A destroyed gun never sets Shooting again, so Wait runs to its limit of 1001.
        AA.Destroyed = True
        Assert.Equal(1001, Wait(AddressOf AA.Update, Function() AA.Shooting))
    End Sub

    <Fact>
    Public Sub HowitzerCountsDownAndTurnsAtTheEdges()
        Dim How As New HowClass(Nothing, New Vector2(900, 330), New Vector2(2, 0), Vector2.Zero, 1, 0, Nothing, 0)
        How.Update()
        Assert.True(How.Shooting)
        How.Shooting = False
        Assert.Contains(Wait(AddressOf How.Update, Function() How.Shooting), {31, 61, 91, 121, 151, 181, 211})
        ' Off the screen it turns only past 1800, and once in play past the screen's edges.
        Assert.Equal(2, How.velocity.X)
        ' Just past 1800 the howitzer turns back to -2, though it is still off the screen.
        How.Position.X = 1801
        How.Update()
        Assert.Equal(-2, How.velocity.X)
        How.Position.X = 400
        How.Update()
        Assert.True(How.inPlay)
        How.Position.X = -1
        How.Update()
        Assert.Equal(2, How.velocity.X)
    End Sub

    Private Shared Function Touched(ByVal zone As String, ParamArray ByVal where() As Object) As Boolean
        ' GetUninitializedObject makes a Game1 without running its constructor, so each zone
        ' method runs with every field at its default.
        Dim Game As Object = Runtime.CompilerServices.RuntimeHelpers.GetUninitializedObject(GetType(Game1))
        Return GetType(Game1).GetMethod(zone, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Game, where)
    End Function

    <Fact>
    Public Sub TouchZonesLeaveOutTheirEdges()
        ' PrimaryClicked is true at (1, 401) but false at X 0, X 250 and Y 400, so those edges lie
        ' outside. BombBunker's (100, 440) lies inside.
        Assert.True(Touched("PrimaryClicked", 1.0F, 401.0F))
        Assert.False(Touched("PrimaryClicked", 0.0F, 440.0F))
        Assert.False(Touched("PrimaryClicked", 250.0F, 440.0F))
        Assert.False(Touched("PrimaryClicked", 100.0F, 400.0F))
        ' SecondaryClicked leaves out X 551 and Y 480, and ShootHowitzer's (700, 440) is inside.
        Assert.True(Touched("SecondaryClicked", 552.0F, 479.0F))
        Assert.False(Touched("SecondaryClicked", 551.0F, 440.0F))
        Assert.False(Touched("SecondaryClicked", 700.0F, 480.0F))
        Assert.True(Touched("SoundClicked", 731.0F, 11.0F))
        Assert.False(Touched("SoundClicked", 730.0F, 30.0F))
        Assert.False(Touched("SoundClicked", 760.0F, 60.0F))
        ' The rectangle spans X 250 to 550 and Y 80 to 180. TouchedIn rejects the right edge at
        ' 550 and also the top edge at 80, which Rectangle.Contains would count as inside.
        Dim NewGame As New Rectangle(250, 80, 300, 100)
        Assert.True(Touched("TouchedIn", New Vector2(251, 179), NewGame))
        Assert.False(Touched("TouchedIn", New Vector2(550, 130), NewGame))
        Assert.False(Touched("TouchedIn", New Vector2(400, 80), NewGame))
    End Sub
End Class
