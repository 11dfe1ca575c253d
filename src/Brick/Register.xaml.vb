Namespace Brick
''' <summary>
''' Registration window: the licence must be accepted (RadioButton1) before Accept stores the key,
''' and Register hands the key to the registration server.
''' </summary>
Partial Public Class Register
    Inherits System.Windows.Window

    Private Sub Register_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Helpers.AppState.RegisterWindow = Nothing
    End Sub

    Private Sub RadioButton1_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles RadioButton1.Checked
        Btn_LAccept.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Not accepting the licence blocks both buttons again.
    ''' </summary>
    Private Sub RadioButton2_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles RadioButton2.Checked
        Btn_LAccept.IsEnabled = False
        Btn_Reg.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Stores the key with the saved settings (written when the main window saves them), so the
    ''' window opens with it and the licence choice fixed next time.
    ''' </summary>
    Private Sub Btn_LAccept_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Btn_LAccept.Click
        Helpers.AppState.SecStoneMemory.myinf1 = TB_IKey.Text
        Btn_Reg.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Only a registration number returned by the registration server registers the program.
    ''' </summary>
    Private Sub Btn_Reg_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Btn_Reg.Click
        Dim number As String = RegistrationServer.CheckKey(TB_IKey.Text)
        If number <> "" Then
            Helpers.AppState.RegistrationNumber = number
            Close()
        Else
            System.Windows.MessageBox.Show("Registration refused.", Title)
        End If
    End Sub

End Class
End Namespace
