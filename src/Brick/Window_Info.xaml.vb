' Shows the stored registration number, or "Unregistered" when it is empty or still the
' placeholder text. When the window closes, AppState.InfoWindow is cleared.
Imports System.Windows
Imports Ceashakr
Imports Helpers

Namespace Brick
Public Class Window_Info

    Private Sub Window_Info_Closed(sender As Object, e As EventArgs) Handles Me.Closed

        AppState.InfoWindow = Nothing

    End Sub

    Private Sub Window_Info_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        'Gère le numéro d'enregistrement
        If AppState.RegistrationNumber <> "" And AppState.RegistrationNumber <> "Registration number" Then
            Lbl_Reg.Content = AppState.RegistrationNumber
        Else
            Lbl_Reg.Content = "Unregistered"
        End If

    End Sub

    Private Sub Hyperlink_Click(sender As Object, e As RoutedEventArgs)

        ' The click is passed straight on, with its sender and arguments, to the shared link
        ' handler.
        AppState.Lien_Web(sender, e)

    End Sub

End Class
End Namespace
