' Builds a help tree from a list of help entries and shows the selected entry's document in a
' browser control. On load, the list is deserialized from the data folder when the help file
' exists, or starts empty otherwise. Entries with ParentId 0 become root nodes, and LoadChildren
' recursively attaches every entry whose ParentId matches a node's Id. Each node's Tag carries a
' document file name, which the selection handler resolves under the Documents subfolder.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports Ceashakr
Imports Helpers

Namespace Brick
Public Class HelpWindow

#Region "Events"

    Private Sub Window_Help_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' Clearing the shared reference means AppState.HelpWin no longer points at a closed
        ' window.
        AppState.HelpWin = Nothing

    End Sub

    Private Sub Window_Help_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Existence is tested on Chemin_Help, while the read uses DataFolder joined with that
        ' file's name, so both must name the same file.
        Dim fichier As New FileInfo(AppState.Chemin_Help)
        If fichier.Exists Then
            AppState.L_Help = Class_Helps.XMLDeserialize(AppState.DataFolder & fichier.Name)
        Else
            AppState.L_Help = New Class_Helps()
        End If

        ' Clearing first means a repeated load starts from an empty tree instead of adding
        ' duplicate roots.
        TV_Help.Items.Clear()

        Dim stack As New StackPanel
        Dim txtBlc As New TextBlock

        For Each item As Class_HelpItem In AppState.L_Help
            If item.ParentId = 0 Then
                Dim treeViewItem As New TreeViewItem
                stack = New StackPanel()
                txtBlc = New TextBlock()
                txtBlc.Margin = New Thickness(2, 1, 2, 1)
                txtBlc.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
                stack.Orientation = Orientation.Horizontal
                stack.Children.Add(txtBlc)
                txtBlc.Text = item.Text
                txtBlc.FontWeight = item.FontWeight
                txtBlc.Foreground = item.Foreground
                treeViewItem.Header = stack
                treeViewItem.Tag = item.FileName
                ' The negative left margin pulls each node 6 units left to tighten the
                ' indentation.
                treeViewItem.Margin = New Thickness(-6, 0, 0, 0)

                ' An entry with empty text is dropped together with its whole subtree, because
                ' children are only attached under nodes that get added.
                If item.Text <> "" Then
                    'Ajoute les sous items
                    LoadChildren(item.Id, treeViewItem)

                    TV_Help.Items.Add(treeViewItem)
                End If
            End If
        Next

    End Sub


    ''' <summary>
    ''' Each call scans the whole list. For example, a node with Id 3 gains every entry whose
    ''' ParentId is 3. Ids must form a tree without cycles, since each match recurses on its own Id.
    ''' </summary>
    Private Sub LoadChildren(IdParent As Int16, parent As TreeViewItem)

        Dim stack As New StackPanel()
        Dim txtBlc As New TextBlock()

        For Each item In AppState.L_Help
            If item.ParentId = IdParent Then
                Dim treeViewItem As New TreeViewItem
                stack = New StackPanel()
                txtBlc = New TextBlock()
                txtBlc.Margin = New Thickness(2, 1, 2, 1)
                txtBlc.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
                stack.Orientation = Orientation.Horizontal
                stack.Children.Add(txtBlc)
                txtBlc.Text = item.Text
                txtBlc.FontWeight = item.FontWeight
                txtBlc.Foreground = item.Foreground
                treeViewItem.Header = stack
                treeViewItem.Tag = item.FileName
                treeViewItem.Margin = New Thickness(-6, 0, 0, 0)

                If item.Text <> "" Then
                    'Ajoute les sous items
                    LoadChildren(item.Id, treeViewItem)

                    parent.Items.Add(treeViewItem)
                End If
            End If
        Next
        ' Every node is expanded after its scan, even when it has no children, so the tree opens
        ' fully.
        parent.IsExpanded = True

    End Sub

    Private Sub TV_Help_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles TV_Help.SelectedItemChanged

        'Recupere le chemin du fichier à afficher

        If TV_Help.SelectedItem Is Nothing Then Exit Sub

        If TV_Help.SelectedItem.Tag = "" Then
            WB_Help.Source = Nothing
        Else
            Try 'Au cas ou le fichier indiqué dans le tag n'existe pas
                ' A Tag of "intro.htm" resolves to DataFolder & "Documents/intro.htm". If the Uri
                ' cannot be built, the browser is blanked.
                WB_Help.Source = New Uri(AppState.DataFolder & "Documents/" & TV_Help.SelectedItem.Tag)
            Catch ex As Exception
                WB_Help.Source = Nothing
            End Try
        End If

    End Sub

#End Region

End Class
End Namespace
