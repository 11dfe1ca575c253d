' Lets the user browse the machine's drives and folders in a tree that is filled only as nodes
' open, list the .zip archives of the chosen folder, preview one, and import the setting it holds.
' The constructor trims the start path and builds the drive roots. On load, the tree is walked
' down to the start path. Selecting a folder fills LB_Name with its archives. Selecting an archive
' extracts it into a folder named after the file under the data folder, shows its pictures and
' comment, and keeps the comment's source part in sys_SettingParts. OK_Click then reads the config
' from that same extracted folder, so an archive must be selected, and so extracted, before OK can
' import it. Ticked archives can also be deleted from disk.
#Region " Imports "

Imports System.IO
Imports System.Windows.Media.Animation
Imports Microsoft.Win32
Imports System.ComponentModel
Imports Ionic.Zip

Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports Helpers
#End Region 'Imports

Namespace Brick
''' <summary>Kontrolka ke Brick slouzici jako explorer pro vyber nejake slozky v ramci UNC.</summary>
''' <remarks></remarks>

Partial Public Class Window_SettingImport

#Region "CONSTRUCTOR"

    ''' <summary>
    ''' Stores the start path and the target path, then builds the drive roots. A directory given
    ''' without a UNC path is left out of the start path but is still kept as the target directory.
    ''' The target fields keep the constructor values, and Refresh and the selection handler fall
    ''' back to them.
    ''' </summary>
    Public Sub New(Optional ByVal InitialUNCPath As String = "", Optional ByVal InitialDirectory As String = "")

        ' Must run first, because the following lines write to LbL_Path and TV_Dir, which it
        ' creates.
        Me.InitializeComponent()

        ''Adresarova struktura UNCPath
        While InitialUNCPath.EndsWith(Sys_Info_Separator)
            ' Mid is 1-based, so Mid(s, 1, Len - 1) drops the last character. The loop repeats
            ' until no trailing separator is left, so joining the two parts below puts exactly one
            ' separator between them.
            InitialUNCPath = Mid(InitialUNCPath, 1, InitialUNCPath.Length - 1)
        End While

        ''Adresarova struktura InitialDirectory
        While InitialDirectory.EndsWith(Sys_Info_Separator)
            InitialDirectory = Mid(InitialDirectory, 1, InitialDirectory.Length - 1)
        End While

        'Nastaveni vychozi cesty podle zadanych promennych
        If InitialUNCPath <> "" And InitialDirectory <> "" Then
            Me.sys_InitialPath = InitialUNCPath & Sys_Info_Separator & InitialDirectory
        ElseIf InitialUNCPath <> "" Then
            Me.sys_InitialPath = InitialUNCPath

        End If

        ' Shows the start path until a tree selection replaces it with the selected node's path.
        Me.LbL_Path.Content = Me.sys_InitialPath

        'Nastaveni systemovych promennych promennych objektu cesty
        Me.sys_TargetPath_UNCPath = InitialUNCPath
        Me.sys_TargetPath_InitialDirectory = InitialDirectory
        ' The selection starts equal to the target, so SelectedPath and SelectedDirectory return
        ' the constructor values if the user picks nothing.
        Me.sys_SelectedPath_UNCPath = Me.sys_TargetPath_UNCPath
        Me.sys_SelectedPath_InitialDirectory = Me.sys_TargetPath_InitialDirectory

        'Nastavi Treeview
        Me.Fill_TreeView()

        AddHandler Me.Btn_OK.Click, AddressOf OK_Click

    End Sub

#End Region 'CONSTRUCTOR

