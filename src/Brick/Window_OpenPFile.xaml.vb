' Lets the user pick saved .bwp files grouped by project, previews the selected file, and renames
' or deletes files and projects. On load, each distinct project in AppState.SettingList becomes a
' top-level tree node. The active project is filled at once; the others get a placeholder child
' that ProjectExpanded swaps for real file nodes when first opened. Selecting a node updates
' AppState.ProjectAct and AppState.LastExportPath and loads a preview from a temporary copy. OK
' gathers the checked files, or else the selected one, into Files for the caller. Rename and
' delete change the disk folder, SettingList with its XML file, and the tree together.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Helpers

Namespace Brick
Public Class Window_OpenPFile
    ''' <summary>
    ''' Built by the OK handler and returned through Files; it stays Nothing until OK has been
    ''' clicked at least once.
    ''' </summary>
    Dim Files2 As List(Of String)
    ''' <summary>
    ''' Last node the user clicked or previewed, either a project node or a file node; OK falls back
    ''' to it only when its Tag is a Class_Setting_2.
    ''' </summary>
    Private Sel2 As TreeViewItem = Nothing

    ''' <summary>
    ''' Built once in Window_Initialized; every file node shares FileMenu and every project node
    ''' shares ProjectMenu, so the menu handlers act on TV_Project.SelectedItem rather than on the
    ''' node that was clicked.
    ''' </summary>
    Public FileMenu, ProjectMenu As ContextMenu

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Btn_Cancel_Click(sender As Object, e As RoutedEventArgs) Handles Btn_Cancel.Click
        ' Setting DialogResult ends a ShowDialog call, and False tells the caller that nothing was
        ' chosen.
        DialogResult = False
        Me.Hide()
    End Sub

    Private Sub Btn_OK_Click(sender As Object, e As RoutedEventArgs) Handles Btn_OK.Click
        ' A new list on each OK, so picks from an earlier OK do not carry over.
        Files2 = New List(Of String)
        ' Only two levels are walked: projects, then their file nodes. A project that was never
        ' expanded holds only the placeholder, whose Header is Nothing, so it adds nothing.
        For Each ti As TreeViewItem In TV_Project.Items
            For Each tiii As TreeViewItem In ti.Items
                If tiii.Header IsNot Nothing Then
                    If TypeOf (tiii.Header) Is StackPanel Then
                        Dim sp As StackPanel = tiii.Header
                        ' ProjectAddFiles puts the CheckBox first in the header StackPanel, and
                        ' that order is relied on here.
                        Dim sp_c As CheckBox = sp.Children(0)
                        ' IsChecked is a Nullable(Of Boolean), so comparing with True treats both
                        ' unchecked and indeterminate as not chosen.
                        If sp_c.IsChecked = True Then
                            ' The path is relative to the Projects folder: for example, project
                            ' Walls and name Red give Walls\Red.bwp.
                            Files2.Add(tiii.Tag.Project & "\" & tiii.Tag.Name & ".bwp")
                        End If
                    End If
                End If
            Next
        Next
        ' With no box ticked, the highlighted file is used instead. A selected project node is
        ' ignored, because its Tag is not a Class_Setting_2.
        If Files2.Count = 0 Then
            If Sel2 IsNot Nothing Then
                If TypeOf Sel2.Tag Is Class_Setting_2 Then
                    Files2.Add(Sel2.Tag.Project & "\" & Sel2.Tag.Name & ".bwp")
                End If
            End If
        End If


        DialogResult = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The caller reads this after the dialog returns. It is Nothing if OK was never clicked.
    ''' </summary>
    Public ReadOnly Property Files() As List(Of String)
        Get
            Return Files2
        End Get
    End Property

    ''' <summary>
    ''' The menus are created at Initialized, which runs before Loaded, so they already exist when
    ''' Window_Loaded and ProjectAddFiles attach them to nodes.
    ''' </summary>
    Private Sub Window_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        FileMenu = New ContextMenu
        Dim mi As New MenuItem With {.Header = "Rename"}
        AddHandler mi.Click, AddressOf FileRename
        FileMenu.Items.Add(mi)
        mi = New MenuItem With {.Header = "Delete file"}
        AddHandler mi.Click, AddressOf FileDelete
        FileMenu.Items.Add(mi)

        ProjectMenu = New ContextMenu
        mi = New MenuItem With {.Header = "Rename"}
        AddHandler mi.Click, AddressOf ProjectRename
        ProjectMenu.Items.Add(mi)
        mi = New MenuItem With {.Header = "Delete"}
        AddHandler mi.Click, AddressOf ProjectDelete
        ProjectMenu.Items.Add(mi)

    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim Projects As String = ""
        Dim found As Boolean = False
        For Each p As Class_Setting_2 In AppState.SettingList
            'Bez a bez duplikatov
            If InStr(Projects, vbTab & p.Project & vbTab) = 0 Then
                Projects = Projects & vbTab & p.Project & vbTab
                Dim ti As New TreeViewItem
                TV_Project.Items.Add(ti)
                ti.Header = p.Project
                ti.Padding = New Thickness(4, 1, 4, 1)
                ti.Foreground = New SolidColorBrush(Colors.SteelBlue)
                ti.FontFamily = AppState.FontConverter.ConvertFrom("Arial")
                ti.FontSize = 13
                ti.FontWeight = FontWeights.Bold
                ti.ContextMenu = ProjectMenu
                ' Files of this project are loaded only when the user first expands it.
                AddHandler ti.Expanded, New RoutedEventHandler(AddressOf ProjectExpanded)

                'Aktuálny projekt
                Try
                    ' The active project is filled and expanded at once, and it becomes Sel2 so
                    ' the search below can look inside it for the last used file. Any exception
                    ' here is swallowed, which leaves that project node without children.
                    If AppState.ProjectAct = p.Project Then
                        Sel2 = ti
                        ProjectAddFiles(ti.Header, ti)
                        ti.IsExpanded = True
                    Else
                        ' The placeholder child makes the expander arrow appear. Its string Tag is
                        ' the marker that ProjectExpanded checks before it loads the real files.
                        Dim tii As New TreeViewItem With {.Tag = "~empty~"}
                        ti.Items.Add(tii)
                    End If
                Catch
                End Try

            End If

        Next
        TV_Project.Focus()
        Dim tmp As TreeViewItem = Nothing
        If Sel2 IsNot Nothing Then
            ' Looks for the file node whose name equals AppState.LastExportPath. If nothing
            ' matches, found stays False and Sel2 remains the project node.
            For Each tmp In Sel2.Items
                If tmp.Tag IsNot Nothing Then
                    If tmp.Tag.Name = AppState.LastExportPath Then
                        found = True
                        Exit For
                    End If
                End If
            Next
            If found Then
                Sel2 = tmp
                ' Setting IsSelected raises SelectedItemChanged, which loads the preview for that
                ' file.
                Sel2.IsSelected = True
                Sel2.BringIntoView()
            End If
        End If


    End Sub

    Private Sub TV_Project_PreviewMouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles TV_Project.PreviewMouseUp
        ' A click on the header's TextBlock or CheckBox has the StackPanel as its Parent, and the
        ' StackPanel's Parent is the TreeViewItem, so two hops reach the node. Clicks on anything
        ' else keep the previous Sel2.
        If TypeOf e.Source Is TreeViewItem Then
            Sel2 = e.Source
        Else
            If TypeOf e.Source Is TextBlock Or TypeOf e.Source Is CheckBox Then
                Sel2 = e.Source.Parent.Parent
            End If
        End If
        ' Forcing the selection keeps the TreeView in step with Sel2, and that in turn triggers
        ' the preview.
        If Sel2 IsNot Nothing Then Sel2.IsSelected = True

    End Sub

    Private Sub TV_Project_SelectedItemChanged(ByVal o As Object, ByVal e As RoutedPropertyChangedEventArgs(Of Object)) Handles TV_Project.SelectedItemChanged


        If TV_Project.SelectedItem Is Nothing Then Exit Sub
        Img_Preview.Source = Nothing

        ' A project node's Parent is the TreeView itself. Selecting one only makes that project
        ' active and shows no preview.
        If TypeOf (TV_Project.SelectedItem.Parent) Is TreeView Then

            AppState.ProjectAct = TV_Project.SelectedItem.Header
            Exit Sub

        End If

        ' SelectedItem is typed Object, so Tag.Project and Tag.Name are late-bound calls on the
        ' node's Class_Setting_2.
        Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(AppState.DataFolder & "\Projects" & "\" & TV_Project.SelectedItem.Tag.Project)
        Dim tmp As String = AppState.DataFolder & "\tmp"
        ' The preview is read from a copy with a timestamped name in the tmp folder, not from the
        ' project file itself.
        Dim tmpthumb As String = tmp & "\" & Format(Now, "ddmmyyyyhhmmssff") & ".bwp"
        If Not di.Exists Then Exit Sub

        Dim fi As System.IO.FileInfo = New IO.FileInfo(di.FullName & "\" & TV_Project.SelectedItem.Tag.Name & ".bwp")

        ' The active project and last file are recorded before the existence check, so a file that
        ' is missing on disk is still the one Window_Loaded reselects next time.
        AppState.ProjectAct = TV_Project.SelectedItem.Tag.Project
        AppState.LastExportPath = TV_Project.SelectedItem.Tag.Name
        If Not fi.Exists Then
            MsgBox("File '" & fi.Name & "' is missing in project", MsgBoxStyle.Exclamation, "Brick 1.5")
            Exit Sub
        End If

        IO.Directory.CreateDirectory(tmp)
        ' Overwrite is allowed, so a copy with the same timestamped name replaces the older one.
        fi.CopyTo(tmpthumb, True)
        Dim ppic As New Picture(tmpthumb, False)
        ' An image smaller than the border minus 2 pixels in both directions keeps its natural
        ' size. For example, 300×200 in a 400×300 border stays unscaled, while 500×200 fails the
        ' width test and is scaled uniformly to fit.
        If ppic.Image.PixelWidth < Brd_Preview.ActualWidth - 2 And ppic.Image.PixelHeight < Brd_Preview.ActualHeight - 2 Then
            Img_Preview.Stretch = Stretch.None
        Else
            Img_Preview.Stretch = Stretch.Uniform
        End If

        Img_Preview.Source = ppic.Image
        ' Sel2 is set only after a preview loads, and OK falls back to it.
        Sel2 = TV_Project.SelectedItem
        fi = Nothing
        ppic = Nothing

    End Sub

    ''' <summary>
    ''' Only the placeholder starts loading. Once real file nodes exist, the first item's Tag is a
    ''' Class_Setting_2 and expanding again does nothing. A project with no items exits through the
    ''' Catch.
    ''' </summary>
    Private Sub ProjectExpanded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim ti As TreeViewItem = sender
        Dim tii As TreeViewItem
        Try
            tii = ti.Items(0)
        Catch ex As Exception
            Exit Sub
        End Try

        If Not TypeOf tii.Tag Is Class_Setting_2 Then
            If tii.Tag = "~empty~" Then
                ti.Items.Clear()
                ProjectAddFiles(ti.Header, ti)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Makes one checkbox node for each SettingList entry whose Project matches, sorted by
    ''' AppState.ProjectSortItem. The node's Tag holds that setting object, which OK, preview,
    ''' rename and delete all read back.
    ''' </summary>
    Private Sub ProjectAddFiles(ByVal Project As String, ByVal tiroot As TreeViewItem)
        Dim Myfiles As New List(Of Class_Setting_2)
        For Each ss As Class_Setting_2 In AppState.SettingList
            If ss.Project = Project Then
                Myfiles.Add(ss)
            End If

        Next

        Myfiles.Sort(AddressOf AppState.ProjectSortItem)

        For Each ss As Class_Setting_2 In Myfiles
            Dim sp As New StackPanel
            sp.Orientation = Orientation.Horizontal

            Dim ChB As New CheckBox
            Dim tb As New TextBlock
            ' The negative left margin pulls file rows to the left under their project. Each
            ' header is a CheckBox followed by a TextBlock, and OK and FileRename index into that
            ' order.
            Dim ti As New TreeViewItem With {.Padding = New Thickness(4, 1, 4, 1), .Margin = New Thickness(-12, 0, 0, 0)}
            ti.Header = sp
            ti.Tag = ss
            ti.ContextMenu = FileMenu

            sp.Children.Add(ChB)
            sp.Children.Add(tb)
            tiroot.Items.Add(ti)


            tb.Text = ss.Name
            tb.Padding = New Thickness(4, 0, 0, 0)
            tb.FontFamily = AppState.FontConverter.ConvertFrom("Arial")
            tb.Foreground = New SolidColorBrush(Colors.Black)
            tb.FontSize = 12

        Next
    End Sub

    ''' <summary>
    ''' Project nodes are skipped. If the file is missing on disk, a rename becomes cleanup: the
    ''' matching setting is removed, the list is saved again, and the node is dropped from the tree.
    ''' </summary>
    Private Sub FileRename()
        If TV_Project.SelectedItem Is Nothing Then Exit Sub
        If TypeOf (TV_Project.SelectedItem.Parent) Is TreeView Then Exit Sub

        Dim ts As Boolean = False
        Dim tip As TreeViewItem = TV_Project.SelectedItem
        Dim ts2 As Class_Setting_2 = tip.Tag

        Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(AppState.DataFolder & "\Projects\" & ts2.Project)
        Dim fi As System.IO.FileInfo = New System.IO.FileInfo(di.FullName & "\" & ts2.Name & ".bwp")

        Dim fn As String

        If Not fi.Exists Then
            For Each f As Class_Setting_2 In AppState.SettingList
                ' Leaving right after Remove means the For Each enumerator is never advanced over
                ' the changed list. Only the first entry with this project and name is removed.
                If f.Project = ts2.Project And f.Name = ts2.Name Then
                    AppState.SettingList.Remove(f)
                    Exit For
                End If
            Next
            AppState.SettingList.XMLSerialize(AppState.TemplatesFile)
            CType(tip.Parent, TreeViewItem).Items.Remove(tip)
        Else
            ' InputBox returns an empty string on Cancel. The rename goes ahead only when
            ' AppState.FileNameCheck returns something other than Nothing.
            fn = InputBox("Set new name:", "Rename", ts2.Name)
            ' An extension from this list is dropped, so .bwp is not doubled when it is appended
            ' at the move.
            If fn.EndsWith(".bwp") Then fn = Replace(fn, ".bwp", "")
            If fn.EndsWith(".bwe") Then fn = Replace(fn, ".bwe", "")
            If fn.EndsWith(".bwl") Then fn = Replace(fn, ".bwl", "")
            If fn.EndsWith(".bwf") Then fn = Replace(fn, ".bwf", "")
            If fn.EndsWith(".bwh") Then fn = Replace(fn, ".bwh", "")
            If fn.EndsWith(".bwt") Then fn = Replace(fn, ".bwt", "")
            If fn.EndsWith(".bwo") Then fn = Replace(fn, ".bwo", "")

            fn = AppState.FileNameCheck(fn)

            If fn IsNot Nothing Then
                Try
                    ' The file is moved within its own folder. If the move throws, nothing else
                    ' changes.
                    fi.MoveTo(fi.DirectoryName & "\" & fn & ".bwp")
                    ts = True
                Catch
                    MsgBox("File '" & ts2.Name & "' can not be renamed.", MsgBoxStyle.Exclamation, "Brick 1.5")
                End Try

                ' Settings and the label (the TextBlock at index 1) change only after the rename
                ' on disk succeeded, which keeps disk, list and tree matching.
                If ts = True Then
                    For Each ss As Class_Setting_2 In AppState.SettingList
                        If ss.Project = ts2.Project And ss.Name = ts2.Name Then
                            ss.Name = fn
                            Exit For
                        End If
                    Next
                    AppState.SettingList.XMLSerialize(AppState.TemplatesFile)
                    Dim sp As StackPanel = tip.Header
                    Dim tbb As TextBlock = sp.Children(1)
                    tbb.Text = fn
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Built like FileRename. A missing file only loses its setting entry. An existing file is
    ''' deleted only after Yes, and its entry and node are removed only if Delete did not throw.
    ''' </summary>
    Private Sub FileDelete()
        If TV_Project.SelectedItem Is Nothing Then Exit Sub
        If TypeOf (TV_Project.SelectedItem.Parent) Is TreeView Then Exit Sub
        Dim ts As Boolean = False
        Dim tip As TreeViewItem = TV_Project.SelectedItem
        Dim ts2 As Class_Setting_2 = tip.Tag

        Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(AppState.DataFolder & "\Projects\" & ts2.Project)
        Dim fi As System.IO.FileInfo = New System.IO.FileInfo(di.FullName & "\" & ts2.Name & ".bwp")

        If Not fi.Exists Then
            For Each f As Class_Setting_2 In AppState.SettingList
                If f.Project = ts2.Project And f.Name = ts2.Name Then
                    AppState.SettingList.Remove(f)
                    Exit For
                End If
            Next
            AppState.SettingList.XMLSerialize(AppState.TemplatesFile)
            CType(tip.Parent, TreeViewItem).Items.Remove(tip)
        Else
            If MsgBox("File '" & ts2.Name & "' will be deleted. Continue?", MsgBoxStyle.YesNo, "Delete file") = MsgBoxResult.Yes Then
                Try
                    fi.Delete()
                    ts = True
                Catch ex As Exception
                    MsgBox("File '" & ts2.Name & "' can not be deleted.", MsgBoxStyle.Exclamation, "Brick 1.5")
                End Try
                If ts = True Then
                    For Each ss As Class_Setting_2 In AppState.SettingList
                        If ss.Project = ts2.Project And ss.Name = ts2.Name Then
                            AppState.SettingList.Remove(ss)
                            Exit For
                        End If
                    Next
                    AppState.SettingList.XMLSerialize(AppState.TemplatesFile)
                    CType(tip.Parent, TreeViewItem).Items.Remove(tip)
                End If
            End If
        End If
    End Sub
    Private Sub ProjectRename()
        If TV_Project.SelectedItem Is Nothing Then Exit Sub
        Dim ts As Boolean = False
        Dim project_old As String
        Dim tip As TreeViewItem

        ' Also works from a file node, by climbing to its parent project.
        If Not TypeOf (TV_Project.SelectedItem.Parent) Is TreeView Then
            tip = TV_Project.SelectedItem.Parent
        Else
            tip = TV_Project.SelectedItem
        End If
        project_old = tip.Header
        Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(AppState.DataFolder & "\Projects" & "\" & tip.Header)

        ' If the project folder is gone, every setting of that project is removed and the node is
        ' dropped, instead of renaming.
        If Not di.Exists Then
            Dim max As Integer = AppState.SettingList.Count - 1

            ' Walking backwards lets Remove run inside the loop without skipping entries, because
            ' indices below i do not shift.
            For i As Integer = max To 0 Step -1
                Dim s2 As Class_Setting_2 = AppState.SettingList(i)
                If s2.Project = tip.Header Then
                    AppState.SettingList.Remove(s2)
                End If
            Next

            AppState.SettingList.XMLSerialize(AppState.TemplatesFile)
            TV_Project.Items.Remove(tip)
        Else
            ' From here on, project_old holds the new name. tip.Header still holds the old one,
            ' which is used to match settings.
            project_old = InputBox("Set new name:", "Rename", project_old)
            project_old = AppState.FileNameCheck(project_old)
            If project_old IsNot Nothing Then
                Try
                    ' DirectoryInfo.MoveTo throws if the target already exists. That lands in the
                    ' Catch and leaves settings untouched.
                    di.MoveTo(AppState.DataFolder & "\Projects\" & project_old)
                    ts = True
                Catch
                    MsgBox("Project """ & tip.Header & Chr(34) & " - rename not possible.", MsgBoxStyle.Exclamation, "Brick 1.5")
                End Try
                If ts = True Then
                    ' There is no Exit For here: every setting in the project is pointed to the
                    ' new name. For Each allows this because only a property changes and nothing
                    ' is added or removed.
                    For Each ss As Class_Setting_2 In AppState.SettingList
                        If ss.Project = tip.Header Then
                            ss.Project = project_old
                        End If
                    Next
                    AppState.SettingList.XMLSerialize(AppState.TemplatesFile)
                    ' The Header changes last, so the loop above can still match the old name.
                    tip.Header = project_old
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Chooses the node and handles a missing folder the same way ProjectRename does.
    ''' </summary>
    Private Sub ProjectDelete()
        If TV_Project.SelectedItem Is Nothing Then Exit Sub
        Dim ts As Boolean = False
        Dim tip As TreeViewItem

        If Not TypeOf (TV_Project.SelectedItem.Parent) Is TreeView Then
            tip = TV_Project.SelectedItem.Parent
        Else
            tip = TV_Project.SelectedItem
        End If
        Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(AppState.DataFolder & "\Projects" & "\" & tip.Header)

        If Not di.Exists Then
            Dim max As Integer = AppState.SettingList.Count - 1

            For i As Integer = max To 0 Step -1
                Dim s2 As Class_Setting_2 = AppState.SettingList(i)
                If s2.Project = tip.Header Then
                    AppState.SettingList.Remove(s2)
                End If
            Next

            AppState.SettingList.XMLSerialize(AppState.TemplatesFile)
            TV_Project.Items.Remove(tip)
        Else


            If MsgBox("Delete project """ & tip.Header & Chr(34) & " including all files?" & vbCrLf & "The files can not be restored.", MsgBoxStyle.YesNo, "Delete project") = MsgBoxResult.Yes Then
                Try
                    ' The recursive delete removes the folder with all its files. Settings are
                    ' purged and the node removed only if this call succeeded.
                    di.Delete(True)
                    ts = True
                Catch ex As Exception
                    MsgBox("Project """ & tip.Header & Chr(34) & " - delete not possible.", MsgBoxStyle.Exclamation, "Brick 1.5")
                End Try
                If ts = True Then

                    For i As Integer = AppState.SettingList.Count - 1 To 0 Step -1
                        Dim s2 As Class_Setting_2 = AppState.SettingList(i)
                        If s2.Project = tip.Header Then
                            AppState.SettingList.Remove(s2)
                        End If
                    Next

                    AppState.SettingList.XMLSerialize(AppState.TemplatesFile)
                    TV_Project.Items.Remove(tip)
                End If
            End If
        End If

    End Sub


End Class
End Namespace
