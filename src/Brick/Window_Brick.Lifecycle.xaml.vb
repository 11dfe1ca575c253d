' Handles the brick window's closing and loading and the clicks on its texture slots. On close,
' the current paths, text boxes, checkboxes, sliders and list selections are copied into
' SecStoneMemory, persisted with one Save call, and then AfterSettingsSaved runs. On load, the
' window stores itself in MainWindow and loads the material history. It then tries to reload the
' four textures from DataFolder, but only when a first color texture name is set. Left clicks on
' the image borders pass a fixed slot to LoadColTexture, and the clear button removes the groove
' texture and re-checks the stone size boxes.
Imports System.IO.Packaging
Imports System.Windows.Controls.Primitives
Imports Helpers

Namespace Brick
Partial Public Class Window_Brick
    Inherits System.Windows.Window

#Region "Saves & Päths"

    ''' <summary>
    ''' The sender arrives as e and the event arguments as o. Cancel is never set, so saving never
    ''' stops the window from closing.
    ''' </summary>
    Private Sub SaveSettingsOnClosing(ByVal e As System.Object, ByVal o As System.ComponentModel.CancelEventArgs)
        ' Paths and texture names are copied as they are, with no checks. The second color texture
        ' name comes from Texture2Path rather than from a backing field like the other slots.
        SecStoneMemory.mylastGroovePath = _GroovePath
        SecStoneMemory.MylastGrooveTex = _GrooveTex
        SecStoneMemory.MylastColPath1 = _ColPath
        SecStoneMemory.MylastColTex1 = _ColTex1
        SecStoneMemory.mylastColPath2 = _ColPath2
        SecStoneMemory.mylastColTex2 = Texture2Path
        SecStoneMemory.mylastColPath3 = _ColPath3
        SecStoneMemory.mylastColTex3 = _ColTex3
        SecStoneMemory.MylastSavePath = _SavePath
        SecStoneMemory.MyTexPath = DefaultDirectory
        SecStoneMemory.myLastImportPath = _ImportPath

        ' A box without a number (empty or partly typed) stores a fixed default instead (7 here),
        ' so no stored setting is left blank. A number goes through CDbl, which reads it in the
        ' current culture's format.
        If IsNumeric(TB_SHeight.Text) Then
            SecStoneMemory.MylastBrickHeight = CDbl(TB_SHeight.Text)
        Else
            SecStoneMemory.MylastBrickHeight = 7
        End If

        ' Each block below follows the same pattern with its own fallback: width 25, corner,
        ' groove and shadow 1.0, target 800 high by 600 wide, overlaps 0, pitch 150, span 14,
        ' radii 60 inner and 85 outer, and angles 0 to 180.
        If IsNumeric(TB_SWidth.Text) Then
            SecStoneMemory.MylastBrickWidth = CDbl(TB_SWidth.Text)
        Else
            SecStoneMemory.MylastBrickWidth = 25
        End If

        If IsNumeric(TB_Corner.Text) Then
            SecStoneMemory.MylastCorner = CDbl(TB_Corner.Text)
        Else
            SecStoneMemory.MylastCorner = 1.0
        End If

        If IsNumeric(TB_GH.Text) Then
            SecStoneMemory.MylastGrooveHeight = CDbl(TB_GH.Text)
        Else
            SecStoneMemory.MylastGrooveHeight = 1.0
        End If

        If IsNumeric(TB_GV.Text) Then
            SecStoneMemory.MylastGrooveWidth = CDbl(TB_GV.Text)
        Else
            SecStoneMemory.MylastGrooveWidth = 1.0
        End If

        If IsNumeric(TB_ShadWidth.Text) Then
            SecStoneMemory.MylastShadowWidth = CDbl(TB_ShadWidth.Text)
        Else
            SecStoneMemory.MylastShadowWidth = 1.0
        End If

        If IsNumeric(TB_TH.Text) Then
            SecStoneMemory.MylastTargetHeight = CDbl(TB_TH.Text)
        Else
            SecStoneMemory.MylastTargetHeight = 800
        End If

        If IsNumeric(TB_TW.Text) Then
            SecStoneMemory.MylastTargetWidth = CDbl(TB_TW.Text)
        Else
            SecStoneMemory.MylastTargetWidth = 600
        End If

        If IsNumeric(TB_OverlapX.Text) Then
            SecStoneMemory.mylastOverlapX = CDbl(TB_OverlapX.Text)
        Else
            SecStoneMemory.mylastOverlapX = 0
        End If

        If IsNumeric(TB_OverlapY.Text) Then
            SecStoneMemory.mylastOverlapY = CDbl(TB_OverlapY.Text)
        Else
            SecStoneMemory.mylastOverlapY = 0
        End If

        If IsNumeric(TB_Pitch.Text) Then
            SecStoneMemory.mylastpitch = CDbl(TB_Pitch.Text)
        Else
            SecStoneMemory.mylastpitch = 150
        End If

        If IsNumeric(TB_Span.Text) Then
            SecStoneMemory.mylastspan = CDbl(TB_Span.Text)
        Else
            SecStoneMemory.mylastspan = 14
        End If

        If IsNumeric(TB_InnerRad.Text) Then
            SecStoneMemory.mylastInnerRad = CDbl(TB_InnerRad.Text)
        Else
            SecStoneMemory.mylastInnerRad = 60
        End If

        If IsNumeric(TB_OuterRad.Text) Then
            SecStoneMemory.mylastOuterRad = CDbl(TB_OuterRad.Text)
        Else
            SecStoneMemory.mylastOuterRad = 85
        End If

        If IsNumeric(TB_StartAngle.Text) Then
            SecStoneMemory.mylastStartAngle = CDbl(TB_StartAngle.Text)
        Else
            SecStoneMemory.mylastStartAngle = 0
        End If

        If IsNumeric(TB_EndAngle.Text) Then
            SecStoneMemory.mylastEndAngle = CDbl(TB_EndAngle.Text)
        Else
            SecStoneMemory.mylastEndAngle = 180
        End If

        ' Checkbox and radio states come from IsChecked, a nullable Boolean, and slider positions
        ' come from Value, a Double. Both are copied as they are, with no range checks.
        SecStoneMemory.mylastheightrandom = ChB_HeightRandom.IsChecked
        SecStoneMemory.mylastHRFactor = Sld_HRandom.Value

        ' SelectedIndex is -1 when no structure is selected, and that -1 is stored unchanged.
        SecStoneMemory.MylastStructIndex = CB_Structure.SelectedIndex
        SecStoneMemory.MylastScale = Sld_Scale.Value
        SecStoneMemory.MylastLAlpha = Sld_LightAlpha.Value
        SecStoneMemory.mylastSAlpha = Sld_ShadAlpha.Value
        SecStoneMemory.mylastilumination = Sld_Ilum.Value
        SecStoneMemory.mylastSpanCalc = RB_Span.IsChecked
        SecStoneMemory.mylastIsFase = RB_Fase.IsChecked
        SecStoneMemory.mylastIsRound = RB_Rounding.IsChecked
        SecStoneMemory.mylastVarContour = ChB_VariateContour.IsChecked
        SecStoneMemory.mylastCVGrade = Sld_CVGrade.Value

        SecStoneMemory.mylastHeightVar = ChB_HeightVar.IsChecked
        SecStoneMemory.mylastDoubleRow = ChB_DoubleRow.IsChecked
        SecStoneMemory.mylastEvenDist = ChB_EvenDist.IsChecked

        SecStoneMemory.mylastDrawShad = ChB_DrawShad.IsChecked
        SecStoneMemory.mylastArchBound = Chb_ArcBound.IsChecked
        SecStoneMemory.mydrawsides = Chb_DrawSide.IsChecked
        SecStoneMemory.mylastDrawSmooth = Chb_DrawSmooth.IsChecked

        SecStoneMemory.mylastnoinnershad = Chb_noInnerShad.IsChecked
        SecStoneMemory.mylastnooutershad = Chb_noOuterShad.IsChecked
        SecStoneMemory.mylastHasCenterStone = Chb_CenterStone.IsChecked
        SecStoneMemory.mylastAutoHeight = Chb_AutoHeight.IsChecked

        SecStoneMemory.mylastIsBrick = RB_Brick.IsChecked
        SecStoneMemory.mylastIsStone = RB_Stone.IsChecked
        SecStoneMemory.mylastTL = ChB_EdgeTL.IsChecked
        SecStoneMemory.mylastTR = ChB_EdgeTR.IsChecked
        SecStoneMemory.mylastBL = ChB_EdgeBL.IsChecked
        SecStoneMemory.mylastBR = ChB_EdgeBR.IsChecked
        SecStoneMemory.mylastedgerandom = ChB_EdgeRandom.IsChecked
        SecStoneMemory.mylastERFactor = Sld_ERandom.Value
        SecStoneMemory.mylastIsWedge = Chb_Wedge.IsChecked


        ' With no arc type selected, -1 is stored. Otherwise the item's Content is read through
        ' late binding, because SelectedItem is typed as Object, and is converted to the setting's
        ' type on assignment.
        If CB_ArcType.SelectedItem Is Nothing Then
            SecStoneMemory.mylastArcType = -1
        Else
            SecStoneMemory.mylastArcType = CB_ArcType.SelectedItem.content
        End If

        ' A hidden mirror option is unchecked; the structure handler stored the user's choice when it hid it.
        If ChB_UseSecCol.Visibility = Visibility.Visible Then SecStoneMemory.mylastUse2Col = ChB_UseSecCol.IsChecked
        SecStoneMemory.mylastUseBorderStone = ChB_UseBorderStone.IsChecked
        SecStoneMemory.mylastModRow = ChB_SecRow.IsChecked
        SecStoneMemory.mylastModStone = ChB_SecStone.IsChecked

        ' Count boxes go through CInt, which rounds halves to even, so "2.5" is stored as 2 and
        ' "3.5" as 4. The fallbacks are 2 stones, 2 rows and 1 second-color row.
        If IsNumeric(TB_SCnt.Text) Then
            SecStoneMemory.mylastSCnt = CInt(TB_SCnt.Text)
        Else
            SecStoneMemory.mylastSCnt = 2
        End If

        If IsNumeric(TB_RCnt.Text) Then
            SecStoneMemory.mylastRCnt = CInt(TB_RCnt.Text)
        Else
            SecStoneMemory.mylastRCnt = 2
        End If
        If IsNumeric(TB_2CRCnt.Text) Then
            SecStoneMemory.mylast2CCount = CInt(TB_2CRCnt.Text)
        Else
            SecStoneMemory.mylast2CCount = 1
        End If


        SecStoneMemory.mylastRandom = ChB_Random.IsChecked
        SecStoneMemory.mylastOccurence = Sld_Occur.Value
        SecStoneMemory.mylastshowtooltips = Chb_ShowToolTip.IsChecked
        SecStoneMemory.mylastAutoStack = ChB_AutoStack.IsChecked

        SecStoneMemory.mylastLoadBaseSet = Chb_LoadBaseSets.IsChecked

        SecStoneMemory.mylastClosure = CB_Closure.SelectedItem.Content

        SecStoneMemory.myLastProject = ProjectAct
        SecStoneMemory.myLastTexture = LastPictureName

        ' The number of pictures on the stack is saved along with the current project and the last
        ' picture name.
        SecStoneMemory.myLastStackCnt = Pictures.StackCount

        SecStoneMemory.mylastShowRef = ChB_ShowRef.IsChecked
        SecStoneMemory.mylastVariance = Irregularity

        ' Save comes after every assignment, so the whole set is persisted in one call, and
        ' AfterSettingsSaved runs only once Save has returned.
        SecStoneMemory.Save()

        AfterSettingsSaved()


    End Sub

