#Region " Window Brick "

Namespace Brick

    Partial Public Class Window_Brick
        Inherits System.Windows.Window

#Region " Controls "

#End Region

        ''' <summary>
        ''' Start; OnEnterKeyStartGuard calls it with Nothing for both arguments, which it does not
        ''' read. Every length in the window is in units that Sld_Scale turns into pixels; the target
        ''' size is in pixels. The runs are built on the first read of StructureWidth, and that width
        ''' (where the closure ends the rows, from TB_TW) is the wall's width, so the end stones close
        ''' each row as the closure means them to.
        ''' </summary>
        Private Sub Btn_Start_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Btn_Start.Click

            If Helpers.AppState.TextureImage Is Nothing Or CB_Structure.SelectedItem Is Nothing Then Exit Sub

            Dim Scale As Double = Sld_Scale.Value
            Dim Definition As Class_StructDefinition = CB_Structure.SelectedItem.Structure
            Dim BrickHeight As Short = CShort(CDbl(TB_SHeight.Text) * Scale)
            Dim BrickWidth As Short = CShort(CDbl(TB_SWidth.Text) * Scale)
            Dim JointHeight As Double = CDbl(TB_GH.Text) * Scale
            Dim JointWidth As Double = CDbl(TB_GV.Text) * Scale

            Helpers.AppState.Runs = New Class_StructureRuns(CB_Closure.SelectedItem.Tag, JointWidth, BrickWidth, CShort(TB_TW.Text), Definition)
            Dim WallWidth As Integer = Helpers.AppState.Runs.StructureWidth
            Dim WallHeight As Integer = CInt(TB_TH.Text)
            Helpers.AppState.TargetBitmap = New System.Windows.Media.Imaging.WriteableBitmap(WallWidth, WallHeight, 96, 96, System.Windows.Media.PixelFormats.Bgra32, Nothing)

            ' edgeDepth is the bed joint that DrawWall takes; optionA to optionD are not read.
            App.ImageProcessing.BrickWallRenderer.RenderBrickWall(WallHeight, WallWidth, BrickHeight, BrickWidth, JointHeight, JointWidth,
                CDbl(TB_ShadWidth.Text) * Scale, CByte(Sld_LightAlpha.Value), CByte(Sld_ShadAlpha.Value), CDbl(TB_Corner.Text) * Scale,
                Definition, 0, 0, 0, 0, JointHeight, CShort(CDbl(TB_OverlapX.Text) * Scale), CShort(CDbl(TB_OverlapY.Text) * Scale))

            ' Read after the call: trimmed arches and side stones get a new target.
            Dim Wall As System.Windows.Media.Imaging.WriteableBitmap = Helpers.AppState.TargetBitmap
            Img_TargTex.Source = Wall
            Img_TargTex.Width = Wall.PixelWidth * Helpers.AppState._TexScale
            Img_TargTex.Height = Wall.PixelHeight * Helpers.AppState._TexScale

            Helpers.AppState._Scale = Scale
            Helpers.AppState.Texture1 = Helpers.AppState._GrooveTex
            Helpers.AppState.Texture2 = Helpers.AppState._ColTex1
            Helpers.AppState.Texture3 = Helpers.AppState.Texture2Path
            Helpers.AppState.Texture4 = Helpers.AppState._ColTex3
            Helpers.AppState.TextureSize = New System.Windows.Size(Wall.PixelWidth, Wall.PixelHeight)
            Helpers.AppState.PictureChanged = True

        End Sub

    End Class

End Namespace

#End Region
