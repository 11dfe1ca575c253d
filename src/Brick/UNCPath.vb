' Resolves a mapped drive letter to its network path through the Windows WNetGetConnection API.
' Any failure to read the result gives an empty string.
Imports System.IO.Directory
Imports System.IO.File
Namespace Brick
Public Class UNCPath
    Private Declare Function WNetGetConnection Lib "mpr.dll" Alias "WNetGetConnectionA" (ByVal lpLocalName As String, ByVal lpRemoteName As String, ByRef lpnLength As Integer) As Integer
    Friend Shared Function GetNetworkName(ByVal e As String) As String
        Dim intP2 As Integer
        Dim intresult As Integer
        Dim strP1 As String
        Dim returnstring As String = ""
        intP2 = 1024
        strP1 = New String(" "c, intP2)
        Dim E1 As String = Microsoft.VisualBasic.Strings.Replace(e, ":", "")
        intresult = WNetGetConnection(E1, strP1, intP2)
        Try
            ' The API fills the 1024-space buffer with a null-terminated name. If there is no
            ' null, IndexOf returns -1, Substring throws, and "" is returned.
            returnstring = strP1.Substring(0, strP1.IndexOf(Chr(0)))
        Catch ex As Exception

        End Try
        Return returnstring
    End Function
End Class
End Namespace
