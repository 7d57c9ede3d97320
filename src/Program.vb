''' <summary>
''' Runs Game1 with PhoneInput added to its components, disposing the game afterward.
''' </summary>
Module Program
    Sub Main()
        Using game As New Game1()
            game.Components.Add(New PhoneInput(game))
            game.Run()
        End Using
    End Sub
End Module
