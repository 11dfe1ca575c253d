' Loads an image file into a bitmap, optionally shrinks it to fit a size limit, and keeps it with
' descriptive text and layout values. Create_NewPicture decodes the file; the path constructor
' also runs it. When the size limit is on, Create_NewPicture passes the frame through
' CreateThumbPicture, which crops to a multiple of a whole-number factor and averages each block
' of pixels. Save_Picture writes the current bitmap as a JPEG in the data folder's Temp area and
' records that relative path in PictureSourcePath, and Load_Picture reads the image back from that
' path. Failures are reported through HasError and ErrorMessage instead of exceptions, and
' SaveState tracks whether the bitmap has been written since it was loaded.
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports System.IO
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Documents
Namespace Brick
Public Class Picture

    Private _PictureFileName As String
    Public Property PictureFileName() As String
        Get
            Return _PictureFileName
        End Get
        Set(ByVal value As String)
            _PictureFileName = value
        End Set
    End Property
    Private _HasError As Boolean
    ''' <summary>
    ''' Set by the path constructor, Create_NewPicture and Load_Picture, and nothing in this class
    ''' clears it. Once it is set, Get_ScaledPicture returns Nothing.
    ''' </summary>
    Public ReadOnly Property HasError() As Boolean
        Get
            Return _HasError
        End Get
    End Property

    Private _ErrorMessage As String
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
    End Property

    Private _Picture As BitmapSource = Nothing
    Public ReadOnly Property Image() As BitmapSource
        Get
            Return _Picture
        End Get
    End Property
    Private _IsUnsaved As Boolean = False
    ''' <summary>
    ''' True when the bitmap has no unsaved change. Create_NewPicture marks the bitmap unsaved,
    ''' while Save_Picture and Load_Picture mark it saved. A picture built from a BitmapSource
    ''' starts as saved.
    ''' </summary>
    Public ReadOnly Property SaveState() As Boolean
        Get
            Return Not _IsUnsaved
        End Get
    End Property

    ''' <summary>
    ''' Hold the decoder and stream used while Load_Picture reads its temporary copy.
    ''' </summary>
    Private _Decoder As BitmapDecoder
    Private _Stream As FileStream
    Private _TmpFileName As String

    Private _Description As String = ""
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
    Private _PictureSourcePath As String
    Public Property PictureSourcePath() As String
        Get
            Return _PictureSourcePath
        End Get
        Set(ByVal value As String)
            _PictureSourcePath = value
        End Set
    End Property

    Private _Delete As Boolean = False
    Public Property Delete() As Boolean
        Get
            Return _Delete
        End Get
        Set(ByVal value As Boolean)
            _Delete = value
        End Set
    End Property

    Private _Tex1 As String
    Public Property Tex1() As String
        Get
            Return _Tex1
        End Get
        Set(ByVal value As String)
            _Tex1 = value
        End Set
    End Property
    Private _Tex2 As String
    Public Property Tex2() As String
        Get
            Return _Tex2
        End Get
        Set(ByVal value As String)
            _Tex2 = value
        End Set
    End Property
    Private _Tex3 As String
    Public Property Tex3() As String
        Get
            Return _Tex3
        End Get
        Set(ByVal value As String)
            _Tex3 = value
        End Set
    End Property
    Private _Tex4 As String
    Public Property Tex4() As String
        Get
            Return _Tex4
        End Get
        Set(ByVal value As String)
            _Tex4 = value
        End Set
    End Property
    Private _Tex5 As String
    Public Property Tex5() As String
        Get
            Return _Tex5
        End Get
        Set(ByVal value As String)
            _Tex5 = value
        End Set
    End Property
    Private _TexSize As Size
    Public Property TexSize() As Size
        Get
            Return _TexSize
        End Get
        Set(ByVal value As Size)
            _TexSize = value
        End Set
    End Property
    Private _RowHeights As List(Of Double)
    Public Property RowHeights() As List(Of Double)
        Get
            Return _RowHeights
        End Get
        Set(ByVal value As List(Of Double))
            _RowHeights = value
        End Set
    End Property
    Private _Scale As Short
    Public Property Scale() As Short
        Get
            Return _Scale
        End Get
        Set(ByVal value As Short)
            _Scale = value
        End Set
    End Property
    Private _Setting As Class_Setting_2
    Public Property Setting() As Class_Setting_2
        Get
            Return _Setting
        End Get
        Set(ByVal value As Class_Setting_2)
            _Setting = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' An exception sets HasError and ErrorMessage here; callers must check HasError. The default
    ''' limit is 325 x 210 pixels.
    ''' </summary>
    Public Sub New(ByVal PicturePath As String, Optional ByVal LimitedSize As Boolean = True)
        MyBase.New()
        Try
            ' _LimitedSize must be set before Create_NewPicture runs, because that method reads it
            ' to decide whether to shrink the decoded frame.
            _LimitedSize = LimitedSize
            Me.Create_NewPicture(PicturePath, 325, 210)
        Catch ex As Exception
            _ErrorMessage = ex.Message
            _HasError = True
        End Try
    End Sub

    Private Sub CreateThumbnailPicture()
        _Picture = Nothing
    End Sub

    ''' <summary>
    ''' Holds a Boolean in an Object. When no constructor sets it, it stays Nothing, which the If in
    ''' Create_NewPicture treats as False, so the full-size frame is kept.
    ''' </summary>
    Private _LimitedSize As Object

    Public Sub New(ByVal LimitedSize As Boolean)
        MyBase.New()
        _LimitedSize = LimitedSize
    End Sub
    ''' <summary>
    ''' Wraps an existing bitmap without decoding a file, so PictureFileName and PictureSourcePath
    ''' stay unset until assigned.
    ''' </summary>
    Public Sub New(ByVal Picture As BitmapSource)
        MyBase.New()
        _Picture = Picture
    End Sub

    ''' <summary>
    ''' Picks a decoder from the lowercased text after the last dot, so 'Photo.JPG' uses the JPEG
    ''' decoder and an unlisted extension leaves the decoder empty. Any exception while opening or
    ''' decoding is swallowed. Both cases end in the not-readable error, with Nothing returned.
    ''' </summary>
    Public Function Create_NewPicture(ByVal SourcePicturePath As String, Optional ByVal WidthLimit As Short = 325, Optional ByVal Heightlimit As Short = 210) As BitmapSource
        Dim NameParts As String() = Split(SourcePicturePath, ".")
        Dim ImgFileExtension As String = LCase(NameParts(UBound(NameParts)))
        Dim file As FileStream = Nothing
        Dim dec As BitmapDecoder = Nothing

        Try
            file = New FileStream(SourcePicturePath, FileMode.Open, FileAccess.Read)
            Select Case ImgFileExtension
                Case "jpg"
                    ' OnLoad caching reads all pixel data at once, which lets the stream be closed
                    ' right after the decoder is built.
                    dec = New JpegBitmapDecoder(file, BitmapCreateOptions.None, BitmapCacheOption.OnLoad)
                Case "jpeg"
                    dec = New JpegBitmapDecoder(file, BitmapCreateOptions.None, BitmapCacheOption.OnLoad)
                Case "gif"
                    dec = New GifBitmapDecoder(file, BitmapCreateOptions.None, BitmapCacheOption.OnLoad)
                Case "bmp"
                    dec = New BmpBitmapDecoder(file, BitmapCreateOptions.None, BitmapCacheOption.OnLoad)
                Case "tif"
                    dec = New TiffBitmapDecoder(file, BitmapCreateOptions.None, BitmapCacheOption.OnLoad)
                Case "tiff"
                    dec = New TiffBitmapDecoder(file, BitmapCreateOptions.None, BitmapCacheOption.OnLoad)
                Case "png", "bwp"
                    dec = New PngBitmapDecoder(file, BitmapCreateOptions.None, BitmapCacheOption.OnLoad)
            End Select

            file.Close()
        Catch
            Try
                file.Close()
            Catch
            End Try
        End Try

        If dec IsNot Nothing Then
            Dim SLash As String() = Split(SourcePicturePath, "\")

            ' Only the part after the last backslash is kept, extension included, so
            ' 'C:\Pics\dog.png' gives 'dog.png'. Save_Picture later builds its file name from this
            ' value.
            Me.PictureFileName = SLash(SLash.GetUpperBound(0))

            ' Only the first frame is used, so a multi-frame GIF or TIFF yields its first image.
            Dim Pic As BitmapSource = New WriteableBitmap(dec.Frames(0))

            ' With the limit on, the frame is reduced to fit the WidthLimit by Heightlimit box;
            ' otherwise it is kept at full size.
            If _LimitedSize Then
                _Picture = CreateThumbPicture(Pic, WidthLimit, Heightlimit)
            Else
                _Picture = Pic
            End If

            Pic = Nothing
            _IsUnsaved = True
            Return _Picture
        Else
            _ErrorMessage = "Din Mediafilen """ & SourcePicturePath & """ kan inte läsas in."
            _HasError = True
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' A limit of zero or less means no limit, and unless both limits are positive
    ''' CreateThumbPicture returns the bitmap unchanged. The result replaces the stored bitmap, so
    ''' each later call scales the already reduced image.
    ''' </summary>
    Public Function Get_ScaledPicture(Optional ByVal MaxWidth As Short = -1, Optional ByVal MaxHeight As Short = -1) As BitmapSource
        If _HasError = True Then
            Return Nothing
        End If

        If Not _Picture Is Nothing Then
            If MaxWidth > 0 Or MaxHeight > 0 Then
                _Picture = CreateThumbPicture(_Picture, MaxWidth, MaxHeight)
            End If
        End If

        Return _Picture
    End Function

    ''' <summary>
    ''' Reduces by a whole-number factor: the larger of the width and height ratios, rounded to an
    ''' integer and never below 1. For a 1000 x 600 image with limits 325 x 210, the ratios are 3.08
    ''' and 2.86. The factor is therefore 3, and the thumbnail comes out at 333 x 200 pixels.
    ''' </summary>
    Private Function CreateThumbPicture(ByVal Pic As BitmapSource, ByVal MaxWidth As Short, ByVal MaxHeight As Short) As BitmapSource
        Dim ThumbPic As BitmapSource = Nothing
        Dim Scale As Integer
        Dim Pixels As Byte()
        Dim width As Integer = Pic.PixelWidth
        Dim height As Integer = Pic.PixelHeight
        Dim TmpScaledPixels As Integer() = New Integer(3) {}
        Dim ThumbSelectionRect As New Int32Rect

        If MaxWidth <= 0 Then
            Scale = height / MaxHeight
        ElseIf MaxHeight <= 0 Then
            Scale = width / MaxWidth
        End If

        ' Both limits are needed; if either is zero or below, the source is returned as is,
        ' whatever factor was computed above.
        If MaxWidth > 0 And MaxHeight > 0 Then
            If width / MaxWidth > height / MaxHeight Then
                Scale = width / MaxWidth
            Else
                Scale = height / MaxHeight
            End If
        Else
            Return Pic
        End If

        If Scale < 1 Then 'DON'T SCALE UP SMALL IMAGES
            Scale = 1
        End If

        ' Crops to a whole number of factor-sized blocks. For the width, CInt(1000 / 3 - 0.5)
        ' gives 333 blocks, which is 999 pixels. For the height, 600 / 3 - 0.5 is 199.5, which
        ' CInt rounds to the even 200, which is 600 pixels.
        ThumbSelectionRect.Width = CInt(width / Scale - 0.5) * Scale
        ThumbSelectionRect.Height = CInt(height / Scale - 0.5) * Scale

        ' Holds one Bgra32 pixel (4 bytes) per block, for example 333 x 200 x 4 = 266,400 bytes.
        Dim PictureThumb(((ThumbSelectionRect.Width / Scale) * (ThumbSelectionRect.Height / Scale) * 4) - 1) As Byte
        Dim TmpPic As BitmapSource = New FormatConvertedBitmap(New CroppedBitmap(Pic, ThumbSelectionRect), PixelFormats.Bgra32, Nothing, 0)

        width = TmpPic.PixelWidth
        height = TmpPic.PixelHeight

        TmpScaledPixels = New Integer(3) {}
        ' The crop is converted to Bgra32, so every pixel has the 4 bytes the buffer and stride take.
        Pixels = New Byte(TmpPic.PixelWidth * TmpPic.PixelHeight * 4 - 1) {} 'FOR 4 Channel Color Picture (32 bits per pixel Rgba32, Bgra32, etc.)
        TmpPic.CopyPixels(Pixels, TmpPic.PixelWidth * 4, 0)

        ' Stride is the byte length of one source row. The x used below is a byte offset within a
        ' row, not a pixel column.
        Dim Stride As Integer = width * 4
        Dim i As Integer = 0
        Dim x As Integer
        Dim y As Integer
        Dim Index As Integer


        ' Each outer step covers one Scale by Scale block. The inner loops add up each of the four
        ' channels over the block's pixels. Each sum is then divided by Scale squared, and the
        ' average is written as the next thumbnail pixel.
        For y = 0 To height - 1 Step Scale 'FAST SCALING CODE

            For x = 0 To (width - 1) * 4 Step Scale * 4

                For n = 0 To Scale - 1

                    For m = 0 To (Scale - 1) * 4 Step 4

                        Index = (y + n) * Stride + (x + m)

                        TmpScaledPixels(0) += Pixels(Index)
                        TmpScaledPixels(1) += Pixels(Index + 1)
                        TmpScaledPixels(2) += Pixels(Index + 2)
                        TmpScaledPixels(3) += Pixels(Index + 3)

                    Next

                Next

                PictureThumb(i) = TmpScaledPixels(0) / (Scale ^ 2)
                PictureThumb(i + 1) = TmpScaledPixels(1) / (Scale ^ 2)
                PictureThumb(i + 2) = TmpScaledPixels(2) / (Scale ^ 2)
                PictureThumb(i + 3) = TmpScaledPixels(3) / (Scale ^ 2)

                ' Resets the sums so the next block starts from zero.
                TmpScaledPixels = New Integer(3) {}
                i += 4

            Next

        Next

        ' The row stride for the new bitmap is the thumbnail width times 4 bytes, which matches
        ' how PictureThumb was filled row by row.
        ThumbPic = BitmapSource.Create(CInt((ThumbSelectionRect.Width) / Scale), CInt((ThumbSelectionRect.Height) / Scale), 96, 96, PixelFormats.Bgra32, Nothing, PictureThumb, ThumbSelectionRect.Width / Scale * 4) '(4=8 bit R + 8 bit G + 8 bit B + 8 bit Alpha)

        Return ThumbPic

    End Function

    ''' <summary>
    ''' Writes the current bitmap as a JPEG at quality 90 and records its relative location in
    ''' PictureSourcePath for Load_Picture. Returns True on success and False if creating or
    ''' encoding the file throws, and SaveState turns True only on success.
    ''' </summary>
    Public Function Save_Picture() As Boolean
        Dim e As JpegBitmapEncoder = New JpegBitmapEncoder()
        Dim str As FileStream = Nothing
        ' When the name contains '/', the last segment is dropped. A name from Create_NewPicture
        ' has no '/', so 'dog.png' is kept whole and the file becomes 'Temp/dog.png.jpg'.
        Dim Path As String() = Split(_PictureFileName, "/")

        If Path.GetUpperBound(0) > 0 Then
            ReDim Preserve Path(Path.GetUpperBound(0) - 1)
        End If

        Dim dir As DirectoryInfo

        dir = New DirectoryInfo(Helpers.AppState.DataFolder & "\Temp")
        If dir.Exists = False Then
            dir.Create()
        End If

        _PictureSourcePath = "Temp/" & Join(Path, "/") & ".jpg"

        Try
            ' The full path is the data folder text joined directly to the relative path, with no
            ' separator added here.
            str = New FileStream(Helpers.AppState.DataFolder & _PictureSourcePath, FileMode.Create)
            e = New JpegBitmapEncoder()
            e.QualityLevel = 90
            e.Frames.Add(BitmapFrame.Create(_Picture))
            e.Save(str)

            _IsUnsaved = False
            str.Close()
            Return True
        Catch
            Try
                str.Close()
            Catch
            End Try
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads the JPEG named by PictureSourcePath through a temporary copy in the Temp folder, so
    ''' the source file is open only while it is copied. An empty path leaves the bitmap untouched.
    ''' A missing file or a read failure sets HasError with a message naming the full path.
    ''' </summary>
    Public Sub Load_Picture()
        Dim dir As DirectoryInfo
        Dim Path As String = Helpers.AppState.DataFolder & "\Temp"
        dir = New DirectoryInfo(Path)
        Dim SourceFilePath As String = Helpers.AppState.DataFolder & _PictureSourcePath
        Dim File As String() = Split(_PictureSourcePath, "/")
        ' PictureFileName becomes the last '/' segment, so 'Temp/dog.png.jpg' gives 'dog.png.jpg'
        ' and the copy is named 'dog.png.jpg.jpg' inside Temp.
        Me.PictureFileName = File(File.GetUpperBound(0))
        Dim TmpPictureFileName As String = Path & "/" & _PictureFileName & ".jpg"

        If dir.Exists = False Then
            dir.Create()
        End If

        If _PictureSourcePath <> "" Then

            Dim TmpFile As FileInfo = New FileInfo(SourceFilePath)
            Dim TmpCopyFile As FileInfo = New FileInfo(TmpPictureFileName)

            If TmpFile.Exists Then
                Try
                    ' An existing copy is reused rather than overwritten.
                    If TmpCopyFile.Exists = False Then
                        TmpFile.CopyTo(TmpPictureFileName) 'Make a copy of the picture
                    End If
                    _Stream = New FileStream(TmpPictureFileName, FileMode.Open)
                    _Decoder = New JpegBitmapDecoder(_Stream, BitmapCreateOptions.None, BitmapCacheOption.OnLoad)
                    _Picture = New WriteableBitmap(_Decoder.Frames(0))
                    _IsUnsaved = False
                    ' Closing first lets the copy be deleted afterwards. OnLoad caching has
                    ' already read the pixels into the bitmap.
                    _Stream.Close()
                    Dim f As FileInfo = New FileInfo(TmpPictureFileName)
                    f.Delete()
                Catch
                    _ErrorMessage = "Din Mediafil """ & SourceFilePath & """ kan inte läsas in."
                    _HasError = True
                    Try
                        _Stream.Close()
                    Catch
                    End Try
                End Try
            Else
                _ErrorMessage = "Din Mediafil """ & SourceFilePath & """ kan inte hittas."
                _HasError = True
            End If
        End If

    End Sub

End Class
End Namespace
