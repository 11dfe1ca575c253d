' Decides, stone by stone, whether the wall is painted with the main texture or the second one.
' ChooseStoneImage reads the main window's check boxes and occurrence slider on every call. It
' walks a fixed tree: first whether a second colour is on and a second image exists, then
' border-stone mode, then row mode, then random before stone-gap before the plain rule. The
' module-level generator and force counter persist between calls, so results depend on earlier
' draws and on the counter's current value.
Imports System.Windows.Media.Imaging
Imports Helpers

Namespace App.ImageProcessing
Partial Friend Module BrickWallRenderer

    ''' <summary>
    ''' Shared by all calls, so successive stones take successive values from one sequence.
    ''' </summary>
    Private _random As New Random
    ''' <summary>
    ''' Only its sign matters: any value above zero makes every row count as a second-colour row in
    ''' the row-based branches, while zero or below leaves the RowNum Mod SecRowGap test in charge.
    ''' </summary>
    Private _forceCount As Short

    ''' <summary>
    ''' Picks Texture2Source or TextureImage for one stone. VB's And evaluates every operand, so a
    ''' zero SecRowGap throws even when an earlier test is False. SecStoneGap must also be
    ''' nonzero wherever ChB_SecStone is the active mode.
    ''' </summary>
    Private Function ChooseStoneImage(RowNum As Short, StoneNum As Short, Correction As Short, IsBorderStone As Boolean, SecRowGap As Short, SecStoneGap As Short) As WriteableBitmap

        ' Starting from the main image means any branch that falls through still returns a usable
        ' bitmap.
        Dim Temp As WriteableBitmap = AppState.TextureImage
        ' CShort rounds the slider to a whole number. Next(100) draws 0 to 99 and a hit needs at
        ' least 5, so Chance 30 accepts 5 through 30, 26 outcomes or about 26%, and any Chance
        ' below 5 never picks the second image.
        Dim Chance As Short = CShort(AppState.MainWindow.Sld_Occur.Value)
        Dim RanVar As Short

        ' IsChecked is a nullable Boolean; an indeterminate box compares to Nothing, which If
        ' treats as False. Without a loaded second texture, every stone gets the main image.
        If AppState.MainWindow.ChB_UseSecCol.IsChecked = True And AppState.Texture2Source IsNot Nothing Then

            If AppState.MainWindow.ChB_UseBorderStone.IsChecked = True Then

                If AppState.MainWindow.ChB_SecRow.IsChecked = True Then

                    ' When more than one box is checked, Random outranks SecStone, which outranks
                    ' the plain row rule.
                    If AppState.MainWindow.ChB_Random.IsChecked = True Then

                        RanVar = CShort(_random.Next(100))

                        ' A positive _forceCount lets every row qualify, not only multiples of
                        ' SecRowGap.
                        If RanVar <= Chance And RanVar >= 5 And ((RowNum Mod SecRowGap = 0) Or (_forceCount > 0)) Then

                            Temp = AppState.Texture2Source

                        Else

                            Temp = AppState.TextureImage

                        End If

                    ElseIf AppState.MainWindow.ChB_SecStone.IsChecked = True Then

                        ' Correction shifts which stones match. With SecStoneGap 3 and Correction 1,
                        ' stones 2, 5 and 8 qualify.
                        If ((RowNum Mod SecRowGap = 0) Or (_forceCount > 0)) And (((StoneNum + Correction) Mod SecStoneGap) = 0) Then

                            Temp = AppState.Texture2Source

                        Else

                            Temp = AppState.TextureImage

                        End If

                    Else

                        If (RowNum Mod SecRowGap = 0) Or (_forceCount > 0) Then

                            Temp = AppState.Texture2Source

                        Else

                            Temp = AppState.TextureImage

                        End If

                    End If

                Else

                    If AppState.MainWindow.ChB_Random.IsChecked = True Then

                        RanVar = CShort(_random.Next(100))

                        If RanVar <= Chance And RanVar >= 5 Then

                            Temp = AppState.Texture2Source

                        Else

                            Temp = AppState.TextureImage

                        End If

                    ElseIf AppState.MainWindow.ChB_SecStone.IsChecked = True Then

                        ' Correction is not added here and SecRowGap is not used, so with
                        ' SecStoneGap 3, stones 0, 3 and 6 qualify on every row.
                        If (StoneNum Mod SecStoneGap = 0) Then

                            Temp = AppState.Texture2Source

                        Else

                            Temp = AppState.TextureImage

                        End If

                    Else

                        ' With border stones on and no other mode, IsBorderStone alone decides.
                        If IsBorderStone Then

                            Temp = AppState.Texture2Source

                        Else

                            Temp = AppState.TextureImage

                        End If

                    End If

                End If

            Else

                ' Without border stones, start and end stones always get the main image.
                If AppState.MainWindow.ChB_SecRow.IsChecked = True Then

                    If AppState.MainWindow.ChB_Random.IsChecked = True Then

                        RanVar = CShort(_random.Next(100))

                        ' Border stones are excluded by this test, but the draw above has already
                        ' happened, so the random sequence advances for them too.
                        If RanVar <= Chance And RanVar >= 5 And Not IsBorderStone And ((RowNum Mod SecRowGap = 0) Or (_forceCount > 0)) Then

                            Temp = AppState.Texture2Source

                        Else

                            Temp = AppState.TextureImage

                        End If

                    ElseIf AppState.MainWindow.ChB_SecStone.IsChecked = True Then

                        If ((RowNum Mod SecRowGap = 0) Or (_forceCount > 0)) And Not IsBorderStone And (((StoneNum + Correction) Mod SecStoneGap) = 0) Then

                            Temp = AppState.Texture2Source

                        Else

                            Temp = AppState.TextureImage

                        End If

                    Else

                        ' On a qualifying row, every stone except border stones switches to the
                        ' second image.
                        If ((RowNum Mod SecRowGap = 0) Or (_forceCount > 0)) And Not IsBorderStone Then

                            Temp = AppState.Texture2Source

                        Else

                            Temp = AppState.TextureImage

                        End If

                    End If

                Else

                    If AppState.MainWindow.ChB_Random.IsChecked = True Then

                        RanVar = CShort(_random.Next(100))

                        If RanVar <= Chance And RanVar >= 5 And Not IsBorderStone Then

                            Temp = AppState.Texture2Source

                        Else

                            Temp = AppState.TextureImage

                        End If

                    ElseIf AppState.MainWindow.ChB_SecStone.IsChecked = True Then

                        ' Same stone-gap rule as the border-stone branch, minus border stones:
                        ' with SecStoneGap 4, stones 0, 4 and 8 qualify unless flagged as border.
                        If (StoneNum Mod SecStoneGap = 0) And Not IsBorderStone Then

                            Temp = AppState.Texture2Source

                        Else

                            Temp = AppState.TextureImage

                        End If

                    Else

                        ' With no mode checked and border stones off, nothing selects the second
                        ' image.
                        Temp = AppState.TextureImage

                    End If

                End If

            End If

        Else

            Temp = AppState.TextureImage

        End If

        ' Returns a reference to one of the two AppState bitmaps itself; no copy is made here.
        Return Temp

    End Function

End Module
End Namespace
