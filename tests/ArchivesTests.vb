Imports System.IO
Imports System.Linq
Imports Brick
Imports Helpers
Imports Ionic.Zip
Imports Xunit

''' <summary>
''' The settings archive as Window_SettingExport writes it and Window_SettingImport reads it:
''' WallpaperSetting.xml at the root, each texture in a folder named by AppState.RemExt, the
''' comment "name" vbCr "note" in UTF-8.
''' </summary>
Public Class ArchivesTests

    ''' <summary>
    ''' An archive written the way the export writes it gives back, read the way the import reads
    ''' it: the source name and the whole note (with its own line breaks and Czech letters), the
    ''' setting found by its file type, and the texture paths pointed at the unpacked copies. A
    ''' texture in two slots is written once; one the archive does not hold keeps its path.
    ''' </summary>
    <Fact>
    Public Sub ExportedArchive_ImportGivesSourceNoteSettingAndTextures()
        Dim Work As String = Path.Combine(Path.GetTempPath(), "ArchivesTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Work)
        Try
            ' The export's side: the paths the setting holds are the exporter's Windows paths.
            Dim Brick As String = "C:\Textures\old.set\brick.png"
            Dim Missing As String = "C:\Textures\stone.png"
            Dim TexFile As String = Path.Combine(Work, "brick.png")
            File.WriteAllBytes(TexFile, {1, 2, 3})
            Dim Setting As New Class_Setting_2("Preset", Brick, Brick, Missing)
            Setting.Add_BrickSet("TB_SHeight", "7")
            Setting.Add_BrickSet("Encadrement", "Embossed")
            Dim CfgFile As String = Path.Combine(Work, "WallpaperSetting.xml")
            Dim Settings As New Class_Settings_2()
            Settings.Add(Setting)
            Settings.XMLSerialize(CfgFile)

            Dim ZipName As String = Path.Combine(Work, "Zeď (OMB).zip")
            Using MyZip As New ZipFile
                MyZip.AlternateEncoding = System.Text.Encoding.UTF8
                MyZip.AlternateEncodingUsage = ZipOption.AsNecessary
                MyZip.Comment = "Zeď" + vbCr + "řádek 1" & vbCrLf & "řádek 2"
                MyZip.AddFile(CfgFile, "")
                MyZip.UpdateFile(TexFile, AppState.RemExt(Setting.GrooveTexturePath, True))
                MyZip.UpdateFile(TexFile, AppState.RemExt(Setting.StructureTexturePath, True))
                MyZip.Save(ZipName)
            End Using

            ' The import's side.
            Dim ArchivPath As String = Path.Combine(Work, AppState.sys_Info_ArchivFolder, "Zeď (OMB)")
            Dim dsts As String()
            Using Zip_File As ZipFile = ZipFile.Read(ZipName, New ReadOptions With {.Encoding = System.Text.Encoding.UTF8})
                Assert.Equal({"WallpaperSetting.xml", "brick/brick.png"}, Zip_File.Select(Function(ze) ze.FileName).ToArray())
                For Each ze As ZipEntry In Zip_File
                    ze.Extract(ArchivPath, ExtractExistingFileAction.DoNotOverwrite)
                Next
                dsts = Split(Zip_File.Comment, AppState.sys_Info_Separator_Arch, 2)
            End Using
            Assert.Equal({"Zeď", "řádek 1" & vbCrLf & "řádek 2"}, dsts)

            Dim Cfg As FileInfo() = New DirectoryInfo(ArchivPath).GetFiles("*" & AppState.sys_Info_FileExtension_Cfg)
            Dim Back As Class_Setting_2 = Class_Settings_2.XMLDeserialize(Cfg.Single().FullName).Single()
            AppState.SetArchivTextures(Back, ArchivPath)

            Dim Copy As String = Path.Combine(ArchivPath, "brick", "brick.png")
            Assert.Equal(Copy, Back.GrooveTexturePath)
            Assert.Equal(Copy, Back.StructureTexturePath)
            Assert.Equal({1, 2, 3}, File.ReadAllBytes(Back.StructureTexturePath).Select(Function(b) CInt(b)).ToArray())
            Assert.Equal(Missing, Back.StructureTexturePath2)
            Assert.Equal("Embossed", Back.Get_Value("Encadrement"))
            Assert.Equal("7", Back.Get_Value("TB_SHeight"))
        Finally
            Directory.Delete(Work, True)
        End Try
    End Sub

    ''' <summary>
    ''' The archive folder of a texture is its file name without extension; a dot in a folder
    ''' name is no extension, and only the last dot of the name is.
    ''' </summary>
    <Fact>
    Public Sub RemExt_DropsOnlyTheFileExtension()
        Assert.Equal("brick.old", AppState.RemExt("C:\Textures\brick.old.png", True))
        Assert.Equal("brick", AppState.RemExt("C:\my.textures\brick", True))
        Assert.Equal("C:\my.textures\brick", AppState.RemExt("C:\my.textures\brick", False))
    End Sub

    ''' <summary>
    ''' The folders of the import tree are listed by name, ignoring case.
    ''' </summary>
    <Fact>
    Public Sub OrderByAsc_Func_SortsFoldersIgnoringCase()
        Dim Folders As New List(Of DirectoryInfo) From {New DirectoryInfo("beta"), New DirectoryInfo("Gamma"), New DirectoryInfo("Alpha")}
        Folders.Sort(AddressOf AppState.OrderByAsc_Func)
        Assert.Equal({"Alpha", "beta", "Gamma"}, Folders.Select(Function(d) d.Name).ToArray())
    End Sub

End Class