#End Region

#Region "Image/Material"

    Private Sub OnWindowLoaded(sender As Object, e As System.Windows.RoutedEventArgs)
        ' The shared reference is set before anything is loaded, so it already points at this
        ' window while the history and textures load.
        MainWindow = Me


        LoadMaterialHistory()


        ' Only the first color texture name is checked. If it is empty, no slot is reloaded, even
        ' when the other names are set. An empty name for another slot makes Path.Combine return
        ' DataFolder itself.
        If (_ColTex1 <> "") Then

            ' Each slot has its own Try block, so a failing file in one slot does not stop the
            ' others from loading. The exception is discarded, and that slot stays as it was.
            Try
                LoadTexture(TextureSlot.Color1, IO.Path.Combine(DataFolder, _ColTex1))
            Catch
            End Try
            Try
                LoadTexture(TextureSlot.Groove, IO.Path.Combine(DataFolder, _GrooveTex))
            Catch
            End Try
            Try
                LoadTexture(TextureSlot.Color2, IO.Path.Combine(DataFolder, Texture2Path))
            Catch
            End Try
            Try
                LoadTexture(TextureSlot.Color3, IO.Path.Combine(DataFolder, _ColTex3))
            Catch
            End Try
        End If

        ' Once loading is done, keyboard focus goes to the settings list.
        CB_Setting.Focus()

    End Sub


    ''' <summary>
    ''' Releasing the left button over this border loads a texture into the first color slot. The
    ''' groove and second color borders below do the same for their slots.
    ''' </summary>
    Private Sub OnImageSlot0MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Brd_ColTex.MouseLeftButtonUp
        LoadColTexture(TextureSlot.Color1)
    End Sub


    Private Sub OnImageSlot1MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Brd_GrooveTex.MouseLeftButtonUp
        LoadColTexture(TextureSlot.Groove)
    End Sub

    ''' <summary>
    ''' Clearing the groove texture also resets the stone size limits and checks the stone height
    ''' and width boxes against them, not just the groove image.
    ''' </summary>
    Private Sub ResetGrooveTexture(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Btn_GrooveClear.Click

        ' The texture state is cleared before DoReset, and the stone boxes are checked only after
        ' it, so RestrictText works against the limits left by the reset.
        Img_GrooveTex.Source = Nothing

        MainImage = Nothing
        _GrooveTex = ""
        Lbl_Tex1.Content = ""

        ' The size labels go back to their default texts instead of showing the removed texture's
        ' dimensions.
        Lbl_GroovetexHeight.Content = Text_TexHeight
        Lbl_GroovetexWidth.Content = Text_TexWidth
        DoReset()

        RestrictText(TB_SHeight)
        RestrictText(TB_SWidth)
    End Sub

    Private Sub OnImageSlot2MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Brd_ColTex2.MouseLeftButtonUp
        LoadColTexture(TextureSlot.Color2)
    End Sub

#End Region

End Class
End Namespace
