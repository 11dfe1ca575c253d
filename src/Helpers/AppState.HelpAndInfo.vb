Namespace Helpers
Partial Public Module AppState

    ''' <summary>
    ''' The open help window, or Nothing. HelpWindow clears it when it closes.
    ''' </summary>
    Public HelpWin As Brick.HelpWindow

    ''' <summary>
    ''' The help topics, read by HelpWindow from the file at Chemin_Help.
    ''' </summary>
    Public L_Help As Brick.Class_Helps

    ''' <summary>
    ''' The help data file (Class_Helps XML) in the data folder.
    ''' </summary>
    Public ReadOnly Property Chemin_Help As String
        Get
            Return DataFolder & "Help.xml"
        End Get
    End Property

    ''' <summary>
    ''' The open info window, or Nothing. Window_Info clears it when it closes.
    ''' </summary>
    Public InfoWindow As Brick.Window_Info

    ''' <summary>
    ''' The open register window, or Nothing. Register clears it when it closes.
    ''' </summary>
    Public RegisterWindow As Brick.Register

    ''' <summary>
    ''' Set only from the registration server's answer; unset, the info window shows "Unregistered".
    ''' </summary>
    Public RegistrationNumber As String

    ''' <summary>
    ''' Opens the clicked hyperlink's address in the default browser. A link without an address
    ''' opens nothing.
    ''' </summary>
    Public Sub Lien_Web(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim link As System.Windows.Documents.Hyperlink = TryCast(sender, System.Windows.Documents.Hyperlink)
        If link Is Nothing OrElse link.NavigateUri Is Nothing Then Exit Sub
        Process.Start(New ProcessStartInfo(link.NavigateUri.AbsoluteUri) With {.UseShellExecute = True})
    End Sub

End Module
End Namespace
