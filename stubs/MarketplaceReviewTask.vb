' Stand-in for the phone store's review page (Microsoft.Phone.Tasks.MarketplaceReviewTask):
' showing it writes one console line.
Namespace Microsoft.Phone.Tasks

    Public Class MarketplaceReviewTask

        Public Sub Show()
            Console.WriteLine("The store's review page for this game would open now.")
        End Sub
    End Class

End Namespace
