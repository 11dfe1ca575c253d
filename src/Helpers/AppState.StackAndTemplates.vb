Namespace Helpers
Partial Public Module AppState

    ''' <summary>
    ''' The picture stack, newest at index 0. Each picture is shown as one cell in
    ''' MainWindow.Pnl_TexStack; the cell's Image.Tag is the picture's index here.
    ''' </summary>
    Public Pictures As New Brick.Class_FIFOPictures

    ''' <summary>
    ''' The selected cell of the stack (gold border), or Nothing.
    ''' </summary>
    Public SelectedCell As System.Windows.Controls.Border

    ''' <summary>
    ''' Set while the stack-count slider is put back after a cancel, so its handler does not ask
    ''' again.
    ''' </summary>
    Public Settingchanged As Boolean = False

    ''' <summary>
    ''' Rebuilds the cells of Pnl_TexStack from Pictures: one Border holding an Image whose Tag is
    ''' the index. No cell is selected afterwards.
    ''' </summary>
    Public Sub SetIndex()
        MainWindow.Pnl_TexStack.Children.Clear()
        For i As Integer = 0 To Pictures.Count - 1
            Dim img As New System.Windows.Controls.Image With {.Source = Pictures(i).Image, .Tag = i, .Height = 90, .Stretch = System.Windows.Media.Stretch.Uniform}
            AddHandler img.MouseLeftButtonUp, AddressOf SelectedImage
            Dim cell As New System.Windows.Controls.Border With {.Child = img, .Margin = New System.Windows.Thickness(2),
                .BorderThickness = New System.Windows.Thickness(2), .BorderBrush = System.Windows.Media.Brushes.Transparent}
            MainWindow.Pnl_TexStack.Children.Add(cell)
        Next
    End Sub

    ''' <summary>
    ''' Click on a cell's image: that cell becomes SelectedCell with a gold border, the others lose
    ''' theirs. Callers may pass Nothing for e.
    ''' </summary>
    Public Sub SelectedImage(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        For Each cell As System.Windows.Controls.Border In MainWindow.Pnl_TexStack.Children
            cell.BorderBrush = System.Windows.Media.Brushes.Transparent
        Next
        Dim img As System.Windows.Controls.Image = sender
        SelectedCell = img.Parent
        SelectedCell.BorderBrush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Gold)
    End Sub

    ''' <summary>
    ''' After Pictures.StackCount was lowered (the oldest pictures dropped): rebuilds the cells and
    ''' keeps the selection, on the last cell if the selected one was dropped.
    ''' </summary>
    Public Sub ChangeEndStackNumbers()
        Dim id As Integer = -1
        If SelectedCell IsNot Nothing Then id = CInt(CType(SelectedCell.Child, System.Windows.Controls.Image).Tag)
        SetIndex()
        SelectedCell = Nothing
        If id >= 0 And Pictures.Count > 0 Then
            SelectedImage(CType(MainWindow.Pnl_TexStack.Children(Math.Min(id, Pictures.Count - 1)), System.Windows.Controls.Border).Child, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' A template opened from Window_OpenPFile goes onto the stack with its setting and is
    ''' selected.
    ''' </summary>
    Public Sub ApplyPicture(pic As Brick.Picture, setting As Brick.Class_Setting_2)
        pic.Setting = setting
        Pictures.Add(pic)
        MainWindow.Lbl_TexCount.Content = Pictures.Count
        SetIndex()
        SelectedImage(CType(MainWindow.Pnl_TexStack.Children(0), System.Windows.Controls.Border).Child, Nothing)
    End Sub

    ''' <summary>
    ''' Writes the bitmap as PNG under DataFolder\Templates (the folder of temporary copies) and
    ''' returns its path; "" when there is no bitmap.
    ''' </summary>
    Public Function WriteTempImage(bitmap As System.Windows.Media.Imaging.BitmapSource) As String
        If bitmap Is Nothing Then Return ""
        System.IO.Directory.CreateDirectory(DataFolder & "Templates")
        Dim path As String = DataFolder & "Templates\" & Format(Now, "dd-MM-yyyy_hh-mm-ss") & ".png"
        Dim encoder As New System.Windows.Media.Imaging.PngBitmapEncoder()
        encoder.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(bitmap))
        Using stream As New System.IO.FileStream(path, System.IO.FileMode.Create)
            encoder.Save(stream)
        End Using
        Return path
    End Function

    ''' <summary>
    ''' Clears the temporary copies in DataFolder\Templates once they are used. A file still open
    ''' stays until the next call.
    ''' </summary>
    Public Sub DeleteTempImages()
        DeleteFiles(DataFolder & "Templates", "*.png")
    End Sub

    ''' <summary>
    ''' Deletes the files of a folder that fit the pattern; a file still open stays.
    ''' </summary>
    Friend Sub DeleteFiles(ByVal Folder As String, ByVal Pattern As String)
        Dim di As New System.IO.DirectoryInfo(Folder)
        If Not di.Exists Then Exit Sub
        For Each fi As System.IO.FileInfo In di.GetFiles(Pattern)
            Try
                fi.Delete()
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The last file the wall was saved to; Window_OpenPFile keeps the last opened template name
    ''' here.
    ''' </summary>
    Public LastExportPath As String = ""

    ''' <summary>
    ''' The templates file: every saved template's setting, with its Project and Name. The image of
    ''' a template is DataFolder\Projects\&lt;Project&gt;\&lt;Name&gt;.bwp (PNG data).
    ''' </summary>
    Public ReadOnly Property TemplatesFile As String
        Get
            Return DataFolder & "Projects.xml"
        End Get
    End Property

    Private _SettingList As Brick.Class_Settings_2
    ''' <summary>
    ''' The settings of the templates file, read from TemplatesFile on first use (empty when there is no
    ''' file), so a save never writes over templates not yet read.
    ''' </summary>
    Public Property SettingList As Brick.Class_Settings_2
        Get
            If _SettingList Is Nothing Then
                If System.IO.File.Exists(TemplatesFile) Then
                    _SettingList = Brick.Class_Settings_2.XMLDeserialize(TemplatesFile)
                Else
                    _SettingList = New Brick.Class_Settings_2()
                End If
            End If
            Return _SettingList
        End Get
        Set(value As Brick.Class_Settings_2)
            _SettingList = value
        End Set
    End Property

    ''' <summary>
    ''' The current project of the templates (saved as myLastProject).
    ''' </summary>
    Public ProjectAct As String = ""

    ''' <summary>
    ''' The name of the last saved template (saved as myLastTexture).
    ''' </summary>
    Public LastPictureName As String = ""

    ''' <summary>
    ''' Orders the templates of a project by name, ignoring case.
    ''' </summary>
    Public Function ProjectSortItem(x As Brick.Class_Setting_2, y As Brick.Class_Setting_2) As Integer
        Return String.Compare(x.Name, y.Name, True)
    End Function

    ''' <summary>
    ''' A typed project or template name made fit for a folder or file name: outer spaces and the
    ''' characters \ / : * ? " &lt; &gt; | are removed.
    ''' </summary>
    Public Function Formate(text As String) As String
        If text Is Nothing Then Return ""
        For Each c As Char In "\/:*?""<>|"
            text = text.Replace(c, "")
        Next
        Return text.Trim()
    End Function

    ''' <summary>
    ''' A new name for a rename: the name made fit by Formate, or Nothing (cancel) when nothing is
    ''' left, as when the input box was cancelled.
    ''' </summary>
    Public Function FileNameCheck(name As String) As String
        name = Formate(name)
        If name = "" Then Return Nothing
        Return name
    End Function

    ''' <summary>
    ''' Turns a font family name into a FontFamily.
    ''' </summary>
    Public FontConverter As New System.Windows.Media.FontFamilyConverter()

End Module
End Namespace
