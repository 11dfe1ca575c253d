Namespace Helpers
Partial Public Module AppState

    ''' <summary>
    ''' The archive layout Window_SettingExport writes and Window_SettingImport reads: at the root
    ''' the setting (WallpaperSetting.xml) and the picture (JPEG, as Picture.Save_Picture writes
    ''' it), each texture in a folder named after its file without extension, and the comment
    ''' "name" &amp; vbCr &amp; "note" (sys_Info_Separator_Arch). Paths use Windows separators.
    ''' </summary>
    Public Const Sys_Info_Separator As String = "\"
    Public Const sys_Info_Separator_Arch As String = vbCr
    Public Const sys_Info_FileExtension_Obrazek As String = ".jpg"
    Public Const sys_Info_FileExtension_Cfg As String = ".xml"

    ''' <summary>
    ''' The folder under DataFolder that archives are unpacked into, one subfolder per archive.
    ''' The imported textures stay there.
    ''' </summary>
    Public Const sys_Info_ArchivFolder As String = "Archiv"

    ''' <summary>
    ''' Wraps each project name when the import window collects them, so a name is only found
    ''' whole. ":" cannot occur in a project name, which is a folder name.
    ''' </summary>
    Public Const Sys_Info_HranaDvojteckeVlevo As String = ":"

    ''' <summary>
    ''' Tag of the placeholder child that gives an unread folder of the import tree its expander.
    ''' </summary>
    Public Const sys_Info_TempItem As String = "~temp~"

    ''' <summary>
    ''' The open export and import dialogs.
    ''' </summary>
    Public SetExportSetting As Brick.Window_SettingExport
    Public SetImport As Brick.Window_SettingImport

    ''' <summary>
    ''' While set, choosing a folder in the import tree does not list its archives.
    ''' </summary>
    Public SelectedPathChanged As Boolean = False

    ''' <summary>
    ''' The folder the import dialog opens at: where the export writes.
    ''' </summary>
    Public ReadOnly Property FileTemplate As String
        Get
            Return DataFolder & "Export"
        End Get
    End Property

    ''' <summary>
    ''' The path without its extension; with NameOnly the bare name, so "C:\tex\brick.png" gives
    ''' "brick", the archive folder of that texture. A dot in a folder name is no extension.
    ''' </summary>
    Public Function RemExt(ByVal FilePath As String, ByVal NameOnly As Boolean) As String
        Dim Sep As Integer = InStrRev(FilePath, Sys_Info_Separator)
        Dim Dot As Integer = InStrRev(FilePath, ".")
        If Dot > Sep Then FilePath = Left(FilePath, Dot - 1)
        If NameOnly Then FilePath = Mid(FilePath, Sep + 1)
        Return FilePath
    End Function

    ''' <summary>
    ''' Deletes the temporary files the export wrote into DataFolder\Temp (the picture). A file
    ''' still open stays.
    ''' </summary>
    Public Sub RemTempo()
        DeleteFiles(DataFolder & "Temp", "*")
    End Sub

    ''' <summary>
    ''' Runs when the import dialog closes, however it closes: it is no longer the open one.
    ''' </summary>
    Public Sub OnDialogClosed()
        SetImport = Nothing
    End Sub

    ''' <summary>
    ''' Orders the folders of the import tree by name, ignoring case.
    ''' </summary>
    Public Function OrderByAsc_Func(ByVal x As System.IO.DirectoryInfo, ByVal y As System.IO.DirectoryInfo) As Integer
        Return String.Compare(x.Name, y.Name, True)
    End Function

    ''' <summary>
    ''' Points the texture paths of a setting unpacked into ArchivPath at the copies the archive
    ''' holds (ArchivPath\name\file, as the export lays them out). A texture the archive does not
    ''' hold keeps its path; so does "Embossed" for the third stone ("Encadrement").
    ''' </summary>
    Public Sub SetArchivTextures(ByVal Setting As Brick.Class_Setting_2, ByVal ArchivPath As String)
        Setting.GrooveTexturePath = ArchivTexture(Setting.GrooveTexturePath, ArchivPath)
        Setting.StructureTexturePath = ArchivTexture(Setting.StructureTexturePath, ArchivPath)
        Setting.StructureTexturePath2 = ArchivTexture(Setting.StructureTexturePath2, ArchivPath)
        If Setting.BrickSets Is Nothing Then Exit Sub
        For Each BS As Brick.Class_BrickSet In Setting.BrickSets
            If BS.SetName = "Encadrement" Then BS.SetValue = ArchivTexture(BS.SetValue, ArchivPath)
        Next
    End Sub

    Private Function ArchivTexture(ByVal TexPath As String, ByVal ArchivPath As String) As String
        If TexPath = "" Then Return TexPath
        Dim Copy As String = System.IO.Path.Combine(ArchivPath, RemExt(TexPath, True), Mid(TexPath, InStrRev(TexPath, Sys_Info_Separator) + 1))
        If System.IO.File.Exists(Copy) Then Return Copy
        Return TexPath
    End Function

End Module
End Namespace
