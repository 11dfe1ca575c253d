Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes
Imports Ionic.Zip
Imports Helpers

Namespace Brick
''' <summary>
''' This dialog writes the ticked items into a numbered zip in DataFolder\Export. Source1 is
''' previewed in Img_SP1, and Source2 to Source4 in Img_SP2 to Img_SP4.
''' </summary>
Public Class Window_SettingExport
    '===============================
    '=        Public Methode       =
    '===============================
    ''' <summary>
    ''' Dialogue d'exportation
    ''' </summary>
    ''' <param name="Pict">La photo a afficher</param>
    ''' <param name="Source1">La photo de la groove a afficher</param>
    ''' <param name="Source2">La photo de la struture a afficher</param>
    ''' <param name="Source3">La photo de la struture a afficher</param>
    ''' <param name="Source4">La photo de la struture a afficher</param>
    Public Sub New(ByVal Pict As Picture, ByVal Source1 As BitmapSource, ByVal Source2 As BitmapSource, ByVal Source3 As BitmapSource, ByVal Source4 As BitmapSource)
        'Par Défaut
        InitializeComponent()
        'Affectation de la photo
        Picture = Pict
        Source_Groov = Source1
        Source_Struct1 = Source2
        Source_Struct2 = Source3
        Source_Struct3 = Source4
    End Sub

    '===============================
    '=          Private            =
    '===============================
    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MyBase.Loaded
        ' Previews are set here because the Checked events raised during InitializeComponent were
        ' skipped by their null tests.
        If ChB_Textur.IsChecked Then Img_Preview.Source = Picture.Image
        If ChB_Groove.IsChecked Then Img_SP1.Source = Source_Groov
        If ChB_Struct1.IsChecked Then Img_SP2.Source = Source_Struct1
        If ChB_Struct2.IsChecked Then Img_SP3.Source = Source_Struct2
        If ChB_Struct3.IsChecked Then Img_SP4.Source = Source_Struct3
    End Sub
    Private Sub ChB_Textur_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles ChB_Textur.Checked
        ' The boxes are checked in XAML, so this handler runs inside InitializeComponent before
        ' Img_Preview exists and before Picture is set. The null test skips that early call.
        If Img_Preview IsNot Nothing Then Img_Preview.Source = Picture.Image
    End Sub
    Private Sub ChB_Textur_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles ChB_Textur.Unchecked
        If Img_Preview IsNot Nothing Then Img_Preview.Source = Nothing
    End Sub
    Private Sub ChB_Groove_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles ChB_Groove.Checked
        If Img_SP1 IsNot Nothing Then Img_SP1.Source = Source_Groov
    End Sub
    Private Sub ChB_Struct1_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles ChB_Struct1.Checked
        If Img_SP2 IsNot Nothing Then Img_SP2.Source = Source_Struct1
    End Sub
    Private Sub ChB_Struct2_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles ChB_Struct2.Checked
        If Img_SP3 IsNot Nothing Then Img_SP3.Source = Source_Struct2
    End Sub
    Private Sub ChB_Struct3_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles ChB_Struct3.Checked
        If Img_SP4 IsNot Nothing Then Img_SP4.Source = Source_Struct3
    End Sub
    Private Sub ChB_Groove_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles ChB_Groove.Unchecked
        If Img_SP1 IsNot Nothing Then Img_SP1.Source = Nothing
    End Sub
    Private Sub ChB_Struct1_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles ChB_Struct1.Unchecked
        If Img_SP2 IsNot Nothing Then Img_SP2.Source = Nothing
    End Sub
    Private Sub ChB_Struct2_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles ChB_Struct2.Unchecked
        If Img_SP3 IsNot Nothing Then Img_SP3.Source = Nothing
    End Sub

    Private Sub ChB_Struct3_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles ChB_Struct3.Unchecked
        If Img_SP4 IsNot Nothing Then Img_SP4.Source = Nothing
    End Sub

    Private Sub BtnOK_Click(sender As Object, e As RoutedEventArgs) Handles Btn_OK.Click
        Dim MyZip As New ZipFile
        ' The comment and the entry names are always written in UTF-8, even where code page 437
        ' would hold them (é, ü): the import reads them back as UTF-8.
        MyZip.AlternateEncoding = System.Text.Encoding.UTF8
        MyZip.AlternateEncodingUsage = ZipOption.Always
        Dim Picture_Setting As Class_Setting_2 = Picture.Setting
        Dim Setting As New Class_Settings_2
        Dim MyDirInfo As New IO.DirectoryInfo(AppState.DataFolder + "\Export")
        ' The timestamp is only used as the archive name when TB_Name is empty. Hyphens replace
        ' colons, which are not allowed in file names.
        Dim DefaultName As String = Format(Now, "yyyy-MM-dd HH-mm-ss")
        Dim i As Int16 = 0
        If Not MyDirInfo.Exists Then MyDirInfo.Create()
        Dim the_name As String = TB_Name.Text
        If the_name = "" Then the_name = DefaultName
        ' The first line of the archive comment is the export name, followed by a carriage return
        ' and the user's comment.
        MyZip.Comment = the_name + sys_Info_Separator_Arch + TB_Comment.Text

        ' fil the zip file, choose what we want in the zip file
        If ChB_Setting.IsChecked Then
            Setting.Add(Picture_Setting)
            ' The settings are written to one fixed file in DataFolder, so each export overwrites
            ' the previous one before it is added.
            Setting.XMLSerialize(AppState.DataFolder + "\WallpaperSetting.xml")
            MyZip.CompressionLevel = Ionic.Zlib.CompressionLevel.BestCompression
            MyZip.AddFile(AppState.DataFolder + "\WallpaperSetting.xml", "")
        End If
        ' Add the texture if exist and checked
        If ChB_Textur.IsChecked Then
            Dim Path As String = If(Picture.Save_Picture(), AppState.DataFolder & Picture.PictureSourcePath, "")
            ' An empty path or a missing file is skipped without any message, so the archive can
            ' end up with fewer entries than were ticked.
            If Not Path = "" Then
                Dim Attachment As New FileInfo(Path)
                If Attachment.Exists Then MyZip.AddFile(Path, "")
            End If
        End If
        ' Add the groove texture if exist and checked
        If ChB_Groove.IsChecked Then
            Dim Path As String = Picture_Setting.GrooveTexturePath
            If Not Path = "" Then
                Dim Attachment As New FileInfo(Path)
                ' The texture goes at the archive root, but this entry goes under the folder name
                ' returned by AppState.RemExt. UpdateFile takes a texture used in two slots once,
                ' where AddFile would throw on the second.
                If Attachment.Exists Then MyZip.UpdateFile(Path, AppState.RemExt(Path, True))
            End If
        End If
        ' Add the Structure1 texture if exist and checked
        If ChB_Struct1.IsChecked Then
            Dim Path As String = Picture_Setting.StructureTexturePath
            If Not Path = "" Then
                Dim Attachment As New FileInfo(Path)
                If Attachment.Exists Then MyZip.UpdateFile(Path, AppState.RemExt(Path, True))
            End If
        End If
        ' Add the Structure2 texture if exist and checked
        If ChB_Struct2.IsChecked Then
            Dim Path As String = Picture_Setting.StructureTexturePath2
            If Not Path = "" Then
                Dim Attachment As New FileInfo(Path)
                If Attachment.Exists Then MyZip.UpdateFile(Path, AppState.RemExt(Path, True))
            End If
        End If
        ' Add the Structure3 texture if exist and checked
        If ChB_Struct3.IsChecked Then
            Dim Path As String = Picture_Setting.Get_Value("Encadrement")
            ' A value of "Embossed" or an empty value has no file to add. Any other value is
            ' treated as a file path.
            If Not Path = "Embossed" And Not Path = "" Then
                Dim Attachment As New FileInfo(Path)
                If Attachment.Exists Then MyZip.UpdateFile(Path, AppState.RemExt(Path, True))
            End If
        End If

        ' The first attempt has no number. A number is only added when this file already exists.
        Dim FileName As String = MyDirInfo.FullName + "\" + the_name + " (OMB).zip"
        Dim Attachment1 As New FileInfo(FileName)
        While Attachment1.Exists
            i += 1
            ' The counter climbs until a free name is found. With i = 2 the format "00)" gives
            ' "02)", so the file is "Name (02) (OMB).zip".
            FileName = MyDirInfo.FullName + "\" + the_name + " (" + Format(i, "00)") + " (OMB).zip"
            Attachment1 = New FileInfo(FileName)
        End While
        MyZip.Save(FileName)
        AppState.RemTempo()
        MyZip.Dispose()
        DialogResult = True
        Close()
    End Sub

    Private Sub TB_Name_PreviewKeyDown(ByVal sender As Object, ByVal e As Input.KeyEventArgs) Handles TB_Name.PreviewKeyDown
        e.Handled = AppState.GeneralPreviewKeyDown(sender, AppState.HotkeyScope.InLimit, e.Key.ToString)
    End Sub

    Private Sub TB_Name_PreviewKeyUp(ByVal sender As Object, ByVal e As Input.KeyEventArgs) Handles TB_Name.PreviewKeyUp
        AppState.GeneralPreviewKeyUp(sender, e.Key.ToString)
    End Sub

    Private Sub TB_Name_ToolTipOpening(ByVal sender As Object, ByVal e As ToolTipEventArgs) Handles TB_Name.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    Private Sub TB_Comment_ToolTipOpening(ByVal sender As Object, ByVal e As ToolTipEventArgs) Handles TB_Comment.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub

    ' ">>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>"
    ' ">>>>>>>>>>>> Propriétés Privés  <<<<<<<<<<"

    Private Picture As Picture
    Private Source_Groov As BitmapSource
    Private Source_Struct1 As BitmapSource
    Private Source_Struct2 As BitmapSource
    Private Source_Struct3 As BitmapSource
End Class
End Namespace
