' Supplies application-wide service objects: the running application cast to Brick.Application,
' plus a computer, user, log and window-collection object. Each of the last four is held by a
' ThreadSafeObjectProvider that creates it on first request, one per thread. WindowCollection
' carries a MyGroupCollection attribute tying it to Window subclasses, so each window's
' default-instance getter goes through Create__Instance__ and its setter through
' Dispose__Instance__. A per-thread table guards against a window re-entering its own creation.
Namespace AppServices

    ''' <summary>
    ''' HideModuleName lets callers use these members without writing the module name in front.
    ''' </summary>
    <HideModuleName()>
    Friend Module MyServices

        ''' <summary>
        ''' Each holder keeps a separate instance per thread, so objects fetched on different
        ''' threads are different objects.
        ''' </summary>
        Private _computerHolder As New Global.My.MyProject.ThreadSafeObjectProvider(Of Microsoft.VisualBasic.Devices.Computer)()
        Private _userHolder As New Global.My.MyProject.ThreadSafeObjectProvider(Of Microsoft.VisualBasic.ApplicationServices.User)()
        Private _windowsHolder As New Global.My.MyProject.ThreadSafeObjectProvider(Of WindowCollection)()
        Private _logHolder As New Global.My.MyProject.ThreadSafeObjectProvider(Of Microsoft.VisualBasic.Logging.Log)()

        Friend Function GetApplication() As Brick.Application
            ' CType throws InvalidCastException when the current application is some other
            ' Application type, and yields Nothing when no application exists.
            Return CType(System.Windows.Application.Current, Brick.Application)
        End Function

        Friend Function GetComputer() As Microsoft.VisualBasic.Devices.Computer
            Return _computerHolder.GetInstance
        End Function

        Friend Function GetUser() As Microsoft.VisualBasic.ApplicationServices.User
            Return _userHolder.GetInstance
        End Function

        Friend Function GetLog() As Microsoft.VisualBasic.Logging.Log
            Return _logHolder.GetInstance
        End Function

        <DebuggerHidden()>
        Friend Function GetWindows() As WindowCollection
            Return _windowsHolder.GetInstance
        End Function

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        <MyGroupCollection("System.Windows.Window", "Create__Instance__", "Dispose__Instance__", "My.MyWpfExtenstionModule.Windows")>
        Friend NotInheritable Class WindowCollection

            <ThreadStatic()>
            Private Shared s_WindowBeingCreated As Hashtable

            <DebuggerHidden()>
            Private Shared Function Create__Instance__(Of T As {New, System.Windows.Window})(ByVal Instance As T) As T
                ' A non-Nothing instance is returned unchanged, so an existing default window is
                ' reused.
                If Instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            ' Reached when a window's constructor asks for its own default
                            ' instance; throwing here stops endless recursion.
                            Throw New InvalidOperationException("The window is already being created.")
                        End If
                    Else
                        s_WindowBeingCreated = New Hashtable()
                    End If
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T()
                    Finally
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return Instance
                End If
            End Function

            <DebuggerHidden()>
            Private Sub Dispose__Instance__(Of T As System.Windows.Window)(ByRef instance As T)
                ' Clears only the reference passed in; the window is not closed here, and the next
                ' getter call builds a new one.
                instance = Nothing
            End Sub

            <DebuggerHidden()>
            <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
            Public Sub New()
                MyBase.New()
            End Sub

            <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function

            <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode()
            End Function

            <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
            Friend Function GetWrappedType() As Type
                ' Returns WindowCollection itself, not any window type.
                Return GetType(WindowCollection)
            End Function

            <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function ToString() As String
                Return MyBase.ToString()
            End Function

        End Class

    End Module

End Namespace