#Region "SYSTEM EVENTS"

    ''' <summary>Klepnuti na tlacitko Cancel - okno se zavre.</summary>
    ''' <remarks></remarks>
    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Btn_Cancel.Click

        Me.DialogResult = False
        Me.Close()
        AppState.OnDialogClosed()


    End Sub

    ''' <summary>
    ''' Klepnuti na tlacitko OK (joined in the constructor). The selected archive, unpacked by
    ''' Select_Item, gives its setting, named by the comment's source part, with its textures
    ''' pointed at the unpacked copies. With Chb_Source it only goes into the window; otherwise
    ''' into the presets file as a base preset or a preset, or into the project of CB_Project with
    ''' the archive's picture as the template image. Chb_DelFile deletes the archive afterwards.
    ''' </summary>
    Private Sub OK_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        ' With no archive selected, OK does nothing and the window stays open.
        If Me.LB_Name.SelectedItem Is Nothing Then Exit Sub

        Dim nfi As FileInfo = CType(Me.LB_Name.SelectedItem.Tag, FileInfo)
        ' Must match the folder Select_Item extracted into. The name is the file name without its
        ' extension: "Kit.zip" has 7 characters and ".zip" has 4, so Mid keeps the first 3, "Kit".
        Dim tmpArchivDir As New DirectoryInfo(AppState.DataFolder & sys_Info_ArchivFolder & Sys_Info_Separator & Mid(nfi.Name, 1, nfi.Name.Length - nfi.Extension.Length))
        Dim fins_cfg As FileInfo() = tmpArchivDir.GetFiles("*" & sys_Info_FileExtension_Cfg)
        Dim fins_pic As FileInfo() = tmpArchivDir.GetFiles("*" & sys_Info_FileExtension_Obrazek)

        ' An archive without a config file only shows a warning. The window stays open and the
        ' archive is kept.
        If fins_cfg.Length = 0 Then

            MsgBox("Archiv " & nfi.Name & " neobsahuje nastavení.", MsgBoxStyle.Exclamation, "UPOZORNĚNÍ")
            Exit Sub

        End If

        ' XMLDeserialize gives a collection, and only its first setting is imported. Only the
        ' first config file found is read.
        Dim Setting As Class_Setting_2 = Class_Settings_2.XMLDeserialize(fins_cfg(0).FullName)(0)
        AppState.SetArchivTextures(Setting, tmpArchivDir.FullName)
        ' sys_SettingParts comes from the archive selected last. An empty source part keeps the
        ' stored name, and an empty name falls back to the extracted folder's name, which is the
        ' archive name without its extension.
        If Me.sys_SettingParts(0) <> "" Then Setting.Name = Me.sys_SettingParts(0)
        If Setting.Name = "" Then Setting.Name = tmpArchivDir.Name

        ' The source option wins over the radio buttons, which CheckBox_SourceChecked also
        ' disables while it is ticked.
        If Me.Chb_Source.IsChecked = True Then

            ' As a stacked picture's setting loads: the values and the textures.
            AppState.LoadSetting(Setting, True)

        ElseIf Me.RB_Project.IsChecked = True Then

            ' The project is whatever text the combo holds, so a typed name that is not in the
            ' list creates a new project. CB_ProjectLostFocus has already passed that text through
            ' AppState.Formate.
            Setting.Project = Me.CB_Project.Text
            Setting.IsBaseSetting = False
            ' A name clash without Chb_Overwrite leaves the list unchanged. It also skips the
            ' picture, the save and the deletion, and the window stays open.
            If Not Me.Put_Setting(AppState.SettingList, Setting) Then Exit Sub

            ' The template image is PNG data in DataFolder\Projects\<Project>\<Name>.bwp.
            If fins_pic.Length > 0 Then

                ' For project "A" and setting "B" this is DataFolder & "Projects\A\B.bwp".
                Dim Target As New FileInfo(AppState.DataFolder & "Projects\" & Setting.Project & "\" & Setting.Name & ".bwp")
                Dim Enc As New Imaging.PngBitmapEncoder()
                ' Does nothing if the folder exists, and creates it for a project that has none
                ' yet.
                Target.Directory.Create()
                ' Only the first picture is used. It is re-encoded as PNG whatever its source
                ' format. OnLoad reads the whole image while the frame is created.
                Enc.Frames.Add(Imaging.BitmapFrame.Create(New Uri(fins_pic(0).FullName), Imaging.BitmapCreateOptions.None, Imaging.BitmapCacheOption.OnLoad))
                ' FileMode.Create replaces an existing template image of the same name.
                Using fs As New FileStream(Target.FullName, FileMode.Create)
                    Enc.Save(fs)
                End Using

            End If

            ' The whole project list is written to AppState.TemplatesFile, while presets go to the
            ' separate PresetFile below.
            AppState.SettingList.XMLSerialize(AppState.TemplatesFile)

        Else

            ' A preset belongs to no project.
            Dim Presets As Class_Settings_2 = If(Me.FileInfo_CFGFile.Exists, Class_Settings_2.XMLDeserialize(Me.FileInfo_CFGFile.FullName), New Class_Settings_2())
            Setting.Project = Nothing
            ' The else branch covers both preset buttons: RB_BaseSetting gives a base preset,
            ' otherwise the setting is an ordinary preset.
            Setting.IsBaseSetting = (Me.RB_BaseSetting.IsChecked = True)
            If Not Me.Put_Setting(Presets, Setting) Then Exit Sub
            Presets.XMLSerialize(Me.FileInfo_CFGFile.FullName)
            ' Reloads the presets after saving, so the application sees the new entry.
            AppState.LoadBaseSet()

        End If

        ' Deletion comes last, so any earlier exit keeps the archive. The extracted folder is not
        ' touched.
        If Me.Chb_DelFile.IsChecked = True Then nfi.Delete()

        ' Setting DialogResult closes the dialog, which raises Closing and so runs Me_Closing.
        Me.DialogResult = True

    End Sub

    ''' <summary>
    ''' Adds the setting to the list. One of the same name and project is replaced only with
    ''' Chb_Overwrite; without it nothing changes and the result is False.
    ''' </summary>
    Private Function Put_Setting(ByVal List As Class_Settings_2, ByVal Setting As Class_Setting_2) As Boolean

        ' A match needs both the same name and the same project. A preset (project Nothing) named
        ' "Red" therefore does not clash with "Red" in project "Main".
        Dim Old As Class_Setting_2 = List.Find(Function(s) s.Name = Setting.Name And s.Project = Setting.Project)

        If Old IsNot Nothing Then

            If Me.Chb_Overwrite.IsChecked <> True Then

                MsgBox("Nastavení " & Setting.Name & " již existuje.", MsgBoxStyle.Exclamation, "UPOZORNĚNÍ")
                Return False

            End If

            ' The old entry is removed and the new one is appended, so a replaced setting moves to
            ' the end of the list.
            List.Remove(Old)

        End If

        List.Add(Setting)
        Return True

    End Function

    ''' <summary>
    ''' Runs on every close, whether from Cancel, from DialogResult in OK_Click or from Terminate.
    ''' </summary>
    Private Sub Me_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        AppState.OnDialogClosed()

    End Sub

    Private Sub WindowSettingImportLoaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' The wait cursor covers the tree walk, which expands nodes and waits on the dispatcher at
        ' each level.
        Me.Cursor = Cursors.Wait

        ' The call goes through AppState.SetImport, not Me. An empty ipath means that
        ' instance's sys_InitialPath.
        AppState.SetImport.Select_InitialPath("", Nothing)

        Me.Cursor = Cursors.Arrow
        ' tvi_Default still points at the last drive root added by Fill_TreeView. Here it is
        ' replaced by the node the walk selected, if any.
        If Me.TV_Dir.SelectedItem IsNot Nothing Then

            Me.tvi_Default = CType(Me.TV_Dir.SelectedItem, TreeViewItem)
            Me.tvi_Default.BringIntoView()

        End If
        Me.TV_Dir.Focus()


        'Nahrani a nastaveni volby projektu
        'PROJEKTY
        Me.sys_Projects = New List(Of String)
        ' Projects seen so far are collected in one string, each wrapped in
        ' Sys_Info_HranaDvojteckeVlevo on both sides. Searching for the wrapped name stops "Kit"
        ' from matching inside "KitPro". The list keeps the order in which projects first appear.
        Me.sys_ProjectComb_Itemlist1 = ""

        For Each itm In AppState.SettingList

            If InStr(Me.sys_ProjectComb_Itemlist1, Sys_Info_HranaDvojteckeVlevo & itm.Project & Sys_Info_HranaDvojteckeVlevo) = 0 Then

                Me.sys_ProjectComb_Itemlist1 &= Sys_Info_HranaDvojteckeVlevo & itm.Project & Sys_Info_HranaDvojteckeVlevo

                ' Because sys_Projects is filled here, RB_ProjectChecked does not build the list
                ' again.
                Me.sys_Projects.Add(itm.Project)

            End If

        Next

        Me.CB_Project.ItemsSource = Me.sys_Projects
        ' This default text is set even when no setting carries that project name.
        Me.CB_Project.Text = "Hlavní nastavení"

    End Sub

