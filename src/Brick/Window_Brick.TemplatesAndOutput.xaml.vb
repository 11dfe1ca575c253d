' Handles the texture-slot clear buttons, the scale and brightness sliders, saving the current
' result as a project template, opening saved templates, PNG export and copying to the clipboard.
' Clearing a slot and changing the scale both end with DoReset followed by RestrictText on the
' height and width boxes. Saving a template and exporting share one route: WriteTempImage turns
' TargetBitmap into a temporary PNG, that file is copied to its target, and DeleteTempImages
' removes the temporaries. Templates are tracked in SettingList, which is written to and read back
' from TemplatesFile, while the images live under DataFolder's Projects folder as .bwp files.
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Helpers.AppState


Namespace Brick
Partial Public Class Window_Brick
    Inherits System.Windows.Window

    ''' <summary>
    ''' Clearing slot 2 empties its preview, source, path and labels, then DoReset and RestrictText run
    ''' so the size boxes are checked against limits that no longer count this texture.
    ''' </summary>
    Private Sub ResetTexture2(ByVal e As Object, ByVal o As RoutedEventArgs) Handles Btn_TexCol2Clear.Click

        Img_ColTex2.Source = Nothing
        Texture2Source = Nothing

        Texture2Path = ""
        Texture3Label.Content = ""
        Texture2Name = ""
        ' Both size labels go back to their default texts Text_TexHeight and Text_TexWidth, so the
        ' slot shows no dimensions once its image is gone.
        Lbl_Coltex2Height.Content = Text_TexHeight
        Lbl_Coltex2Width.Content = Text_TexWidth
        Call DoReset()
        Call RestrictText(TB_SHeight)
        Call RestrictText(TB_SWidth)

    End Sub
    ''' <summary>
    ''' A left click on the third colour texture border loads a texture into TextureSlot.Color3
    ''' through LoadColTexture.
    ''' </summary>
    Private Sub OnImageSlot3MouseUp(ByVal e As Object, ByVal o As MouseButtonEventArgs) Handles Brd_ColTex3.MouseLeftButtonUp
        Call LoadColTexture(TextureSlot.Color3)
    End Sub
    ''' <summary>
    ''' Mirrors ResetTexture2 for slot 3, but clears the _ColTex3 field directly, and slot 3's name
    ''' label is Texture4Label, just as slot 2 uses Texture3Label.
    ''' </summary>
    Private Sub ResetTexture3(ByVal e As Object, ByVal o As RoutedEventArgs) Handles Btn_TexCol3Clear.Click

        Img_ColTex3.Source = Nothing
        Texture3Source = Nothing

        _ColTex3 = ""
        Texture4Label.Content = ""
        Texture3Name = ""
        Lbl_Coltex3Height.Content = Text_TexHeight
        Lbl_Coltex3Width.Content = Text_TexWidth
        Call DoReset()
        Call RestrictText(TB_SHeight)
        Call RestrictText(TB_SWidth)

    End Sub
    ''' <summary>
    ''' Tooltip text for the scale slider comes from the shared handler in Helpers.AppState, the
    ''' same one the brightness slider uses.
    ''' </summary>
    Private Sub Sld_Scale_ToolTipOpening(ByVal e As Object, ByVal o As ToolTipEventArgs) Handles Sld_Scale.ToolTipOpening
        Helpers.AppState.OnToolTipOpening(e, o)
    End Sub
    ''' <summary>
    ''' Runs the same DoReset and RestrictText sequence as clearing a texture slot, so both size
    ''' boxes are checked again after every scale change.
    ''' </summary>
    Private Sub OnScaleChanged(ByVal o As Object, ByVal e As RoutedPropertyChangedEventArgs(Of Double)) Handles Sld_Scale.ValueChanged
        Call DoReset()
        Call RestrictText(TB_SHeight)
        Call RestrictText(TB_SWidth)
    End Sub

    ''' <summary>
    ''' Each empty Then branch makes the save quietly do nothing: no TargetBitmap, no selected cell,
    ''' an empty cell, an image without a Tag, or no Picture at the index that CInt makes from that
    ''' Tag.
    ''' </summary>
    Private Sub SaveTemplate(ByVal e As Object, ByVal o As RoutedEventArgs) Handles Btn_SaveTemplate.Click

        Dim added As Boolean = True
        If TargetBitmap Is Nothing Then
        Else

            If SelectedCell Is Nothing Then
            Else

                If SelectedCell.Child Is Nothing Then
                Else

                    Dim Image As Image = SelectedCell.Child
                    If Image.Tag Is Nothing Then
                    Else

                        Dim Pic As Picture = Pictures(CInt(Image.Tag))

                        If Pic Is Nothing Then
                        Else

                            Dim N_TMPL As New Class_Setting_2
                            Dim projectpath = DataFolder + "Projects\"
                            Dim writepath_DI As New DirectoryInfo(projectpath)
                            ' Starts as TemplatesFile, but is replaced by the .bwp target path
                            ' before it is used.
                            Dim writepath_FI As New FileInfo(TemplatesFile)
                            Dim P_string As String = ""
                            Dim P_List As New List(Of String)()
                            Dim ProjectSaveDia As New Window_Input_TextName()
                            'Show Project add dialog
                            'Get List of projects and scan
                            For Each SI As Class_Setting_2 In SettingList
                                ' Each project is wrapped in line feeds, so InStr only finds whole
                                ' names. For example, projects "Walls", "Walls", "Roof" give
                                ' P_List "Walls", "Roof", and "Wall" would not match "Walls"
                                ' because the search includes the trailing line feed.
                                If InStr(P_string, vbLf & SI.Project & vbLf) = 0 Then
                                    P_string = P_string & vbLf & SI.Project & vbLf
                                    P_List.Add(SI.Project)
                                End If
                            Next
                            ProjectSaveDia.CB_Project.ItemsSource = P_List
                            ProjectSaveDia.Project = ProjectAct
                            ' The default name is a timestamp; "hh" gives a 12-hour clock, so the
                            ' same time in the morning and the afternoon gives the same default
                            ' name.
                            ProjectSaveDia.PictureName = "TEMPLATE_" & Format(Now, "dd-MM-yyyy_hh-mm-ss")
                            ' ShowDialog returns a nullable Boolean, so only an accepted dialog
                            ' counts; a cancel skips straight to closing the dialog.
                            If ProjectSaveDia.ShowDialog = True Then
                                'Save TEMPLATE With Project And Picturename. OK.

                                'Check Project and Picturename
                                ProjectAct = ProjectSaveDia.Project
                                LastPictureName = ProjectSaveDia.PictureName

                                'Setup Write PATH and FILE and CHECK PATHS
                                If writepath_DI.Exists = False Then
                                    writepath_DI.Create()
                                End If

                                ' The template image goes to Projects\<project>\<picture
                                ' name>.bwp, and its folder is created when it is missing.
                                writepath_FI = New FileInfo(projectpath & "\" & ProjectSaveDia.Project & "\" & ProjectSaveDia.PictureName & ".bwp")

                                If writepath_FI.Directory.Exists = False Then
                                    writepath_FI.Directory.Create()
                                End If

                                'SETTINGS protection and listing

                                For Each STMPL In SettingList
                                    ' An existing entry with the same project and name is reused
                                    ' instead of adding a duplicate. Answering No closes the
                                    ' dialog and leaves the method before SettingList or any file
                                    ' is touched.
                                    If STMPL.Project = ProjectSaveDia.Project Then
                                        If STMPL.Name = ProjectSaveDia.PictureName Then
                                            N_TMPL = STMPL
                                            added = False

                                            If MsgBox("Project and PictureName Combination Already Exists." & vbNewLine & "Do you wish to Overwrite?", MsgBoxStyle.YesNo, "Save Template Alert") = MsgBoxResult.No Then ProjectSaveDia.Close() : ProjectSaveDia = Nothing : STMPL = Nothing : N_TMPL = Nothing : Exit Sub
                                            Exit For

                                        End If
                                    End If
                                Next

                                ' Whatever FillSetting returns is the object that is named, added
                                ' and assigned to Pic.Setting below.
                                N_TMPL = FillSetting(N_TMPL)

                                ' HeightVariations is set back to DefaultVariations on every save,
                                ' including an overwrite.
                                N_TMPL.HeightVariations = DefaultVariations
                                N_TMPL.Project = ProjectSaveDia.Project
                                ' Only a new entry gets its name set and is appended; an
                                ' overwritten entry keeps its place and its name.
                                If added Then
                                    N_TMPL.Name = ProjectSaveDia.PictureName
                                    SettingList.Add(N_TMPL)
                                End If

                                ' An empty string from WriteTempImage means no temporary PNG was
                                ' written.
                                Dim templ_tmp = WriteTempImage(TargetBitmap)
                                If templ_tmp = "" Then
                                    ' A new template leaves the list again, so no later save
                                    ' writes it without its PNG.
                                    If added Then SettingList.Remove(N_TMPL)
                                    MsgBox("Source file not present." & vbNewLine & "Save aborted.", MsgBoxStyle.Exclamation, "Saving Error")
                                Else
                                    Dim templ_FI = New FileInfo(templ_tmp)
                                    ' When the temporary file is missing, neither the copy nor the
                                    ' serialization happens, and no message is shown.
                                    If templ_FI.Exists Then
                                        Try

                                            ' The True argument lets the copy overwrite an
                                            ' existing .bwp, which the overwrite prompt above has
                                            ' already confirmed.
                                            templ_FI.CopyTo(writepath_FI.FullName, True)

                                            ' The settings file is written only after the PNG copy
                                            ' succeeds. Pic.Setting is assigned at that point too,
                                            ' so a failed copy leaves both unchanged, and a new
                                            ' template leaves the list again.
                                            SettingList.XMLSerialize(TemplatesFile)
                                            Lbl_TextureName.Content = N_TMPL.Name
                                            Pic.Setting = N_TMPL

                                        Catch ex As Exception
                                            ' Any exception from the copy or from XMLSerialize
                                            ' lands here, and the message names the target .bwp
                                            ' path.
                                            If added Then SettingList.Remove(N_TMPL)
                                            MsgBox("Missing rights to write to file: " & writepath_FI.FullName & vbNewLine &
                                                   "Please check the file permissions or disable your Anti-Virus.",
                                                   MsgBoxStyle.Exclamation, "Saving Error")
                                        End Try
                                    End If
                                    ' Temporary images are deleted whether the copy succeeded or
                                    ' not, but only once WriteTempImage has returned a path.
                                    DeleteTempImages()
                                End If

                            End If
                            ' The dialog is closed here after both accept and cancel; the
                            ' declined-overwrite path closes it itself before leaving.
                            ProjectSaveDia.Close()
                            ProjectSaveDia = Nothing
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' SettingList is reloaded from TemplatesFile on every open, so matching uses what was last
    ''' saved. A missing file gives an empty list, and then no loaded picture gets settings.
    ''' </summary>
    Private Sub LoadPictures(ByVal e As Object, ByVal o As RoutedEventArgs) Handles Btn_OpenTemplate.Click
        Dim N_TMPL As New Class_Setting_2
        Dim OTMPL As New Window_OpenPFile()
        Dim rd As New FileInfo(TemplatesFile)
        If rd.Exists Then
            SettingList = Class_Settings_2.XMLDeserialize(rd.FullName)
        Else
            SettingList = New Class_Settings_2()
        End If

        If OTMPL.ShowDialog = True Then

            Dim writepath_DI As String
            writepath_DI = DataFolder & "Templates"
            ' CreateDirectory does nothing when the Templates folder already exists.
            Directory.CreateDirectory(writepath_DI)

            For Each F As String In OTMPL.Files

                ' F is relative to the Projects folder, e.g. "Walls\Red.bwp" gives project "Walls"
                ' and file "Red.bwp".
                Dim name = Split(F, "\")
                rd = New FileInfo(DataFolder & "Projects\" & F)

                ' A missing file only shows a message, and the loop goes on with the next selected
                ' file.
                If rd.Exists = False Then
                    MsgBox("Template Loading Error! Missing Template file!", MsgBoxStyle.Exclamation, "Template Open Error")
                Else

                    ' The .bwp is copied as a timestamped PNG into the Templates folder, and that
                    ' copy is what the Picture is built from.
                    Dim N_FILESTOLOAD = writepath_DI & "\" & Format(Now, "dd-MM-yyyy_hh-mm-ss") & ".png"
                    rd.CopyTo(N_FILESTOLOAD, True)

                    Dim NPIC As New Picture(N_FILESTOLOAD, False)

                    For Each STMPL In SettingList
                        ' Mid drops the last four characters (".bwp"), so "Red.bwp" matches the
                        ' template named "Red". When no template matches, no settings are applied.
                        If STMPL.Project = name(0) And STMPL.Name = Mid(name(1), 1, name(1).Length - 4) Then
                            ' Only the first matching template is applied, because the loop exits
                            ' right after it.
                            ApplyPicture(NPIC, STMPL)
                            Exit For
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    Private Sub ExportFile(ByVal e As Object, ByVal o As RoutedEventArgs) Handles Btn_Save.Click
        If TargetBitmap Is Nothing Then
        Else

            _saveDialog = New SaveFileDialog()
            _saveDialog.Filter = "PNG Image|*.png"
            ' The dialog is filled in this order: the last export's full file name if there is
            ' one, otherwise _SavePath as the starting folder, otherwise DefaultDirectory when it
            ' is not empty.
            If Not LastExportPath = "" Then
                _saveDialog.FileName = LastExportPath
            Else

                If _SavePath = "" Then
                    If Not DefaultDirectory = "" Then
                        _saveDialog.InitialDirectory = DefaultDirectory
                    End If
                Else
                    _saveDialog.InitialDirectory = _SavePath
                End If
            End If

            If _saveDialog.ShowDialog = True Then

                LastExportPath = _saveDialog.FileName
                Dim Splitter() As String
                ' The last path part is dropped to keep the folder. For example, "C:\Out\a.png"
                ' splits into "C:", "Out", "a.png", ReDim keeps indexes 0 to 1, and Join gives
                ' "C:\Out".
                Splitter = Split(LastExportPath, "\")
                If Splitter.Length > 0 Then
                    ReDim Preserve Splitter(Splitter.GetUpperBound(0) - 1)
                    _SavePath = Join(Splitter, "\")
                End If


                ' Export uses the same temporary-PNG route as template saving.
                Dim SavePic As String = WriteTempImage(TargetBitmap)

                If SavePic = "" Then
                    MsgBox("Source file not present." & vbNewLine & "Save aborted.", MsgBoxStyle.Exclamation, "Saving Error")
                Else

                    Dim saveTo = New FileInfo(SavePic)

                    If saveTo.Exists Then
                        Try
                            saveTo.CopyTo(_saveDialog.FileName, True)
                        Catch ex As Exception
                            MsgBox("Missing rights to write to file: " & _saveDialog.FileName & vbNewLine &
                                   "Please check the file permissions or disable your Anti-Virus.", MsgBoxStyle.Exclamation, "Saving Error")
                        End Try
                        ' The temporary image is deleted after the copy attempt, whether it
                        ' succeeded or failed.
                        DeleteTempImages()
                    End If
                End If

            End If

        End If
    End Sub
    Private Sub CopyImageToClipboard(ByVal e As Object, ByVal o As RoutedEventArgs) Handles Btn_Clip.Click
        If TargetBitmap Is Nothing Then
        Else

            Dim destination As New MemoryStream
            Dim encoder As New System.Windows.Media.Imaging.PngBitmapEncoder()
            Dim tmpf = DataFolder & "Templates"
            Dim saver As FileStream = Nothing
            Dim di As New DirectoryInfo(tmpf)
            Dim sf = tmpf & "\" & Format(Now, "dd-MM-yyyy_hh-mm-ss") & ".png"

            If di.Exists = False Then
                di.Create()
            End If

            ' The stream is opened for reading and writing so that the PNG just encoded into it
            ' can be read back from the same stream.
            saver = New FileStream(sf, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)

            encoder.Interlace = System.Windows.Media.Imaging.PngInterlaceOption.Off
            encoder.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(TargetBitmap))
            encoder.Save(saver)
            encoder = Nothing

            Dim chk As New FileInfo(sf)
            If chk.Exists Then
                ' The encoder leaves the stream at its end, so it is rewound before System.Drawing
                ' reads the image from it.
                saver.Position = 0
                Dim SaveMap As New System.Drawing.Bitmap(saver)
                ' The image is encoded again as PNG into the in-memory stream, which is the stream
                ' given to the clipboard.
                SaveMap.Save(destination, System.Drawing.Imaging.ImageFormat.Png)
                SaveMap.Dispose()
                ' Clearing first means the clipboard holds only the "PNG" entry set on the next
                ' line.
                Clipboard.Clear()
                Clipboard.SetData("PNG", destination)

            End If

            DeleteTempImages()

            saver.Close()
            saver = Nothing
        End If
    End Sub
    Private Sub OnSliderToolTipOpening(ByVal e As Object, ByVal o As ToolTipEventArgs) Handles Sldr_Bright.ToolTipOpening
        Helpers.AppState.OnToolTipOpening(e, o)
    End Sub
    Private Sub OnBrightnessChanged(ByVal o As Object, ByVal e As RoutedPropertyChangedEventArgs(Of Double)) Handles Sldr_Bright.ValueChanged

        ' Value changes that arrive before TextureBorder is set are ignored.
        If TextureBorder Is Nothing Then Exit Sub

        ' The slider value becomes an opaque grey, so 128 gives RGB 128,128,128. CByte rounds and
        ' throws outside 0 to 255, so the slider range must stay within a byte.
        TextureBorder.Background = New SolidColorBrush(Color.FromArgb(255, CByte(Sldr_Bright.Value), CByte(Sldr_Bright.Value), CByte(Sldr_Bright.Value)))
    End Sub
    Private Sub OnTargetWidthMouseWheel(ByVal e As Object, ByVal o As MouseWheelEventArgs) Handles TB_TW.MouseWheel
        ' Mouse-wheel input on TB_TW is handled by the shared GeneralMouseWheel routine.
        GeneralMouseWheel(e, o)
    End Sub
End Class
End Namespace
