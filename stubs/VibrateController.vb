' Stand-in for the phone's vibration motor (Microsoft.Devices.VibrateController): a vibration
' writes one console line with its duration.
Namespace Microsoft.Devices

    Public Class VibrateController

        Public Shared ReadOnly Property [Default] As New VibrateController()

        Public Sub Start(ByVal duration As TimeSpan)
            Console.WriteLine("Vibrate for " & duration.ToString())
        End Sub
    End Class

End Namespace