#End Region 'SYSTEM EVENTS

#Region "PUBLIC METHODS"

    ''' <summary>
    ''' Resets the selection to the constructor target and rebuilds only the drive roots. All
    ''' expanded folders and their children are discarded.
    ''' </summary>
    Public Sub Refresh()

        Me.sys_SelectedPath_UNCPath = Me.sys_TargetPath_UNCPath
        Me.sys_SelectedPath_InitialDirectory = Me.sys_TargetPath_InitialDirectory
        Me.TV_Dir.Items.Clear()
        Me.Fill_TreeView()

    End Sub

    ''' <summary>
    ''' Close raises Closing, so Me_Closing runs here as it does for Cancel.
    ''' </summary>
    Public Sub Terminate()

        Me.sys_ClosingTerminate = True
        Me.Close()

    End Sub

#End Region 'PUBLIC METHODS

#Region "SYSTEM PROPERTIES"

    'Cesty zadaneho objektu vstupni
    ''' <summary>Property, ktera slouzi pro vstup v konstruktoru a pro nacteni 'InitialPath'.</summary>
    ''' <remarks></remarks>
    Property InitialPath() As String
        Get
            Return Me.sys_InitialPath
        End Get
        Set(ByVal value As String)

            ''Adresarova struktura
            If value <> "" Then

                ' Only one trailing separator is removed here, unlike the loops in the
                ' constructor.
                If value.EndsWith(Sys_Info_Separator) Then value = value.Substring(0, value.Length - 1)

                ' The last part becomes the directory and the rest, joined again, becomes the UNC
                ' path. For parts X, Y and Z the directory is Z and the UNC path is X, separator,
                ' Y. With a single part, ReDim to upper bound -1 leaves an empty array, so the UNC
                ' path is "".
                Dim pathParts() As String = Split(value, Sys_Info_Separator)
                Me.sys_TargetPath_InitialDirectory = pathParts(pathParts.GetUpperBound(0))
                ReDim Preserve pathParts(pathParts.GetUpperBound(0) - 1)
                Me.sys_TargetPath_UNCPath = Join(pathParts, Sys_Info_Separator)

            Else

                Me.sys_TargetPath_InitialDirectory = ""
                Me.sys_TargetPath_UNCPath = ""

            End If

            ' Changing the path does not move the tree. It takes effect through a later
            ' Select_InitialPath, which falls back to sys_InitialPath, and through
            ' FillBy_TreeViewItems, which opens folders lying on it.
            Me.sys_InitialPath = value

        End Set

    End Property

    ''' <summary>Cesta vybraneho voleneho objektu, v kohu tvu 'SelectedPath'.</summary>
    ''' <remarks></remarks>
    ReadOnly Property SelectedPath() As String
        Get

            ' Returns the selected node's Tag, which is the full path built from the drive tag and
            ' the folder names.
            Return Me.sys_SelectedPath_UNCPath

        End Get
    End Property

    ReadOnly Property SelectedDirectory() As String
        Get

            ' Returns the folder name shown in the header. For a drive root, whose header is a
            ' Border, it returns the drive's tag instead.
            Return Me.sys_SelectedPath_InitialDirectory

        End Get
    End Property

    Private sys_SettingName As String
    Private sys_SettingComment As String
    Private sys_SettingItems As List(Of String)

    'Nacteni disku PC
    Private DirInfo_PC As DirectoryInfo = New System.IO.DirectoryInfo(AppState.DataFolder)
    Private PC_Drive As DriveInfo
    Private sys_SettingParts() As String

    Private sys_TargetPath_UNCPath As String
    Private sys_TargetPath_InitialDirectory As String
    Private PC_Drive_Name As String

    'Nastaveni systemovych promennych
    Private sys_InitialPath As String = "" 'Po otevreni okna se nastavi promenna podle vstupu na objekt UNCPath
    Private sys_ClosingTerminate As Boolean = False

    'Nastaveni systemovych promennych pro nacteni seznamu Zaznamy
    Private ColorConverter As System.Windows.Media.ColorConverter = New System.Windows.Media.ColorConverter
    Private FontFamilyConverter As System.Windows.Media.FontFamilyConverter = New System.Windows.Media.FontFamilyConverter
    ''' <summary>
    ''' Holds the open archive between the read and the Dispose in Select_Item.
    ''' </summary>
    Private Zip_File As ZipFile

    ''' <summary>
    ''' Field initializers run before the constructor body, so these paths use AppState.DataFolder
    ''' as it is when the window is created.
    ''' </summary>
    Private Sys_ArchivPath As String = AppState.DataFolder & sys_Info_ArchivFolder
    Private DirInfo_Archiv As DirectoryInfo = New System.IO.DirectoryInfo(Me.Sys_ArchivPath)
    Private FileInfo_CFGFile As FileInfo = New System.IO.FileInfo(AppState.PresetFile)

    Private sys_ProjectComb_Itemlist1 As String
    Private sys_Projects As List(Of String)

