Namespace Helpers

''' <summary>
''' What Start (Btn_Start_Click) hands the renderer and what it keeps of the finished wall.
''' </summary>
Partial Public Module AppState

    ''' <summary>
    ''' The rows of the wall being drawn: built by Btn_Start_Click from the closure, the vertical
    ''' joint, the stone width, the target width and the chosen definition; the renderer walks it.
    ''' </summary>
    Public Runs As Brick.Class_StructureRuns

    ''' <summary>
    ''' The wall: a new bitmap for each Start, drawn into by the renderer (which replaces it for
    ''' trimmed arches and side stones), shown in Img_TargTex, and the picture that saving,
    ''' copying, templates and the stack take.
    ''' </summary>
    Public TargetBitmap As System.Windows.Media.Imaging.WriteableBitmap

    ''' <summary>
    ''' Scratch bitmap the renderer draws each tile into before copying its pixels to TargetBitmap.
    ''' </summary>
    Public RenderBuffer As System.Windows.Media.Imaging.RenderTargetBitmap

    ''' <summary>
    ''' Set when Start made a new wall, cleared when that wall is put on the stack, so it is added
    ''' only once.
    ''' </summary>
    Public PictureChanged As Boolean

    ''' <summary>
    ''' Contour colours of the light and the shadow side; the renderer sets their alpha from the
    ''' light and shadow sliders on each Start.
    ''' </summary>
    Public DefaultContouSolidColorLight As System.Windows.Media.Color = System.Windows.Media.Colors.White
    Public DefaultContouSolidColorShadow As System.Windows.Media.Color = System.Windows.Media.Colors.Black

    ''' <summary>
    ''' How far stones stray from their place (0 none, 1 the most): 1 - Sld_Variance / 100. Saved
    ''' as mylastVariance.
    ''' </summary>
    Public Irregularity As Double = 1

    ''' <summary>
    ''' Angle added to the stone angles of the unrolled arch rows (less 180, so 180 adds nothing).
    ''' </summary>
    Public AngleOffset As Double = 180

    ''' <summary>
    ''' Row heights of the last "Ridge" wall drawn with height variation, in order from the bottom;
    ''' Nothing when the last wall had none.
    ''' </summary>
    Public DefaultVariations As List(Of Double)

    ''' <summary>
    ''' What a stacked Picture records of the wall shown: the texture files it was made with
    ''' (groove, stone, second stone, third stone) and its size, taken at Start.
    ''' </summary>
    Public Texture1 As String
    Public Texture2 As String
    Public Texture3 As String
    Public Texture4 As String
    Public TextureSize As System.Windows.Size

End Module

End Namespace
