Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Brick

Namespace Helpers

''' <summary>
''' The four texture slots of the main window: their bitmaps (read by the renderer), files,
''' folders, previews and the stone size limits they give.
''' </summary>
Partial Public Module AppState

    ''' <summary>
    ''' Color1: stone texture (Brd_ColTex), Groove: joint and background texture (Brd_GrooveTex),
    ''' Color2: second stone (Brd_ColTex2), Color3: closing stone / keystone (Brd_ColTex3).
    ''' </summary>
    Public Enum TextureSlot
        Color1
        Groove
        Color2
        Color3
    End Enum

    ''' <summary>
    ''' The slot bitmaps, 32 bit BGRA at 96 dpi so one pixel is one unit for the renderer.
    ''' Nothing while the slot is empty.
    ''' </summary>
    Public MainImage As WriteableBitmap
    Public TextureImage As WriteableBitmap
    Public Texture2Source As WriteableBitmap
    Public Texture3Source As WriteableBitmap

    ''' <summary>
    ''' Per slot: the folder its file dialog starts in and the loaded file (full path; the restore
    ''' in OnWindowLoaded also takes a name relative to DataFolder). Texture2Name and Texture3Name
    ''' are the file names shown for slots 2 and 3.
    ''' </summary>
    Public _GroovePath As String = ""
    Public _GrooveTex As String = ""
    Public _ColPath As String = ""
    Public _ColTex1 As String = ""
    Public _ColPath2 As String = ""
    Public Texture2Path As String = ""
    Public Texture2Name As String = ""
    Public _ColPath3 As String = ""
    Public _ColTex3 As String = ""
    Public Texture3Name As String = ""

    ''' <summary>
    ''' Folders kept between sessions: the last texture folder, the last export folder and the
    ''' last import folder.
    ''' </summary>
    Public DefaultDirectory As String = ""
    Public _SavePath As String = ""
    Public _ImportPath As String = ""

    ''' <summary>
    ''' Zoom of the shown wall (Sld_TexScale in percent / 100) and the scale the shown wall was
    ''' made at (Sld_Scale, pixels per unit).
    ''' </summary>
    Public _TexScale As Double = 1
    Public _Scale As Double

    ''' <summary>
    ''' What the size labels of an empty slot show.
    ''' </summary>
    Public Const Text_TexHeight As String = "-"
    Public Const Text_TexWidth As String = "-"

    ''' <summary>
    ''' Asks for a picture file for the slot, starting in the slot's folder (else the last texture
    ''' folder), and loads it. Cancel leaves the slot as it is.
    ''' </summary>
    Public Sub LoadColTexture(ByVal Slot As TextureSlot)
        Dim Dialog As New Microsoft.Win32.OpenFileDialog()
        Dialog.Filter = "Pictures|*.jpg;*.jpeg;*.png;*.bmp;*.gif;*.tif;*.tiff"

        Dim Folder As String = DefaultDirectory
        Select Case Slot
            Case TextureSlot.Color1 : If _ColPath <> "" Then Folder = _ColPath
            Case TextureSlot.Groove : If _GroovePath <> "" Then Folder = _GroovePath
            Case TextureSlot.Color2 : If _ColPath2 <> "" Then Folder = _ColPath2
            Case TextureSlot.Color3 : If _ColPath3 <> "" Then Folder = _ColPath3
        End Select
        If Folder <> "" Then Dialog.InitialDirectory = Folder

        If Dialog.ShowDialog() = True Then
            Try
                LoadTexture(Slot, Dialog.FileName)
            Catch
                MsgBox("The picture could not be read: " & Dialog.FileName, MsgBoxStyle.Exclamation, "Texture Error")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Loads a picture file into the slot: bitmap, preview, name and pixel size labels, folder and
    ''' file; then the stone size limits follow (DoReset) and the size boxes are checked. A file
    ''' that cannot be read throws before anything changes.
    ''' </summary>
    Public Sub LoadTexture(ByVal Slot As TextureSlot, ByVal FilePath As String)
        Dim Source As New BitmapImage()
        Source.BeginInit()
        Source.CacheOption = BitmapCacheOption.OnLoad
        Source.UriSource = New Uri(FilePath)
        Source.EndInit()

        ' The renderer takes pixel sizes as drawing units and crops with CroppedBitmap, so the
        ' pixels are copied into a 96 dpi BGRA bitmap whatever the file's dpi and format.
        Dim Stride As Integer = Source.PixelWidth * 4
        Dim Pixels(Stride * Source.PixelHeight - 1) As Byte
        Dim Converted As New FormatConvertedBitmap(Source, PixelFormats.Bgra32, Nothing, 0)
        Converted.CopyPixels(Pixels, Stride, 0)
        Dim Texture As New WriteableBitmap(Source.PixelWidth, Source.PixelHeight, 96, 96, PixelFormats.Bgra32, Nothing)
        Texture.WritePixels(New Int32Rect(0, 0, Source.PixelWidth, Source.PixelHeight), Pixels, Stride, 0)

        Dim W As Window_Brick = MainWindow
        Dim Name As String = Path.GetFileName(FilePath)
        Dim Folder As String = Path.GetDirectoryName(FilePath)
        Dim Preview As Image = Nothing
        Dim NameLabel As Label = Nothing
        Dim HeightLabel As Label = Nothing
        Dim WidthLabel As Label = Nothing

        Select Case Slot
            Case TextureSlot.Color1
                TextureImage = Texture
                _ColPath = Folder
                _ColTex1 = FilePath
                Preview = W.Img_ColTex : NameLabel = W.Lbl_Tex2 : HeightLabel = W.Lbl_ColtexHeight : WidthLabel = W.Lbl_ColtexWidth
            Case TextureSlot.Groove
                MainImage = Texture
                _GroovePath = Folder
                _GrooveTex = FilePath
                Preview = W.Img_GrooveTex : NameLabel = W.Lbl_Tex1 : HeightLabel = W.Lbl_GroovetexHeight : WidthLabel = W.Lbl_GroovetexWidth
            Case TextureSlot.Color2
                Texture2Source = Texture
                _ColPath2 = Folder
                Texture2Path = FilePath
                Texture2Name = Name
                Preview = W.Img_ColTex2 : NameLabel = W.Texture3Label : HeightLabel = W.Lbl_Coltex2Height : WidthLabel = W.Lbl_Coltex2Width
            Case TextureSlot.Color3
                Texture3Source = Texture
                _ColPath3 = Folder
                _ColTex3 = FilePath
                Texture3Name = Name
                Preview = W.Img_ColTex3 : NameLabel = W.Texture4Label : HeightLabel = W.Lbl_Coltex3Height : WidthLabel = W.Lbl_Coltex3Width
        End Select
        DefaultDirectory = Folder

        ' A new picture starts unzoomed (see ZoomImage).
        Preview.RenderTransform = Transform.Identity
        Preview.Source = Texture
        NameLabel.Content = Name
        HeightLabel.Content = Texture.PixelHeight & " px"
        WidthLabel.Content = Texture.PixelWidth & " px"

        DoReset()
        RestrictText(W.TB_SHeight)
        RestrictText(W.TB_SWidth)
    End Sub

    ''' <summary>
    ''' Sets the stone height and width limits (MaxVal of the boxes' Tags) from the loaded
    ''' textures and the scale slider (OnScaleChanged runs it): texture size / scale, capped by 90% of the groove
    ''' texture when one is loaded, rounded down so that the largest stone fits the texture; -1 (no
    ''' limit) for a groove texture alone; unchanged when neither is loaded.
    ''' </summary>
    Public Sub DoReset()
        Dim W As Window_Brick = MainWindow
        If MainImage Is Nothing Then
            If TextureImage IsNot Nothing Then
                W.TB_SHeight.Tag.MaxVal = Math.Floor(TextureImage.PixelHeight / W.Sld_Scale.Value)
                W.TB_SWidth.Tag.MaxVal = Math.Floor(TextureImage.PixelWidth / W.Sld_Scale.Value)
            End If
        ElseIf TextureImage IsNot Nothing Then
            W.TB_SHeight.Tag.MaxVal = Math.Floor(Math.Min(0.9 * MainImage.PixelHeight, TextureImage.PixelHeight) / W.Sld_Scale.Value)
            W.TB_SWidth.Tag.MaxVal = Math.Floor(Math.Min(0.9 * MainImage.PixelWidth, TextureImage.PixelWidth) / W.Sld_Scale.Value)
        Else
            W.TB_SHeight.Tag.MaxVal = -1
            W.TB_SWidth.Tag.MaxVal = -1
        End If
    End Sub

    ''' <summary>
    ''' Mouse wheel over a texture preview: wheel up enlarges it around its centre, wheel down
    ''' shrinks it back, never below its fitted size. The frame around it clips the picture.
    ''' </summary>
    Public Sub ZoomImage(ByVal sender As Object, ByVal e As MouseWheelEventArgs)
        Dim Img As Image = sender
        If Img.Source Is Nothing Then Exit Sub

        Dim Zoom As ScaleTransform = TryCast(Img.RenderTransform, ScaleTransform)
        If Zoom Is Nothing Then
            Zoom = New ScaleTransform()
            Img.RenderTransformOrigin = New Point(0.5, 0.5)
            Img.RenderTransform = Zoom
            If TypeOf Img.Parent Is UIElement Then CType(Img.Parent, UIElement).ClipToBounds = True
        End If

        Zoom.ScaleX = Math.Max(1, Zoom.ScaleX * If(e.Delta > 0, 1.25, 0.8))
        Zoom.ScaleY = Zoom.ScaleX
        e.Handled = True
    End Sub

End Module

End Namespace
