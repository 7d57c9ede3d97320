' Stand-in for the phone's touch screen and hardware Back key on a desktop. In each Update the
' left mouse button's press, hold and release become one touch's Pressed, Moved and Released, and
' one press of Escape is the Back button pressed for exactly one frame, as the phone reports it.
' Touch and PressBack offer the same two inputs to a caller.

Public Class PhoneInput
    Inherits GameComponent

    ' The SDL that MonoGame loads. Its virtual game controller is what GamePad reads as PlayerIndex.One.
    Private Const Sdl As String = "libSDL2-2.0.so.0"
    Private Const GameControllerType As Integer = 1
    Private Const BackButton As Integer = 4

    <DllImport(Sdl)>
    Private Shared Function SDL_JoystickAttachVirtual(ByVal type As Integer, ByVal naxes As Integer, ByVal nbuttons As Integer, ByVal nhats As Integer) As Integer
    End Function
    <DllImport(Sdl)>
    Private Shared Function SDL_JoystickOpen(ByVal deviceIndex As Integer) As IntPtr
    End Function
    <DllImport(Sdl)>
    Private Shared Function SDL_JoystickSetVirtualButton(ByVal joystick As IntPtr, ByVal button As Integer, ByVal value As Byte) As Integer
    End Function

    ' MonoGame has no public way to add a touch, so its own internal TouchPanel.AddEvent is used.
    Private Shared ReadOnly AddEvent As MethodInfo = GetType(TouchPanel).GetMethod("AddEvent", BindingFlags.NonPublic Or BindingFlags.Static, Nothing, {GetType(Integer), GetType(TouchLocationState), GetType(Vector2)}, Nothing)

    Private ReadOnly Joystick As IntPtr
    Private MouseWasDown As Boolean
    Private EscapeWasDown As Boolean
    Private BackHeld As Boolean

    ''' <summary>
    ''' Made after the game, so that SDL is up and the controller is the game's first.
    ''' </summary>
    Public Sub New(ByVal game As Game)
        MyBase.New(game)
        Joystick = SDL_JoystickOpen(SDL_JoystickAttachVirtual(GameControllerType, 6, 15, 0))
    End Sub

    Public Sub Touch(ByVal position As Vector2, ByVal state As TouchLocationState)
        AddEvent.Invoke(Nothing, New Object() {1, state, position})
    End Sub

    ''' <summary>
    ''' Back reads Pressed in the next frame only.
    ''' </summary>
    Public Sub PressBack()
        SDL_JoystickSetVirtualButton(Joystick, BackButton, 1)
        BackHeld = True
    End Sub

    Public Overrides Sub Update(ByVal gameTime As GameTime)
        If BackHeld Then
            SDL_JoystickSetVirtualButton(Joystick, BackButton, 0)
            BackHeld = False
        End If
        Dim EscapeDown As Boolean = Keyboard.GetState().IsKeyDown(Keys.Escape)
        If EscapeDown And Not EscapeWasDown Then
            PressBack()
        End If
        EscapeWasDown = EscapeDown

        Dim MouseState As MouseState = Mouse.GetState()
        Dim MouseDown As Boolean = MouseState.LeftButton = ButtonState.Pressed
        Dim Position As New Vector2(MouseState.X, MouseState.Y)
        If MouseDown Then
            Touch(Position, If(MouseWasDown, TouchLocationState.Moved, TouchLocationState.Pressed))
        ElseIf MouseWasDown Then
            Touch(Position, TouchLocationState.Released)
        End If
        MouseWasDown = MouseDown
    End Sub
End Class
