' Starts the WPF application from its own shared Main and shows the brick window. Any exception
' that the dispatcher does not handle appears in a message box.
Namespace Brick
Public Class Application

#Region "Catch All Exceptions"

    Private Sub Application_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        ' e.Handled stays False, so the exception keeps propagating after the box closes, and WPF
        ' then ends the application.
        MsgBox(e.Exception.ToString)

    End Sub

#End Region

    '----------------------------------------------------------
    '   Shared Sub Main. Runs the application
    '----------------------------------------------------------
    Shared Sub Main()
        Dim app As New Application

        app.InitializeComponent()
        app.Run(New Window_Brick)
    End Sub
End Class
End Namespace