#End Region 'SYSTEM PROPERTIES

#Region "SYSTEM METHODS"

#Region "Metody Treeview"
    'Metoda vybere v Treeview items pozadovanou polozku podle vstupniho nazevu promenne TagName ci cesty path

    Private sys_SelectedPath_UNCPath, sys_SelectedPath_InitialDirectory As String

    ''' <summary>(Sub) Priradi do Treeview polozku podle vstupniho parametru path v nejakem adresari ipath - nazev.</summary>
    ''' <remarks></remarks>
    Public Sub Select_InitialPath(Optional ByVal ipath As String = "", Optional ByVal ptvi As TreeViewItem = Nothing)

        ' The walk starts at the roots. At each level it takes the first node whose Tag occurs
        ' case-insensitively anywhere in ipath, expands it, and then either selects it when the
        ' Tag equals ipath or descends into it. Child tags extend their parent's tag, so for a
        ' path made of drive D, folder Data and folder Kits, the walk matches D's root, then
        ' D+Data, then selects D+Data+Kits.
        If ipath = "" Then ipath = Me.sys_InitialPath

        ' With both ipath and the start path empty, there is nothing to select.
        If ipath = "" Then Exit Sub

        'Zjisteni podle vstupniho parametru path
        If ptvi Is Nothing Then 'nenalezeno, prvni zarazka root

            For Each tv In Me.TV_Dir.Items

                If InStr(LCase(ipath), LCase(CType(tv, TreeViewItem).Tag)) > 0 Then

                    ' Expanding raises Expanded, and TreeViewItem_Expanded replaces the
                    ' placeholder with the real subfolders. The empty Invoke at Background
                    ' priority returns only after higher-priority work such as layout has run, so
                    ' the child containers exist before the walk goes down and BringIntoView has
                    ' something to scroll to.
                    CType(tv, TreeViewItem).IsExpanded = True

                    Me.TV_Dir.Dispatcher.Invoke( _
                        DispatcherPriority.Background, _
                        Function() 0)

                    If LCase(CType(tv, TreeViewItem).Tag) = LCase(ipath) Then

                        CType(tv, TreeViewItem).IsSelected = True
                        CType(tv, TreeViewItem).BringIntoView()

                    Else

                        ' Recursion with a parent node switches to the branch below, which does
                        ' the same search over that parent's children.
                        Me.Select_InitialPath(ipath, CType(tv, TreeViewItem))

                    End If

                    Exit For

                End If

            Next

        Else

            For Each tv In ptvi.Items

                If InStr(LCase(ipath), LCase(CType(tv, TreeViewItem).Tag)) > 0 Then

                    CType(tv, TreeViewItem).IsExpanded = True

                    Me.TV_Dir.Dispatcher.Invoke( _
                        DispatcherPriority.Background, _
                        Function() 0)

                    If LCase(CType(tv, TreeViewItem).Tag) = LCase(ipath) Then

                        CType(tv, TreeViewItem).IsSelected = True
                        CType(tv, TreeViewItem).BringIntoView()

                    Else

                        Me.Select_InitialPath(ipath, CType(tv, TreeViewItem))

                    End If

                    Exit For

                End If

            Next

        End If

        Me.TV_Dir.Focus()

    End Sub
    'vyplni obsah v Treeview

    Private LogDrv() As String

    Private tvi_Default As TreeViewItem

    ''' <summary>(Sub) Vyplni obsah v Treeview.</summary>
    ''' <remarks></remarks>
    Private Sub Fill_TreeView()

        Dim tb As TextBlock
        Dim bdr As Border
        Dim tmptvi As TreeViewItem

        Dim dv As String
        Dim tmpLabel As String

        ' Each logical drive becomes one root with a bordered header. Its Tag is the start of
        ' every path below it.
        Me.LogDrv = System.Environment.GetLogicalDrives()

        'Vyplneni do Treeview
        For Each dv In Me.LogDrv

            tb = New TextBlock
            bdr = New Border

            bdr.Background = New SolidColorBrush(CType(Me.ColorConverter.ConvertFrom("#FFFFF9E2"), Color))
            bdr.CornerRadius = New CornerRadius(4)
            bdr.Padding = New Thickness(5, 1, 5, 1)
            bdr.BorderBrush = New SolidColorBrush(CType(Me.ColorConverter.ConvertFrom("#FF406C91"), Color))
            bdr.BorderThickness = New Thickness(1)

            tb.Foreground = New SolidColorBrush(CType(Me.ColorConverter.ConvertFrom("#FF406C91"), Color))
            tb.FontFamily = CType(Me.FontFamilyConverter.ConvertFrom("Verdana"), FontFamily)
            tb.FontSize = 14
            bdr.Child = tb

            Me.tvi_Default = New TreeViewItem
            Me.tvi_Default.Margin = New Thickness(2)

            Me.PC_Drive = New DriveInfo(dv)
            ' A non-empty result becomes both the label and the Tag, so paths under that drive
            ' start with it. Otherwise the Tag is the drive string with its separators removed,
            ' and the label is the volume label.
            tmpLabel = UNCPath.GetNetworkName(dv)

            Try

                If tmpLabel = "" Then

                    ' VolumeLabel throws for a drive that is not ready. The catch then builds the
                    ' label from the exception message, with " Read-only file system" removed and
                    ' the last character dropped.
                    tmpLabel = Me.PC_Drive.VolumeLabel
                    Me.PC_Drive_Name = Replace(dv, Sys_Info_Separator, "")

                Else

                    Me.PC_Drive_Name = tmpLabel

                End If

                Me.tvi_Default.Tag = Me.PC_Drive_Name

                tb.Text = dv & " [" & tmpLabel & "]" & " "

            Catch ex As Exception

                Me.tvi_Default.Tag = Replace(dv, Sys_Info_Separator, "")
                tmpLabel = Replace(ex.Message, " Read-only file system", "")
                tb.Text = dv & " [" & tmpLabel.Substring(0, tmpLabel.Length - 1) & "]" & " "

            End Try

            Me.tvi_Default.Header = bdr
            Me.TV_Dir.Items.Add(Me.tvi_Default)

            ' Expanded is a bubbling routed event, so ancestors' handlers also run when a child
            ' opens. Their first child is then a real folder, and TreeViewItem_Expanded does
            ' nothing for them.
            AddHandler Me.tvi_Default.Expanded, AddressOf TreeViewItem_Expanded

            ' The placeholder child gives the drive an expander without reading its folders.
            ' TreeViewItem_Expanded replaces it on first expansion.
            tmptvi = New TreeViewItem
            tmptvi.Tag = sys_Info_TempItem
            Me.tvi_Default.Items.Add(tmptvi)

        Next

    End Sub

    ''' <summary>Metoda (Sub)naplni obsah polozky treevieW.</summary>
    ''' <remarks></remarks>
    Private Sub FillBy_TreeViewItems(ByVal Path As String, ByVal tvi As TreeViewItem)

        Dim bdr As Border

        ' The separator is appended because the drive tags carry none, and a bare drive name would
        ' not address the drive's root.
        Dim DirClass As New System.IO.DirectoryInfo(Path & Sys_Info_Separator)
        Dim DirInf As DirectoryInfo
        Dim a_DirClass() As DirectoryInfo
        Dim SubDirs As New List(Of DirectoryInfo)

        Try

            a_DirClass = DirClass.GetDirectories

        Catch ex As Exception

            ' An unreadable folder is marked red and treated as having no subfolders. Drive roots
            ' have a Border header and folders have a String header, so the colour is set in
            ' different places.
            Select Case tvi.Header.GetType.Name

                Case "Border"

                    bdr = CType(tvi.Header, Border)

                    CType(bdr.Child, TextBlock).Foreground = New SolidColorBrush(Colors.Red)

                Case "String"

                    tvi.Foreground = New SolidColorBrush(Colors.Red)

            End Select

            a_DirClass = New DirectoryInfo() {}

        End Try

        SubDirs = New List(Of DirectoryInfo)(a_DirClass)

        SubDirs.Sort(AddressOf AppState.OrderByAsc_Func)

        For Each DirInf In SubDirs

            ''podminka testu
            If InStr(DirInf.Attributes.ToString, "System") = 0 And InStr(DirInf.Attributes.ToString, "Hidden") = 0 Then

                Dim itm As New TreeViewItem

                itm.FontSize = 14
                itm.FontFamily = CType(Me.FontFamilyConverter.ConvertFrom("Verdana"), FontFamily)
                itm.Margin = New Thickness(-8, 2, 2, 0)
                AddHandler itm.Expanded, AddressOf TreeViewItem_Expanded
                itm.Header = DirInf.Name
                ' Each Tag is the parent Tag, the separator and the folder name. These are the
                ' full paths that Select_InitialPath compares and that SelectedPath returns.
                itm.Tag = tvi.Tag & Sys_Info_Separator & DirInf.Name

                tvi.Items.Add(itm)

                Try

                    ''Je obsazeny v ceste, pak hazej tvi.Items.Add do jeho
                    If InStr(Me.sys_InitialPath, DirInf.FullName) > 0 Then
                        'Volani rekurze
                        FillBy_TreeViewItems(DirInf.FullName, itm)

                    Else

                        Dim _DirInfo As DirectoryInfo = New DirectoryInfo(DirInf.FullName & Sys_Info_Separator)
                        Dim tmpitm As TreeViewItem

                        If _DirInfo.GetDirectories.Length > 0 Then

                            tmpitm = New TreeViewItem
                            tmpitm.Tag = sys_Info_TempItem
                            itm.Items.Add(tmpitm)

                        End If

                    End If

                Catch ex As Exception

                    ''NOP

                End Try

            End If

        Next

    End Sub

    Private Sub TreeViewItem_Expanded(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim tmp As TreeViewItem = CType(sender, TreeViewItem)

        Dim tmpi As TreeViewItem

        Try

            ' A node with no children throws on Items(0) and is left as it is.
            tmpi = CType(tmp.Items(0), TreeViewItem)

        Catch ex As Exception

            Exit Sub

        End Try


        ' Only a placeholder first child triggers filling, so each node reads its folders once and
        ' later expansions keep the children already built.
        If tmpi.Tag = sys_Info_TempItem Then

            tmp.Items.Clear()
            Me.FillBy_TreeViewItems(CType(tmp.Tag, String), tmp)

        End If

    End Sub

    Private Sub SelectedItemPath_TreeviewChangedInt(ByVal sender As Object, ByVal e As RoutedPropertyChangedEventArgs(Of Object)) Handles TV_Dir.SelectedItemChanged

        Dim sel_path_new As String = ""
        Dim tmpTV_Selected_Item As TreeViewItem

        tmpTV_Selected_Item = CType(Me.TV_Dir.SelectedItem, TreeViewItem)

        If Not tmpTV_Selected_Item Is Nothing Then

            ' For a folder "Kits" under drive D, the path becomes the full Tag (D, Data, Kits) and
            ' the directory becomes "Kits".
            Me.sys_SelectedPath_UNCPath = CType(tmpTV_Selected_Item.Tag, String)

            If TypeOf tmpTV_Selected_Item.Header Is Border Then

                Me.sys_SelectedPath_InitialDirectory = CType(tmpTV_Selected_Item.Tag, String)

            Else

                Me.sys_SelectedPath_InitialDirectory = CType(tmpTV_Selected_Item.Header, String)

            End If


        Else
            ' No selection, for example after Refresh clears the tree, falls back to the
            ' constructor target.
            Me.sys_SelectedPath_UNCPath = Me.sys_TargetPath_UNCPath
            Me.sys_SelectedPath_InitialDirectory = Me.sys_TargetPath_InitialDirectory

        End If


        Me.LbL_Path.Content = Me.sys_SelectedPath_UNCPath

        'Nacteni seznamu Zaznamy
        If Not AppState.SelectedPathChanged Then

            Me.Set_ItemSetts()

        End If

    End Sub

    ''' <summary>
    ''' (Sub) Vyplni LB_Name archivy (*.zip) vybrane slozky: each item a StackPanel of the check box
    ''' that Btn_Delete reads and the file name, its Tag the FileInfo.
    ''' </summary>
    Private Sub Set_ItemSetts()

        Dim fins As FileInfo()

        ' The list is cleared first, so a folder that cannot be read shows an empty list.
        Me.LB_Name.Items.Clear()

        Try

            ' Only archives directly in the folder are listed, not those in subfolders.
            fins = New DirectoryInfo(Me.sys_SelectedPath_UNCPath & Sys_Info_Separator).GetFiles("*.zip")

        Catch ex As Exception

            ' A folder that cannot be read lists nothing.
            Exit Sub

        End Try

        For Each nfi In fins

            Dim lbi As New ListBoxItem
            Dim sp As New StackPanel
            Dim chb As New CheckBox
            Dim tb As New TextBlock

            sp.Orientation = Orientation.Horizontal
            chb.VerticalAlignment = VerticalAlignment.Center
            ' Ticking a box also selects its row through Sel_List, which in turn extracts and
            ' previews that archive.
            AddHandler chb.Click, AddressOf Sel_List
            tb.Text = nfi.Name
            tb.Margin = New Thickness(4, 0, 0, 0)
            sp.Children.Add(chb)
            sp.Children.Add(tb)
            lbi.Content = sp
            ' OK_Click, Select_Item and the delete methods all read the archive from this Tag.
            lbi.Tag = nfi

            Me.LB_Name.Items.Add(lbi)

        Next

    End Sub

    Private Sub Sel_List(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Try

            ' The check box's parent is the StackPanel, and the StackPanel's parent is the
            ' ListBoxItem that holds it as Content.
            Dim sp As StackPanel = sender.Parent
            Dim lbi As ListBoxItem = CType(sp.Parent, ListBoxItem)

            LB_Name.SelectedItem = lbi

        Catch ex As Exception

            'NOP

        End Try

    End Sub

#End Region 'Metody Treeview

    Private Sub Select_Item(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles LB_Name.SelectionChanged

        ' Previews and state are cleared first, so a cleared selection leaves the panel blank.
        Me.Img_Preview.Source = Nothing
        Me.Img_SP1.Source = Nothing
        Me.Img_SP2.Source = Nothing
        Me.Img_SP3.Source = Nothing
        Me.Img_SP4.Source = Nothing

        Me.TBl_SettState.Text = ""

        If Me.LB_Name.SelectedItem Is Nothing Then

            'Nop

        Else

            Dim nfi As FileInfo
            Dim tmpArchivPath As String
            Dim tmpArchivDir As DirectoryInfo
            Dim dsts As String()
            Dim NumOfPic As Short = 0
            Dim PicStateOK As Boolean = False
            Dim pic As Picture
            Dim dinf_s As DirectoryInfo
            Dim fins_s As FileInfo()
            Dim fins As FileInfo()

            nfi = CType(Me.LB_Name.SelectedItem.Tag, FileInfo)
            ' Must produce the same folder that OK_Click computes for reading the config.
            tmpArchivPath = AppState.DataFolder & sys_Info_ArchivFolder & Sys_Info_Separator & Mid(nfi.Name, 1, nfi.Name.Length - nfi.Extension.Length) 'cesta objektu
            tmpArchivDir = New DirectoryInfo(tmpArchivPath)

            'Nastaveni atributu GUI
            Me.Lbl_WindowState.Content = "Nahrávám zdroj nastavení, prosím vyčkejte ..."
            ' Lets the label render before the extraction blocks the UI thread.
            Me.Dispatcher.Invoke( _
                DispatcherPriority.Background, _
                Function() 0)
            Me.Cursor = Cursors.Wait

            'Vytahnout veskere objekty do slozky..
            Try
                ' Entry names and the comment are read as UTF-8.
                Me.Zip_File = ZipFile.Read(nfi.FullName, New ReadOptions With {.Encoding = System.Text.Encoding.UTF8})

                For Each ze As ZipEntry In Me.Zip_File

                    ' Entries whose resolved path would fall outside the archive's folder, for
                    ' example names that climb out with "..", are skipped.
                    If Me.IsEntryInsideFolder(tmpArchivPath, ze.FileName) Then

                        ' Files already present from an earlier extraction into the same folder
                        ' are kept, not replaced.
                        ze.Extract(tmpArchivPath, ExtractExistingFileAction.DoNotOverwrite)

                    End If

                Next
            Catch ex As Exception
                ' A corrupt or protected archive: its error is shown, and it is closed and nothing
                ' more is read from it.
                Me.TBl_SettState.Text = ex.Message
                Me.Cursor = Cursors.Arrow
                Me.Lbl_WindowState.Content = ""
                If Me.Zip_File IsNot Nothing Then Me.Zip_File.Dispose()
                Exit Sub
            End Try

            ''načtení obsahu cesty.
            dsts = Split(Me.Zip_File.Comment, sys_Info_Separator_Arch, 2)
            ' Kept so that OK_Click can name the imported setting from the source part.
            Me.sys_SettingParts = dsts

            Try
                ' The archive comment holds the source at index 0 and the note at index 1, whole
                ' with its own line breaks. A comment without the separator has no index 1 and
                ' shows as empty.
                Me.TBl_Comment.Text = dsts(1) 'přidání poznámky
            Catch ex As Exception
                Me.TBl_Comment.Text = ""
            End Try

            'Nacteni verze 1.
            Try

                ' Top-level files: each picture in turn becomes the preview, so the last one found
                ' stays. Any config file marks the archive as readable.
                fins = tmpArchivDir.GetFiles 'soubory TAG + CFG, pokdu existuje
                For Each nfi_s In fins

                    If nfi_s.Extension = sys_Info_FileExtension_Obrazek Then

                        pic = New Picture(False)
                        pic.Create_NewPicture(nfi_s.FullName, 325, 210)
                        Me.Img_Preview.Source = pic.Image

                    End If

                    If nfi_s.Extension = sys_Info_FileExtension_Cfg Then

                        PicStateOK = True

                    End If

                Next

                If PicStateOK = True Then

                    If dsts(0) = "" Then

                        Me.TBl_SettState.Text = "Zdrojem je Brick verze 1"

                    Else

                        Me.TBl_SettState.Text = "Zdrojové nastavení: " & dsts(0)

                    End If

                Else

                    Me.TBl_SettState.Text = "Nastalá chyba! Obrázkové zobrazení nelze načíst."

                End If

                ' Pictures in subfolders fill the four slots in the order found. Further pictures
                ' are counted but not shown.
                For Each dinf_s In tmpArchivDir.GetDirectories

                    fins_s = dinf_s.GetFiles
                    For Each nfi_s In fins_s

                        If nfi_s.Extension = sys_Info_FileExtension_Obrazek Then

                            pic = New Picture(False)
                            pic.Create_NewPicture(nfi_s.FullName, 325, 210)

                            Select Case NumOfPic

                                Case 0

                                    Me.Img_SP1.Source = pic.Image

                                Case 1

                                    Me.Img_SP2.Source = pic.Image

                                Case 2

                                    Me.Img_SP3.Source = pic.Image

                                Case 3

                                    Me.Img_SP4.Source = pic.Image

                            End Select

                            NumOfPic += 1

                        End If

                    Next

                Next

            Catch ex As Exception

                ' A failure while reading pictures replaces any state text set above.
                Me.TBl_SettState.Text = "Problém v načtení obrázků, archivace nového typu."

            End Try

            'Nastaveni atributu GUI
            Me.Cursor = Cursors.Arrow
            Me.Lbl_WindowState.Content = ""

            ' Disposed only after the comment has been read. Zip_File keeps pointing at the
            ' disposed archive until the next selection.
            Me.Zip_File.Dispose()

        End If


    End Sub

    Private Function IsEntryInsideFolder(ByVal BaseFolder As String, ByVal EntryName As String) As Boolean

        Try

            ' The base always ends in exactly one separator. Without it, C:\Arch\Kit would also
            ' match the sibling C:\Arch\Kit2\x as a plain prefix.
            Dim tmpBase As String = System.IO.Path.GetFullPath(BaseFolder).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
            ' GetFullPath resolves ".." segments. Combine returns a rooted entry name unchanged,
            ' so such an entry fails the prefix test.
            Dim tmpTarget As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(tmpBase, EntryName))
            Return tmpTarget.StartsWith(tmpBase, StringComparison.OrdinalIgnoreCase)

        Catch ex As Exception

            ' A name that cannot form a path makes GetFullPath throw, and the entry counts as
            ' outside, so it is not extracted.
            Return False

        End Try

    End Function

#Region "TOOLTIP"

    ''' <summary>
    ''' All tooltip handlers of the target options pass straight to AppState.OnToolTipOpening.
    ''' </summary>
    Private Sub Tooltip_Source(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles Chb_Source.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    Private Sub Tooltip_Project(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles RB_Project.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    Private Sub Tooltip_ProjectList(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles CB_Project.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    Private Sub Tooltip_DelFile(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles Chb_DelFile.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    Private Sub Tooltip_Overwrite(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles Chb_Overwrite.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    Private Sub Tooltip_BaseSetting(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles RB_BaseSetting.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    Private Sub Tooltip_Setting(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles RB_Setting.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

#End Region

#End Region 'SYSTEM METHODS 

#Region "SELECTED SETTING"

    Private Sub CheckBox_SourceUnchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Chb_Source.Unchecked

        ' Checked and Unchecked can fire while InitializeComponent is still running, before the
        ' radio buttons are assigned. The Nothing check skips that early call.
        If Me.RB_BaseSetting IsNot Nothing Then

            Me.RB_BaseSetting.IsEnabled = True
            Me.RB_Setting.IsEnabled = True
            Me.RB_Project.IsEnabled = True

        End If

    End Sub

    Private Sub CheckBox_SourceChecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Chb_Source.Checked

        ' While the source option is ticked, no target radio button can be chosen. The Nothing
        ' check is the same load-order guard as in CheckBox_SourceUnchecked.
        If Me.RB_BaseSetting IsNot Nothing Then

            Me.RB_BaseSetting.IsEnabled = False
            Me.RB_Setting.IsEnabled = False
            Me.RB_Project.IsEnabled = False

        End If

    End Sub

    Private Sub RB_ProjectChecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RB_Project.Checked

        ' The same load-order guard, applied to Lbl_Project. The project list is built here only
        ' if the Loaded handler has not built it yet.
        If Me.Lbl_Project IsNot Nothing Then

            Me.Lbl_Project.Visibility = Visibility.Visible
            Me.CB_Project.Visibility = Visibility.Visible
            If Me.sys_Projects Is Nothing Then

                'Nahrani a nastaveni volby projektu
                'PROJEKTY
                Me.sys_Projects = New List(Of String)
                Me.sys_ProjectComb_Itemlist1 = ""

                For Each itm In AppState.SettingList

                    If InStr(Me.sys_ProjectComb_Itemlist1, Sys_Info_HranaDvojteckeVlevo & itm.Project & Sys_Info_HranaDvojteckeVlevo) = 0 Then

                        Me.sys_ProjectComb_Itemlist1 &= Sys_Info_HranaDvojteckeVlevo & itm.Project & Sys_Info_HranaDvojteckeVlevo

                        Me.sys_Projects.Add(itm.Project)

                    End If

                Next

            End If

            Me.CB_Project.ItemsSource = Me.sys_Projects
            ' Resets the combo text each time the option is chosen, discarding any name typed
            ' earlier.
            Me.CB_Project.Text = "Hlavní nastavení"

        End If

    End Sub

    Private Sub RB_ProjectUnchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RB_Project.Unchecked

        If Me.Lbl_Project IsNot Nothing Then

            Me.Lbl_Project.Visibility = Visibility.Hidden
            Me.CB_Project.Visibility = Visibility.Hidden

        End If

    End Sub

    Private Sub DeleteFunction()

        If Me.LB_Name.SelectedItem Is Nothing Then

            'Nop

        Else

            Dim tmpState As Boolean = False 'Metoda stejna jako ListboxDelete
            Dim nfi As FileInfo

            nfi = CType(Me.LB_Name.SelectedItem.Tag, FileInfo)

            ' Deletes the selected archive only after a Yes answer. The row is removed only when
            ' the delete succeeded.
            If MsgBox("Opravdu chceš smazat položku: " & nfi.Name & "?", MsgBoxStyle.YesNo, "UPOZORNĚNÍ") = MsgBoxResult.Yes Then

                Try

                    nfi.Delete()
                    tmpState = True

                Catch ex As Exception

                    Dim smsg As String = "Problém s vymazáním, soubor " & nfi.Name & " se možná nenachází na serveru."
                    MsgBox(smsg, MsgBoxStyle.Exclamation, "UPOZORNĚNÍ")

                End Try

                'Vymazat z Listbox-u
                Select Case tmpState

                    Case True

                        Me.LB_Name.Items.Remove(Me.LB_Name.SelectedItem)

                    Case Else

                        'Nop

                End Select

            End If

        End If

    End Sub

#End Region 'SELECTED SETTING

#Region "LISTBOX EVENT"

    Private Sub ListboxDelete(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Btn_Delete.Click

        Dim tmpState As Boolean = False
        Dim nfi As FileInfo

        ' Walks backwards so removing a row does not shift rows not yet visited. With ticked rows
        ' 0 and 2, row 2 goes first and row 0 stays at its index.
        Dim index As Short = Me.LB_Name.Items.Count - 1
        Dim itm As ListBoxItem
        Dim spl As StackPanel
        Dim clb As CheckBox

        While index >= 0

            itm = CType(Me.LB_Name.Items(index), ListBoxItem)
            spl = CType(itm.Content, StackPanel)
            ' Relies on the row layout from Set_ItemSetts, where the check box is the first child.
            clb = CType(spl.Children.Item(0), CheckBox)

            If clb.IsChecked = True Then

                nfi = CType(itm.Tag, FileInfo)
                ' Reset for each file, so one failure does not carry into the next row. A failed
                ' file shows a message and keeps its row.
                tmpState = False

                Try

                    nfi.Delete()
                    tmpState = True

                Catch ex As Exception

                    Dim smsg As String = "Problém s vymazáním, soubor " & nfi.Name & " se možná nenachází na serveru."
                    MsgBox(smsg, MsgBoxStyle.Exclamation, "UPOZORNĚNÍ")

                End Try

                If tmpState = True Then

                    Me.LB_Name.Items.Remove(itm)

                End If

            End If

            index -= 1

        End While

    End Sub

    Private Sub CB_ProjectLostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CB_Project.LostFocus

        ' Leaving the combo normalizes its text through AppState.Formate. OK_Click stores that
        ' text as the project name.
        sender.Text = AppState.Formate(CStr(sender.Text))

    End Sub

#End Region 'LISTBOX EVENT


End Class
End Namespace
