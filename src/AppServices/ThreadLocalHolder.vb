Namespace GeneratedTemplates.GeneratedHelpers

    ''' <summary>
    ''' Keeps one instance of T per thread and creates it on first use.
    ''' </summary>
    Friend NotInheritable Class ThreadLocalHolder(Of T As New)

        <ThreadStatic()>
        Private Shared s_Value As T

        Friend Function GetOrCreate() As T
            If s_Value Is Nothing Then s_Value = New T()
            Return s_Value
        End Function

    End Class

End Namespace
