<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Plays a real Game1, joined with the phone-input stand-in as Program joins it. The script is the
''' player: each Yield lets one frame pass. Finished tells whether the script ran to its end.
''' </summary>
Public Class Player
    Inherits GameComponent

    Public Input As PhoneInput
    Public Finished As Boolean
    Private Script As IEnumerator(Of Integer)

    Private Sub New(ByVal game As Game1)
        MyBase.New(game)
    End Sub

    Public Shared Function Play(ByVal script As Func(Of Player, IEnumerable(Of Integer))) As Player
        Dim player As Player
        Try
            Using game As New Game1()
                player = New Player(game) With {.Input = New PhoneInput(game)}
                game.Components.Add(player.Input)
                player.Script = script(player).GetEnumerator()
                game.Components.Add(player)
                ' Every counter counts frames, so the frames may run as fast as they can.
                game.IsFixedTimeStep = False
                game.Run()
            End Using
        Finally
            ' MonoGame runs one game a process: it would not open its closed sound system again,
            ' and would free the closed game's OpenGL context in the next game.
            Dim SystemState As FieldInfo = GetType(Audio.SoundEffect).GetField("_systemState", BindingFlags.NonPublic Or BindingFlags.Static)
            SystemState.SetValue(Nothing, [Enum].ToObject(SystemState.FieldType, 0))
            CType(GetType(Graphics.GraphicsDevice).GetField("_disposeContexts", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of IntPtr)).Clear()
        End Try
        Return player
    End Function

    Public Overrides Sub Update(ByVal gameTime As GameTime)
        If Not Script.MoveNext() Then
            Finished = True
            Game.Exit()
        End If
    End Sub

    ''' <summary>
    ''' A private field of Game1.
    ''' </summary>
    Public Function Read(Of T)(ByVal name As String) As T
        Return GetType(Game1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Game)
    End Function

    Public Function Jet() As JetClass
        Return Read(Of JetClass)("JET")
    End Function

    Public Iterator Function Frames(ByVal count As Integer) As IEnumerable(Of Integer)
        For counting As Integer = 1 To count
            Yield 0
        Next
    End Function

    Public Iterator Function WaitFor(ByVal condition As Func(Of Boolean)) As IEnumerable(Of Integer)
        For counting As Integer = 1 To 3000
            If condition() Then
                Return
            End If
            Yield 0
        Next
        Assert.Fail("3000 frames passed")
    End Function

    ''' <summary>
    ''' The finger is down in one frame, lifted in the next, and off the screen in the third.
    ''' </summary>
    Public Iterator Function Tap(ByVal X As Single, ByVal Y As Single) As IEnumerable(Of Integer)
        Input.Touch(New Vector2(X, Y), TouchLocationState.Pressed)
        Yield 0
        Input.Touch(New Vector2(X, Y), TouchLocationState.Released)
        Yield 0
        Yield 0
    End Function

    Public Function NewGame() As IEnumerable(Of Integer)
        Return Tap(400, 130)
    End Function

    ''' <summary>
    ''' A new game whose howitzer is knocked out before its first shot, so that no stray shot downs
    ''' the jet while a test plays.
    ''' </summary>
    Public Iterator Function NewGameUnderNoFire() As IEnumerable(Of Integer)
        Input.Touch(New Vector2(400, 130), TouchLocationState.Pressed)
        Yield 0
        Read(Of List(Of HowClass))("HowArray")(0).Destroyed = True
        Input.Touch(New Vector2(400, 130), TouchLocationState.Released)
        Yield 0
        Yield 0
    End Function

    ''' <summary>
    ''' Waits for the jet to pass over the bunker, turns it straight down and drops a bomb.
    ''' </summary>
    Public Iterator Function BombBunker() As IEnumerable(Of Integer)
        Dim Bunker As BuildingClass = Read(Of List(Of BuildingClass))("BuildingArray")(0)
        For Each f In WaitFor(Function() Math.Abs(Jet().Position.X - Bunker.Position.X - 25) < 3) : Yield f : Next
        For Each f In Tap(Jet().Position.X, Jet().Position.Y + 100) : Yield f : Next
        For Each f In Tap(100, 440) : Yield f : Next
        For Each f In WaitFor(Function() Bunker.Destroyed) : Yield f : Next
    End Function

    ''' <summary>
    ''' Once the howitzer is well on the screen and the jet flies, turns the jet toward where the
    ''' howitzer will be when a shot gets there, and fires the gun along that heading.
    ''' </summary>
    Public Iterator Function ShootHowitzer() As IEnumerable(Of Integer)
        Dim How As HowClass = Read(Of List(Of HowClass))("HowArray")(0)
        For Each f In WaitFor(Function() How.inPlay And How.Position.X > 200 And How.Position.X < 550 And (Not Jet().Falling Or Not Read(Of Boolean)("Alive"))) : Yield f : Next
        If Not Read(Of Boolean)("Alive") Then
            For Each f In Tap(400, 100) : Yield f : Next
        End If
        Dim Center As Single = How.Position.X + 25
        Dim Frames As Single = Vector2.Distance(Jet().Position, New Vector2(Center, 350)) / 12 + 4
        For Each f In Tap(Center + How.velocity.X * Frames, 350) : Yield f : Next
        For Each f In Tap(700, 440) : Yield f : Next
        For Each f In WaitFor(Function() How.Destroyed) : Yield f : Next
    End Function

    ''' <summary>
    ''' Turns the jet into the ground, and each new one after it, until no life is left.
    ''' </summary>
    Public Iterator Function GameOver() As IEnumerable(Of Integer)
        For Jets As Integer = 1 To 3
            If Read(Of Integer)("Lives") = 0 Then
                Return
            End If
            If Not Read(Of Boolean)("Alive") Then
                For Each f In Tap(400, 100) : Yield f : Next
            End If
            For Each f In Tap(Jet().Position.X, 395) : Yield f : Next
            For Each f In WaitFor(Function() Not Read(Of Boolean)("Alive")) : Yield f : Next
        Next
        Assert.Equal(0, Read(Of Integer)("Lives"))
    End Function

    ''' <summary>
    ''' Empties scores.scr in the isolated store of the test run, which is not the game's own.
    ''' </summary>
    Public Shared Sub ClearScores()
        Dim Store As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication()
        If Store.FileExists("scores.scr") Then
            Store.DeleteFile("scores.scr")
        End If
    End Sub
End Class
