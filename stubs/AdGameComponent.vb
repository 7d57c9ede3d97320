' Stand-in for the phone ad service's XNA component (Microsoft.Advertising.Mobile.Xna): it is
' created and added to the game like the real one, but fetches and shows no ad.

Namespace Microsoft.Advertising.Mobile.Xna

    Public Class AdGameComponent
        Inherits DrawableGameComponent

        Public Shared Property Current As AdGameComponent

        Private Sub New(ByVal game As Game)
            MyBase.New(game)
        End Sub

        Public Shared Shadows Sub Initialize(ByVal game As Game, ByVal applicationId As String)
            Current = New AdGameComponent(game)
        End Sub

        Public Function CreateAd(ByVal adUnitId As String, ByVal area As Rectangle, ByVal rotationEnabled As Boolean) As DrawableAd
            Return New DrawableAd()
        End Function
    End Class

    ''' <summary>
    ''' An ad that is never shown.
    ''' </summary>
    Public Class DrawableAd
    End Class

End Namespace
