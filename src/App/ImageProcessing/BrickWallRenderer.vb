' Builds a stone-wall texture inside AppState.TargetBitmap one tile at a time. Each stone, mask or
' keystone is drawn into a fresh DrawingVisual, mostly through DrawWall, then rendered into
' AppState.RenderBuffer, copied out as Pbgra32 bytes and written back into the target at the
' tile's position. Every tile starts from a crop of the target itself as its background, so
' earlier writes such as the tiled main image and neighbouring stones show through, and the order
' of writes decides what ends on top. The row path walks from the bottom edge upward, taking stone
' widths from AppState.Runs and textures from ChooseStoneImage. The arch path places rotated tiles
' around one circle, or around two meeting arcs closed by a keystone polygon. Settings are read
' straight from MainWindow controls, and some results, such as ridge row heights and contour
' alpha, stay in AppState for later calls.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Brick
Imports Helpers
Imports ResourceStrings

Namespace App.ImageProcessing
Partial Module BrickWallRenderer

    ''' <summary>
    ''' Renders either stone rows (any definition except "Arc") or an arch ("Arc") into
    ''' AppState.TargetBitmap, using AppState.RenderBuffer as scratch for every tile. Every path
    ''' returns False, including the early exits after a message box, so the outcome is read from
    ''' the target bitmap, not the return value. brickHeight is ByVal, so when auto height enlarges
    ''' it, only this call sees the new value.
    ''' </summary>
    Public Function RenderBrickWall(ByVal wallHeight As Integer, ByVal wallWidth As Integer, ByVal brickHeight As Short _
                               , ByVal brickWidth As Short, ByVal jointHeight As Double, ByVal jointWidth As Double, ByVal contourWidth As Double, ByVal highlightAlpha As Byte, ByVal shadowAlpha As Byte, ByVal edgeRadius As Double, ByVal definition As Class_StructDefinition, ByVal optionA As Short, ByVal optionB As Short, ByVal optionC As Short _
                               , ByVal optionD As Short, ByVal edgeDepth As Double, ByVal runOverlap As Short, ByVal rowOverlap As Short) As Boolean

        ' Position in AppState.DefaultVariations. Each ridge row either appends a freshly picked
        ' height at this index or, when the slot already holds a height from an earlier call,
        ' replays it, so a previous sequence of row heights can be rebuilt exactly.
        Dim variationIndex As Short
        ' rowHeight is the height of the row being laid. lastRowHeight keeps the previous row's
        ' height so the next random pick can reject a repeat of a non-standard height.
        Dim rowHeight As Short
        Dim lastRowHeight As Short
        Dim rowCount As Short
        Dim stoneCount As Short
        Dim rowNumber As Short
        ' Row counter handed to ChooseStoneImage. It is held back while _forceCount runs, so
        ' several consecutive rows can share one value.
        Dim imageRow As Short
        Dim alternateIndex As Short
        Dim stoneNumber As Short
        Dim runWidth As Short
        ' Tile width beyond the stone: one joint for inner stones, two for the widened first
        ' SideFiller stone, and zero for the end stone so its tile does not run past the wall
        ' edge.
        Dim jointExtra As Short
        Dim writeWidth As Short
        Dim writeHeight As Short
        Dim currentHeight As Short
        Dim heightRoll As Short
        Dim cropX As Short
        Dim cropY As Short

        ' lastWasSplit blocks splitting the stone right after a split one, and lastRowReached
        ' blocks splitting in the planned top row. alternate and splitToggle drive the even split
        ' distribution, and heightPicked forces at least one random height pick per row.
        Dim lastWasSplit, lastRowReached, alternate, splitToggle, heightPicked As Boolean
        Dim extendDown, isEndRun As Boolean
        Dim closeLeft, closeRight, closeTop, closeBottom As Boolean

        ' posX and posY are the top-left of the current row tile in target pixels, and offsetX and
        ' offsetY are the jitter or inset inside that tile. In the arch code offsetY is reused for
        ' the vertical component r·sin(angle).
        Dim posX, posY, offsetX, offsetY, angle, cropWidth As Double

        Dim visual As DrawingVisual
        Dim fillCtx, sideCtx, stoneCtx, maskCtx, tileCtx, cropCtx, foundationCtx, leftCtx, rightCtx, keyCtx As DrawingContext
        Dim overlayBrush, stoneBrush, backgroundBrush, edgeBrush As ImageBrush
        Dim stoneImage As WriteableBitmap
        Dim cropRect As Int32Rect
        Dim pixels As Byte()
        Dim rotation As RotateTransform
        Dim currentTime As Date

        ' Arch geometry in pixels and degrees. The stone centres sit on midRadius, and outerEdge
        ' is where the mortar mask ends.
        Dim innerRadius, outerRadius, outerEdge, startAngle, endAngle, midRadius, arcAngle As Double
        Dim angleByInner, angleByMid, stepAngle, chord, wedgeOuter, wedgeInner As Double
        Dim arcStoneCount As Short
        Dim tileSize As Integer
        Dim startRad, endRad, startDeg, endDeg, endGap As Double
        Dim passCount As Byte
        Dim pass As Byte
        Dim tileX, tileY As Double
        Dim figure As PathFigure
        Dim segment As LineSegment
        Dim arc As ArcSegment
        Dim geometry As PathGeometry
        Dim stoneIndex As Short
        Dim trimRect As Int32Rect
        Dim foundationPoints As List(Of Point)
        Dim keystonePoints As List(Of Point)
        Dim arcStart, arcEnd As Point
        Dim ringWidth As Short
        Dim targetRadius, targetOuter, jointAngle, innerAngle, outerAngle, keyOffset As Double
        Dim illumination As Short
        Dim contour As Class_ContourPen
        Dim lineStart, lineEnd As Point

        ' Separate generators are used for texture crop offsets, row heights, split decisions and
        ' jitter, and all four are created anew on each call.
        Dim cropRandom As New Random()
        Dim heightRandom As New Random()
        Dim choiceRandom As New Random()
        Dim jitterRandom As New Random()
        ' Vertical gradient (angle 90) from near-black at 1.1 × shadowAlpha to fully transparent,
        ' used for the NGStone overlap shadow. CByte rounds the product and raises an
        ' OverflowException once it exceeds 255, so a shadowAlpha above 232 cannot pass this line;
        ' 200 gives 220.
        Dim shadowBrush As New LinearGradientBrush(Color.FromArgb(CByte(1.1 * shadowAlpha), 10, 10, 10), Color.FromArgb(0, 10, 10, 10), 90.0)
        ' The contour colours are shared AppState fields, so the alpha values written here stay in
        ' place after this call returns and apply to every later drawing that reads them.
        AppState.DefaultContouSolidColorLight.A = highlightAlpha
        AppState.DefaultContouSolidColorShadow.A = shadowAlpha

        If definition.Name <> "Arc" Then

            ' Row walls use a fixed light direction of 45 for every stone. The arch code instead
            ' passes angle - 135 for each stone.
            AppState.LightAngle = 45
            ' Text that CInt cannot convert falls back to 2 rows or 2 stones. Both values go to
            ' ChooseStoneImage, and rowCount also sets how often _forceCount is reloaded.
            Try
                rowCount = CShort(CInt(AppState.MainWindow.TB_RCnt.Text))
            Catch ex As Exception
                rowCount = 2
            End Try
            Try
                stoneCount = CShort(CInt(AppState.MainWindow.TB_SCnt.Text))
            Catch ex As Exception
                stoneCount = 2
            End Try

            ' Ridge definitions with height variation take the first row's height from the
            ' weighted table below, or replay the first stored height. variationIndex is 0 on
            ' every call, so a newly created, empty list always takes the random branch.
            If AppState.MainWindow.ChB_HeightVar.IsChecked And InStr(definition.Name, "Ridge") > 0 Then
                variationIndex = 0
                ' Keeping the old list when ChB_UseLastHV is ticked is what lets a later call
                ' repeat the rows of an earlier one. A missing list is replaced here before it is
                ' read.
                If Not AppState.MainWindow.ChB_UseLastHV.IsChecked Or AppState.DefaultVariations Is Nothing Then
                    AppState.DefaultVariations = New List(Of Double)
                End If

                If variationIndex > AppState.DefaultVariations.Count - 1 Then
                    ' Random.Next(1, 10) returns 1 to 9, so brickHeight itself comes out three
                    ' times in nine. With brickHeight 40 and jointHeight 4 the picks are 24, 32,
                    ' 40, 40, 40, 44, 52, 54 and 56. Only the last three reach the 1.2 ×
                    ' brickHeight (48) needed for a double-row split, and those three include one
                    ' extra joint.
                    Select Case heightRandom.Next(1, 10)
                        Case 1
                            rowHeight = CShort(0.6 * brickHeight)
                        Case 2
                            rowHeight = CShort(0.8 * brickHeight)
                        Case 3
                            rowHeight = brickHeight
                        Case 4
                            rowHeight = brickHeight
                        Case 5
                            rowHeight = brickHeight
                        Case 6
                            rowHeight = CShort(1.1 * brickHeight)
                        Case 7
                            rowHeight = CShort(1.2 * brickHeight + jointHeight)
                        Case 8
                            rowHeight = CShort(1.25 * brickHeight + jointHeight)
                        Case 9
                            rowHeight = CShort(1.3 * brickHeight + jointHeight)
                        Case 10
                            rowHeight = CShort(1.35 * brickHeight + jointHeight)
                    End Select
                    If rowHeight = 0 Then rowHeight = brickHeight
                    AppState.DefaultVariations.Add(rowHeight)
                Else
                    rowHeight = CShort(AppState.DefaultVariations.Item(variationIndex))
                End If
                variationIndex += 1
            Else
                ' Without variation the stored list is dropped, so a later call with ChB_UseLastHV
                ' ticked starts a new sequence instead of replaying this one.
                AppState.DefaultVariations = Nothing
                rowHeight = brickHeight
            End If

            ' Rows are laid from the bottom edge upward. The first tile's top lies one row and one
            ' joint above the bottom, so 512 - 40 - 4 = 468.
            lastRowHeight = rowHeight
            lastWasSplit = False
            lastRowReached = False
            posY = wallHeight - rowHeight - jointHeight
            definition.Reset()
            rowNumber = 0
            alternate = True
            ' imageRow starts one below rowCount, so the first increment lands on rowCount itself.
            ' That is a multiple of rowCount, which loads _forceCount on the very first row.
            imageRow = CShort(rowCount - 1)
            ' _forceCount is kept outside this function, so it must be cleared here or a count
            ' left over from the previous call would hold back the first rows.
            _forceCount = 0

            ' Unless this is a SideFiller, a visible TB_GH with a loaded main image fills the
            ' whole target with that image first. Those pixels become the joint colour that every
            ' stone tile later crops as its background.
            If InStr(definition.Name, "SideFiller") = 0 Then
                If AppState.MainImage IsNot Nothing And AppState.MainWindow.TB_GH.Visibility = Visibility.Visible Then
                    cropRect = New Int32Rect(0, 0, AppState.MainImage.PixelWidth, AppState.MainImage.PixelHeight)
                    overlayBrush = New ImageBrush(New CroppedBitmap(AppState.MainImage, cropRect))
                    ' Viewport units are relative to the filled rectangle, so each tile is exactly
                    ' one image in size. A 256 px image on a 512 px wall gives 0.5, which means
                    ' two mirrored copies across and two down through FlipXY.
                    overlayBrush.Viewport = New Rect(0.0, 0.0, AppState.MainImage.PixelWidth / wallWidth, AppState.MainImage.PixelHeight / wallHeight)
                    overlayBrush.TileMode = TileMode.FlipXY
                    overlayBrush.Stretch = Stretch.None
                    overlayBrush.Opacity = 1.0
                    AppState.RenderBuffer = New RenderTargetBitmap(wallWidth, wallHeight, 96, 96, PixelFormats.Pbgra32)
                    visual = New DrawingVisual
                    fillCtx = visual.RenderOpen()
                    fillCtx.DrawRectangle(overlayBrush, Nothing, New Rect(0.0, 0.0, wallWidth, wallHeight))
                    fillCtx.Close()
                    AppState.RenderBuffer.Render(visual)
                    ' ReDim takes an upper bound, so the array holds w·h·4 + 1 bytes, which is
                    ' enough for CopyPixels with a stride of wallWidth × 4.
                    ReDim pixels(wallWidth * wallHeight * 4)
                    AppState.RenderBuffer.CopyPixels(pixels, wallWidth * 4, 0)
                    AppState.TargetBitmap.WritePixels(New Int32Rect(0, 0, wallWidth, wallHeight), pixels, wallWidth * 4, 0)
                End If
            End If

            closeBottom = False
            closeTop = False

            ' One pass per row while the row's top is still inside the bitmap. posY only moves at
            ' the end of the pass, after the next row height has been chosen.
            Do While posY >= 0
                ' With rowCount 3 and TB_2CRCnt 2, imageRow runs 3, 3, 4, 5, 6, 6 and so on.
                ' Reaching a multiple of rowCount loads _forceCount = TB_2CRCnt - 1, and each
                ' following row uses up one count and undoes its own increment, which repeats that
                ' imageRow. A TB_2CRCnt of 1 gives no repeats.
                imageRow = imageRow + 1S
                If _forceCount = 0 And imageRow Mod rowCount = 0 Then
                    _forceCount = CShort(CInt(AppState.MainWindow.TB_2CRCnt.Text) - 1)
                ElseIf _forceCount > 0 Then
                    _forceCount = _forceCount - 1S
                    imageRow = imageRow - 1S
                End If
                ' alternateIndex flips on every row whose imageRow is even, repeated rows
                ' included, so the sequence 3, 3, 4, 5, 6, 6 flips it at 4 and twice at 6. It is
                ' only handed on to ChooseStoneImage.
                If imageRow Mod 2 = 0 Then
                    If alternateIndex = 0 Then
                        alternateIndex = 1
                    Else
                        alternateIndex = 0
                    End If
                End If
                stoneNumber = 0
                heightPicked = False
                rowNumber = rowNumber + 1S

                ' Splitting is considered only when double rows are enabled and the row is taller
                ' than a brick. With even distribution, alternate flips each row so every eligible
                ' stone of an alternate row splits, and splitToggle restarts at True so each row
                ' begins with the halves-on-top layout. Without even distribution, splits are left
                ' to the random draws.
                If AppState.MainWindow.ChB_DoubleRow.IsChecked And rowHeight > brickHeight Then
                    If AppState.MainWindow.ChB_EvenDist.IsChecked = True Then
                        alternate = Not alternate
                        splitToggle = True
                    Else
                        alternate = False
                        splitToggle = False
                    End If
                Else
                    alternate = False
                    splitToggle = False
                End If

                ' A SideFiller row starts after two runs taken from AppState.Runs. Its first stone
                ' is marked extendDown so that its tile gets a joint on both sides.
                If InStr(definition.Name, "SideFiller") > 0 Then
                    posX = AppState.Runs.GetNextRun(0)
                    posX = posX + AppState.Runs.GetNextRun(0)
                    extendDown = True
                Else
                    posX = AppState.Runs.GetNextRun(0)
                End If
                isEndRun = False
                edgeBrush = Nothing
                runWidth = CShort(AppState.Runs.GetNextRun(jointWidth))

                ' isEndRun is read at the top, so the body still runs for the end stone and the
                ' loop stops after it. posX and the next width are advanced at the bottom of each
                ' pass.
                Do While Not isEndRun
                    isEndRun = AppState.Runs.IsEndRun
                    stoneNumber = stoneNumber + 1S
                    If InStr(definition.Name, "SideFiller") > 0 Then
                        visual = New DrawingVisual
                        sideCtx = visual.RenderOpen()
                        ' The first SideFiller stone sits one joint in from the tile's left edge,
                        ' with a joint on each side. runWidth 60 and jointWidth 4 give a 68 px
                        ' tile with the stone at x = 4.
                        If extendDown Then
                            jointExtra = CShort(2 * jointWidth)
                            offsetX = jointWidth
                        Else
                            jointExtra = CShort(jointWidth)
                            offsetX = 0
                        End If

                        ' With the main image visible, the tile grows one joint upward (offsetY)
                        ' and is backed by a random crop of the main image. Random.Next rejects a
                        ' negative bound, so the main image must be larger than the tile in both
                        ' directions or an ArgumentOutOfRangeException is raised here.
                        If AppState.MainImage IsNot Nothing And AppState.MainWindow.TB_GH.Visibility = Visibility.Visible Then
                            offsetY = jointHeight
                            cropRect = New Int32Rect(cropRandom.Next(AppState.MainImage.PixelWidth - runWidth - jointExtra), _
                                                     cropRandom.Next(CInt(AppState.MainImage.PixelHeight - rowHeight - jointHeight - offsetY)), _
                                                     CShort(runWidth + jointExtra), CInt(rowHeight + jointHeight + offsetY))
                            overlayBrush = New ImageBrush(New CroppedBitmap(AppState.MainImage, cropRect))
                            sideCtx.DrawRectangle(overlayBrush, Nothing, New Rect(0, 0, CShort(runWidth + jointExtra), rowHeight + jointHeight + offsetY))
                            ' A new render buffer is made for each tile, sized to the tile, so
                            ' CopyPixels below reads exactly one tile.
                            AppState.RenderBuffer = New RenderTargetBitmap(CShort(runWidth + jointExtra), CInt(rowHeight + jointHeight + offsetY), 96, 96, PixelFormats.Pbgra32)
                        Else
                            offsetY = 0
                            AppState.RenderBuffer = New RenderTargetBitmap(CShort(runWidth + jointExtra), CInt(rowHeight + jointHeight), 96, 96, PixelFormats.Pbgra32)
                        End If

                        stoneImage = ChooseStoneImage(imageRow, stoneNumber, alternateIndex, extendDown Or AppState.Runs.IsEndRun, rowCount, stoneCount)
                        ' Each stone gets a random window of its stone image, one pixel wider than
                        ' the run. Random.Next needs the image to be at least runWidth + 1 pixels
                        ' wide and rowHeight pixels tall.
                        cropRect = New Int32Rect(cropRandom.Next(stoneImage.PixelWidth - runWidth - 1), cropRandom.Next(stoneImage.PixelHeight - rowHeight), runWidth + 1, rowHeight)
                        stoneBrush = New ImageBrush(New CroppedBitmap(stoneImage, cropRect))

                        ' A stone is split when double rows are on, the row is at least 1.2 ×
                        ' brickHeight, and either a one-in-three draw (Next(1, 4) = 1) or the
                        ' row's alternate flag allows it. No split happens right after a split
                        ' stone, for the widened first stone or the end stone, or in the last row.
                        ' With brickHeight 40 a 52 px row qualifies and a 44 px row does not.
                        If AppState.MainWindow.ChB_DoubleRow.IsChecked And (rowHeight >= brickHeight * 1.2 And (choiceRandom.Next(1, 4) = 1 Or alternate)) And Not (lastWasSplit Or extendDown Or isEndRun Or lastRowReached) Then
                            ' Only full-size stones outside RidgeEcke definitions get the
                            ' three-piece split. Other stones are cut into two stacked full-width
                            ' layers instead.
                            If runWidth = brickWidth And InStr(definition.Name, "RidgeEcke") = 0 Then
                                ' Two layouts, chosen by a one-in-two draw or by splitToggle. This
                                ' branch puts two half-width stones side by side on top and one
                                ' full-width stone below, and the Else branch reverses that. With
                                ' runWidth 60, rowHeight 52 and 4 px joints, the halves are 28 ×
                                ' 24 at x 0 and x 32, and the lower row starts at y 28.
                                If (Not AppState.MainWindow.ChB_EvenDist.IsChecked And choiceRandom.Next(1, 3) = 1) Or splitToggle Then
                                    sideCtx = DrawWall((runWidth - jointWidth) / 2, CShort((rowHeight - jointHeight) / 2), edgeRadius, edgeDepth, sideCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, offsetX, offsetY, AppState.LightAngle, False, False, False, False, False, False, 0, 0, False, False, False, False)
                                    stoneImage = ChooseStoneImage(imageRow, stoneNumber, alternateIndex, extendDown Or AppState.Runs.IsEndRun, rowCount, stoneCount)
                                    cropRect = New Int32Rect(cropRandom.Next(stoneImage.PixelWidth - runWidth - 1), cropRandom.Next(stoneImage.PixelHeight - rowHeight), CInt(runWidth / 2), CInt(rowHeight / 2))
                                    stoneBrush = New ImageBrush(New CroppedBitmap(stoneImage, cropRect))
                                    sideCtx = DrawWall((runWidth - jointWidth) / 2, CShort((rowHeight - jointHeight) / 2), edgeRadius, edgeDepth, sideCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, (runWidth - jointWidth) / 2 + jointWidth + offsetX, offsetY, AppState.LightAngle, False, False, False, False, False, False, 0, 0, False, False, False, False)
                                    stoneImage = ChooseStoneImage(imageRow, stoneNumber, alternateIndex, extendDown Or AppState.Runs.IsEndRun, rowCount, stoneCount)
                                    cropRect = New Int32Rect(cropRandom.Next(stoneImage.PixelWidth - runWidth - 1), cropRandom.Next(stoneImage.PixelHeight - rowHeight), runWidth, CInt(rowHeight / 2))
                                    stoneBrush = New ImageBrush(New CroppedBitmap(stoneImage, cropRect))
                                    sideCtx = DrawWall(runWidth, CShort((rowHeight - jointHeight) / 2), edgeRadius, edgeDepth, sideCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, offsetX, (rowHeight - jointHeight) / 2 + jointHeight + offsetY, AppState.LightAngle, False, False, False, False, False, False, 0, 0, False, False, False, False)
                                    ' With even distribution splitToggle flips after each split.
                                    ' The next split stone therefore takes the other layout,
                                    ' because the one-in-two draw is switched off in that mode.
                                    If AppState.MainWindow.ChB_EvenDist.IsChecked = True Then splitToggle = Not splitToggle
                                Else
                                    sideCtx = DrawWall(runWidth, CShort((rowHeight - jointHeight) / 2), edgeRadius, edgeDepth, sideCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, offsetX, offsetY, AppState.LightAngle, False, False, False, False, False, False, 0, 0, False, False, False, False)
                                    stoneImage = ChooseStoneImage(imageRow, stoneNumber, alternateIndex, extendDown Or AppState.Runs.IsEndRun, rowCount, stoneCount)
                                    cropRect = New Int32Rect(cropRandom.Next(stoneImage.PixelWidth - runWidth - 1), cropRandom.Next(stoneImage.PixelHeight - rowHeight), CInt(runWidth / 2), CInt(rowHeight / 2))
                                    stoneBrush = New ImageBrush(New CroppedBitmap(stoneImage, cropRect))
                                    sideCtx = DrawWall((runWidth - jointWidth) / 2, CShort((rowHeight - jointHeight) / 2), edgeRadius, edgeDepth, sideCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, offsetX, (rowHeight - jointHeight) / 2 + jointHeight + offsetY, AppState.LightAngle, False, False, False, False, False, False, 0, 0, False, False, False, False)
                                    stoneImage = ChooseStoneImage(imageRow, stoneNumber, alternateIndex, extendDown Or AppState.Runs.IsEndRun, rowCount, stoneCount)
                                    cropRect = New Int32Rect(cropRandom.Next(stoneImage.PixelWidth - runWidth - 1), cropRandom.Next(stoneImage.PixelHeight - rowHeight), CInt(runWidth / 2), CInt(rowHeight / 2))
                                    stoneBrush = New ImageBrush(New CroppedBitmap(stoneImage, cropRect))
                                    sideCtx = DrawWall((runWidth - jointWidth) / 2, CShort((rowHeight - jointHeight) / 2), edgeRadius, edgeDepth, sideCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, (runWidth - jointWidth) / 2 + jointWidth + offsetX, (rowHeight - jointHeight) / 2 + jointHeight + offsetY, AppState.LightAngle, False, False, False, False, False, False, 0, 0, False, False, False, False)
                                    If AppState.MainWindow.ChB_EvenDist.IsChecked = True Then splitToggle = Not splitToggle
                                End If
                            Else
                                ' Stones that are not full-size, and RidgeEcke stones, split only
                                ' horizontally into two full-width layers with a joint between
                                ' them: 24 + 4 + 24 for a 52 px row.
                                sideCtx = DrawWall(runWidth, CShort((rowHeight - jointHeight) / 2), edgeRadius, edgeDepth, sideCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, offsetX, offsetY, AppState.LightAngle, False, False, False, False, False, False, 0, 0, False, False, False, False)
                                stoneImage = ChooseStoneImage(imageRow, stoneNumber, alternateIndex, extendDown Or AppState.Runs.IsEndRun, rowCount, stoneCount)
                                cropRect = New Int32Rect(cropRandom.Next(stoneImage.PixelWidth - runWidth - 1), cropRandom.Next(stoneImage.PixelHeight - rowHeight), runWidth + 1, CInt(rowHeight / 2))
                                stoneBrush = New ImageBrush(New CroppedBitmap(stoneImage, cropRect))
                                sideCtx = DrawWall(runWidth, CShort((rowHeight - jointHeight) / 2), edgeRadius, edgeDepth, sideCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, offsetX, (rowHeight - jointHeight) / 2 + jointHeight + offsetY, AppState.LightAngle, False, False, False, False, False, False, 0, 0, False, False, False, False)
                            End If
                            lastWasSplit = True
                        Else
                            sideCtx = DrawWall(runWidth, rowHeight, edgeRadius, edgeDepth, sideCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, offsetX, offsetY, AppState.LightAngle, False, False, False, False, False, False, 0, 0, False, False, False, False)
                            lastWasSplit = False
                        End If
                        ' The context must be closed before Render, because a DrawingVisual's
                        ' content is only committed when it is closed.
                        sideCtx.Close()
                        AppState.RenderBuffer.Render(visual)

                        ' The empty Catch swallows any failure, such as a write rectangle that
                        ' reaches past the target. That stone is then simply absent from the
                        ' output and the row carries on.
                        Try
                            If AppState.MainImage IsNot Nothing Then
                                ReDim pixels(CInt(CShort(runWidth + jointExtra) * (rowHeight + jointHeight + offsetY) * 4))
                                AppState.RenderBuffer.CopyPixels(pixels, CShort(runWidth + jointExtra) * 4, 0)
                                writeWidth = CShort(runWidth + jointExtra)
                                ' When the row sits flush with the bottom edge there is no joint
                                ' strip below it to write, so only the row plus the upward
                                ' extension is copied.
                                If posY = wallHeight - rowHeight Then
                                    writeHeight = CShort(rowHeight + offsetY)
                                Else
                                    writeHeight = CShort(rowHeight + jointHeight + offsetY)
                                End If
                                ' The write starts offsetY above posY because the tile was
                                ' extended upward by that amount.
                                AppState.TargetBitmap.WritePixels(New Int32Rect(CInt(posX), CInt(posY - offsetY), writeWidth, writeHeight), pixels, CShort(runWidth + jointExtra) * 4, 0)
                            Else
                                ReDim pixels(CInt(CShort(runWidth + jointExtra) * (rowHeight + jointHeight) * 4))
                                AppState.RenderBuffer.CopyPixels(pixels, CShort(runWidth + jointExtra) * 4, 0)
                                AppState.TargetBitmap.WritePixels(New Int32Rect(CInt(posX), CInt(posY), CShort(runWidth + jointExtra), CInt(rowHeight + jointHeight)), pixels, CShort(runWidth + jointExtra) * 4, 0)
                            End If
                        Catch
                        End Try
                        ' Only the first stone of a SideFiller row is widened. Its extra left
                        ' joint is added to posX before the normal advance below, and extendDown
                        ' is cleared for the rest of the row.
                        If extendDown Then posX = posX + jointWidth
                        extendDown = False
                    Else
                        ' For closures other than BrickUp and Symetric, the start stone closes its
                        ' left side and the end stone its right side. DrawWall receives closeRight
                        ' before closeLeft.
                        If Not (AppState.Runs.Closure = Class_StructureRuns.WallClosure.BrickUp Or AppState.Runs.Closure = Class_StructureRuns.WallClosure.Symetric) Then
                            If AppState.Runs.IsStartRun Then
                                closeLeft = True
                                closeRight = False
                            ElseIf AppState.Runs.IsEndRun Then
                                closeRight = True
                                closeLeft = False
                            Else
                                closeRight = False
                                closeLeft = False
                            End If
                        Else
                            closeRight = False
                            closeLeft = False
                        End If

                        visual = New DrawingVisual
                        stoneCtx = visual.RenderOpen()

                        ' The end stone is resized to reach the wall edge. posX is rounded first
                        ' so the width is a whole number of pixels, and jointExtra is 0 so the
                        ' tile stops at the edge.
                        If AppState.Runs.IsEndRun Then
                            jointExtra = 0
                            posX = Math.Round(posX)
                            ' TileAble, MatchingEdge and Cut run the end stone to the very edge,
                            ' while other closures leave one joint. wallWidth 512 and posX 470
                            ' give 42 px, or 38 px with a 4 px joint.
                            If AppState.Runs.Closure = Class_StructureRuns.WallClosure.TileAble Or AppState.Runs.Closure = Class_StructureRuns.WallClosure.MatchingEdge Or AppState.Runs.Closure = Class_StructureRuns.WallClosure.Cut Then
                                runWidth = CShort(wallWidth - posX)
                            Else
                                runWidth = CShort(wallWidth - (posX + jointWidth))
                            End If
                        Else
                            jointExtra = CShort(jointWidth)
                        End If

                        ' A width of zero or less means the row is already full. Nothing is drawn,
                        ' but posX still advances below.
                        If runWidth > 0 Then
                            rotation = New RotateTransform

                            ' With MatchingEdge or TileAble the edge stones stay unjittered so
                            ' that their pixels meet the opposite edge when the texture is tiled.
                            If (AppState.Runs.Closure = Class_StructureRuns.WallClosure.MatchingEdge Or _
                                AppState.Runs.Closure = Class_StructureRuns.WallClosure.TileAble) And (AppState.Runs.IsStartRun Or AppState.Runs.IsEndRun) Then
                                offsetY = 0
                                angle = 0
                            Else
                                offsetY = jitterRandom.NextDouble() * jointHeight * 0.75 * AppState.Irregularity
                                ' The base tilt is the angle at which a stone of this width rises
                                ' by the joint space left after offsetY. This is then scaled by a
                                ' random factor, half the irregularity, and a random sign. With
                                ' joint 4, offsetY 1 and run 60 it is asin(3/60) ≈ 2.87°, and with
                                ' factor 0.5 and Irregularity 1 that becomes ≈ 0.72°.
                                angle = Math.Asin((jointHeight - offsetY) / runWidth) * 180 / Math.PI * jitterRandom.NextDouble() * AppState.Irregularity * 0.5
                                If jitterRandom.NextDouble() >= 0.5 Then angle = angle * -1
                            End If

                            ' Only inner stones are shifted sideways, by up to three quarters of a
                            ' joint times the irregularity. This keeps start and end stones on
                            ' their exact positions.
                            If Not (AppState.Runs.IsStartRun Or AppState.Runs.IsEndRun) Then
                                offsetX = jitterRandom.NextDouble() * jointWidth * 0.75 * AppState.Irregularity
                            Else
                                offsetX = 0
                            End If

                            ' The rotation is about the stone's centre and is pushed before
                            ' anything else, so the background copy and the overlay are drawn
                            ' rotated together with the stone.
                            rotation.Angle = angle
                            rotation.CenterX = runWidth / 2
                            rotation.CenterY = rowHeight / 2
                            stoneCtx.PushTransform(rotation)

                            ' When the tile lies inside the bitmap vertically, it starts from the
                            ' target's current pixels at that spot. This keeps the joint colour
                            ' and neighbouring overlaps when the tile is written back.
                            If posY + 1 > 0 And posY < wallHeight Then
                                cropRect = New Int32Rect(CInt(posX), CInt(posY), CShort(runWidth + jointExtra), CInt(rowHeight + jointHeight))
                                backgroundBrush = New ImageBrush(New CroppedBitmap(AppState.TargetBitmap, cropRect))
                                stoneCtx.DrawRectangle(backgroundBrush, Nothing, New Rect(0, 0, CShort(runWidth + jointExtra), rowHeight + jointHeight))

                                ' NGStone rows get a shadow band of rowOverlap height at the
                                ' bottom of the stone, fading downward. rowHeight 40 and
                                ' rowOverlap 6 place the band at y 33 to 39.
                                If AppState.MainWindow.ChB_DrawShad.IsChecked And InStr(definition.Name, "NGStone") > 0 Then
                                    stoneCtx.DrawRectangle(shadowBrush, Nothing, New Rect(0.0, rowHeight - 1 - rowOverlap, runWidth, rowOverlap))
                                End If
                            End If

                            ' A random window of the main image is laid over the tile at half
                            ' opacity.
                            If AppState.MainImage IsNot Nothing And AppState.MainWindow.TB_GH.Visibility = Visibility.Visible Then
                                cropRect = New Int32Rect(cropRandom.Next(AppState.MainImage.PixelWidth - runWidth - jointExtra), cropRandom.Next(CInt(AppState.MainImage.PixelHeight - rowHeight - jointHeight)), CShort(runWidth + jointExtra), CInt(rowHeight + jointHeight))
                                overlayBrush = New ImageBrush(New CroppedBitmap(AppState.MainImage, cropRect))
                                overlayBrush.Opacity = 0.5
                                stoneCtx.DrawRectangle(overlayBrush, Nothing, New Rect(0, 0, CShort(runWidth + jointExtra), rowHeight + jointHeight))
                            End If

                            AppState.RenderBuffer = New RenderTargetBitmap(CShort(runWidth + jointExtra), CInt(rowHeight + jointHeight), 96, 96, PixelFormats.Pbgra32)

                            ' Random height changes apply only to inner stones, so the start and
                            ' end stones keep the row height.
                            If Not (AppState.Runs.IsStartRun Or AppState.Runs.IsEndRun) Then
                                If AppState.MainWindow.ChB_HeightRandom.IsChecked Then
                                    currentTime = Now
                                    Randomize(currentTime.Millisecond)
                                    ' Next(1, 100) gives 1 to 99. The 15 values from 85 to 99 make
                                    ' the stone taller, the 15 values from 1 to 15 make it
                                    ' shorter, and the rest keep rowHeight. With Sld_HRandom 50
                                    ' and rowHeight 40 the factors are 1.06 and 0.94, giving 42
                                    ' and 38.
                                    heightRoll = CShort(heightRandom.Next(1, 100))

                                    ' NGStone stones are only ever shortened, by up to Sld_HRandom
                                    ' / 10 percent. Slider 50 with NextDouble 0.5 gives 40 × 0.975
                                    ' = 39.
                                    If InStr(definition.Name, "NGStone") > 0 Then
                                        currentHeight = CShort(rowHeight * (1 - AppState.MainWindow.Sld_HRandom.Value * (heightRandom.NextDouble() * 0.1) / 100))
                                    ElseIf heightRoll > 84 Then
                                        currentHeight = CShort(rowHeight * (1 + AppState.MainWindow.Sld_HRandom.Value * 0.12 / 100))
                                    ElseIf heightRoll < 16 Then
                                        currentHeight = CShort(rowHeight * (1 - AppState.MainWindow.Sld_HRandom.Value * 0.12 / 100))
                                    Else
                                        currentHeight = rowHeight
                                    End If
                                Else
                                    currentHeight = rowHeight
                                End If
                            Else
                                currentHeight = rowHeight
                            End If
                            ' Start and end stones ask ChooseStoneImage for its edge variant.
                            stoneImage = ChooseStoneImage(imageRow, stoneNumber, alternateIndex, AppState.Runs.IsStartRun Or AppState.Runs.IsEndRun, rowCount, stoneCount)

                            ' For tileable closures the start stone and the end stone share one
                            ' texture window, so the texture continues across the wrap-around. The
                            ' end stone receives the strip just left of the start stone's slice.
                            If AppState.Runs.Closure = Class_StructureRuns.WallClosure.MatchingEdge Or AppState.Runs.Closure = Class_StructureRuns.WallClosure.TileAble Then
                                If AppState.Runs.IsStartRun Then
                                    ' With runWidth 30 and EndRun 20: cropWidth = Round(52.5) =
                                    ' 52, the edge strip is Round(22.5) = 22 px from cropX, and
                                    ' the stone slice starts at cropX + Round(20.5) = cropX + 20
                                    ' with a width of 30. Math.Round rounds halves to even, so the
                                    ' two overlap by 2 px.
                                    cropWidth = Math.Round(runWidth + AppState.Runs.EndRun(jointWidth) + 2.5)
                                    cropX = CShort(cropRandom.Next(CInt(stoneImage.PixelWidth - cropWidth)))
                                    cropY = CShort(cropRandom.Next(stoneImage.PixelHeight - currentHeight))
                                    cropRect = New Int32Rect(cropX, cropY, CInt(Math.Round(AppState.Runs.EndRun(jointWidth) + 2.5)), currentHeight)
                                    edgeBrush = New ImageBrush(New CroppedBitmap(stoneImage, cropRect))
                                    cropRect = New Int32Rect(CInt(cropX + Math.Round(AppState.Runs.EndRun(jointWidth) + 0.5)), cropY, runWidth, currentHeight)
                                    stoneBrush = New ImageBrush(New CroppedBitmap(stoneImage, cropRect))
                                ElseIf AppState.Runs.IsEndRun Then
                                    ' The end stone reuses the edge strip stored by this row's
                                    ' start stone. edgeBrush is reset at the start of every row,
                                    ' so strips never carry over between rows.
                                    stoneBrush = edgeBrush
                                Else
                                    cropRect = New Int32Rect(cropRandom.Next(stoneImage.PixelWidth - runWidth - 1), cropRandom.Next(stoneImage.PixelHeight - currentHeight), runWidth + 1, currentHeight)
                                    stoneBrush = New ImageBrush(New CroppedBitmap(stoneImage, cropRect))
                                End If
                            Else
                                cropRect = New Int32Rect(cropRandom.Next(stoneImage.PixelWidth - runWidth - 1), cropRandom.Next(stoneImage.PixelHeight - currentHeight), runWidth + 1, currentHeight)
                                stoneBrush = New ImageBrush(New CroppedBitmap(stoneImage, cropRect))
                            End If

                            ' Same split rules as the SideFiller branch, but measured on
                            ' currentHeight, with start and end runs excluded. Here the pieces
                            ' also pass on the closure flags.
                            If AppState.MainWindow.ChB_DoubleRow.IsChecked And (currentHeight >= brickHeight * 1.2 And (choiceRandom.Next(1, 4) = 1 Or alternate)) And Not (lastWasSplit Or AppState.Runs.IsStartRun Or AppState.Runs.IsEndRun Or lastRowReached) Then
                                If runWidth = brickWidth And InStr(definition.Name, "RidgeEcke") = 0 Then
                                    If (Not AppState.MainWindow.ChB_EvenDist.IsChecked And choiceRandom.Next(1, 3) = 1) Or splitToggle Then
                                        stoneCtx = DrawWall((runWidth - jointWidth) / 2, CShort((currentHeight - jointHeight) / 2), edgeRadius, edgeDepth, stoneCtx, stoneBrush, contourWidth, AppState.Runs.IsStartRun, AppState.Runs.IsEndRun, definition.Name, offsetX, offsetY, AppState.LightAngle, closeRight, closeLeft, False, closeTop, closeBottom, False, 0, 0, False, False, False, False)
                                        stoneImage = ChooseStoneImage(imageRow, stoneNumber, alternateIndex, AppState.Runs.IsStartRun Or AppState.Runs.IsEndRun, rowCount, stoneCount)
                                        cropRect = New Int32Rect(cropRandom.Next(stoneImage.PixelWidth - runWidth - 1), cropRandom.Next(stoneImage.PixelHeight - currentHeight), CInt(runWidth / 2), CInt(currentHeight / 2))
                                        stoneBrush = New ImageBrush(New CroppedBitmap(stoneImage, cropRect))
                                        stoneCtx = DrawWall((runWidth - jointWidth) / 2, CShort((currentHeight - jointHeight) / 2), edgeRadius, edgeDepth, stoneCtx, stoneBrush, contourWidth, AppState.Runs.IsStartRun, AppState.Runs.IsEndRun, definition.Name, (runWidth - jointWidth) / 2 + jointWidth + offsetX, offsetY, AppState.LightAngle, closeRight, closeLeft, False, closeTop, closeBottom, False, 0, 0, False, False, False, False)
                                        stoneImage = ChooseStoneImage(imageRow, stoneNumber, alternateIndex, AppState.Runs.IsStartRun Or AppState.Runs.IsEndRun, rowCount, stoneCount)
                                        cropRect = New Int32Rect(cropRandom.Next(stoneImage.PixelWidth - runWidth - 1), cropRandom.Next(stoneImage.PixelHeight - currentHeight), runWidth, CInt(currentHeight / 2))
                                        stoneBrush = New ImageBrush(New CroppedBitmap(stoneImage, cropRect))
                                        stoneCtx = DrawWall(runWidth, CShort((currentHeight - jointHeight) / 2), edgeRadius, edgeDepth, stoneCtx, stoneBrush, contourWidth, AppState.Runs.IsStartRun, AppState.Runs.IsEndRun, definition.Name, offsetX, (currentHeight - jointHeight) / 2 + jointHeight + offsetY, AppState.LightAngle, closeRight, closeLeft, False, closeTop, closeBottom, False, 0, 0, False, False, False, False)
                                        If AppState.MainWindow.ChB_EvenDist.IsChecked = True Then splitToggle = Not splitToggle
                                    Else
                                        stoneCtx = DrawWall(runWidth, CShort((currentHeight - jointHeight) / 2), edgeRadius, edgeDepth, stoneCtx, stoneBrush, contourWidth, AppState.Runs.IsStartRun, AppState.Runs.IsEndRun, definition.Name, offsetX, offsetY, AppState.LightAngle, closeRight, closeLeft, False, closeTop, closeBottom, False, 0, 0, False, False, False, False)
                                        stoneImage = ChooseStoneImage(imageRow, stoneNumber, alternateIndex, AppState.Runs.IsStartRun Or AppState.Runs.IsEndRun, rowCount, stoneCount)
                                        cropRect = New Int32Rect(cropRandom.Next(stoneImage.PixelWidth - runWidth - 1), cropRandom.Next(stoneImage.PixelHeight - currentHeight), CInt(runWidth / 2), CInt(currentHeight / 2))
                                        stoneBrush = New ImageBrush(New CroppedBitmap(stoneImage, cropRect))
                                        stoneCtx = DrawWall((runWidth - jointWidth) / 2, CShort((currentHeight - jointHeight) / 2), edgeRadius, edgeDepth, stoneCtx, stoneBrush, contourWidth, AppState.Runs.IsStartRun, AppState.Runs.IsEndRun, definition.Name, offsetX, (currentHeight - jointHeight) / 2 + jointHeight + offsetY, AppState.LightAngle, closeRight, closeLeft, False, closeTop, closeBottom, False, 0, 0, False, False, False, False)
                                        stoneImage = ChooseStoneImage(imageRow, stoneNumber, alternateIndex, AppState.Runs.IsStartRun Or AppState.Runs.IsEndRun, rowCount, stoneCount)
                                        cropRect = New Int32Rect(cropRandom.Next(stoneImage.PixelWidth - runWidth - 1), cropRandom.Next(stoneImage.PixelHeight - currentHeight), CInt(runWidth / 2), CInt(currentHeight / 2))
                                        stoneBrush = New ImageBrush(New CroppedBitmap(stoneImage, cropRect))
                                        stoneCtx = DrawWall((runWidth - jointWidth) / 2, CShort((currentHeight - jointHeight) / 2), edgeRadius, edgeDepth, stoneCtx, stoneBrush, contourWidth, AppState.Runs.IsStartRun, AppState.Runs.IsEndRun, definition.Name, (runWidth - jointWidth) / 2 + jointWidth + offsetX, (currentHeight - jointHeight) / 2 + jointHeight + offsetY, AppState.LightAngle, closeRight, closeLeft, False, closeTop, closeBottom, False, 0, 0, False, False, False, False)
                                        If AppState.MainWindow.ChB_EvenDist.IsChecked = True Then splitToggle = Not splitToggle
                                    End If
                                Else
                                    stoneCtx = DrawWall(runWidth, CShort((currentHeight - jointHeight) / 2), edgeRadius, edgeDepth, stoneCtx, stoneBrush, contourWidth, AppState.Runs.IsStartRun, AppState.Runs.IsEndRun, definition.Name, offsetX, offsetY, AppState.LightAngle, closeRight, closeLeft, False, closeTop, closeBottom, False, 0, 0, False, False, False, False)
                                    stoneImage = ChooseStoneImage(imageRow, stoneNumber, alternateIndex, AppState.Runs.IsStartRun Or AppState.Runs.IsEndRun, rowCount, stoneCount)
                                    cropRect = New Int32Rect(cropRandom.Next(stoneImage.PixelWidth - runWidth - 1), cropRandom.Next(stoneImage.PixelHeight - currentHeight), runWidth + 1, CInt(currentHeight / 2))
                                    stoneBrush = New ImageBrush(New CroppedBitmap(stoneImage, cropRect))
                                    stoneCtx = DrawWall(runWidth, CShort((currentHeight - jointHeight) / 2), edgeRadius, edgeDepth, stoneCtx, stoneBrush, contourWidth, AppState.Runs.IsStartRun, AppState.Runs.IsEndRun, definition.Name, offsetX, (currentHeight - jointHeight) / 2 + jointHeight + offsetY, AppState.LightAngle, closeRight, closeLeft, False, closeTop, closeBottom, False, 0, 0, False, False, False, False)
                                End If
                                lastWasSplit = True
                            Else
                                ' An unsplit NGStone stone is drawn half a contour width shorter
                                ' and with every closure flag off. Its last argument is True,
                                ' unlike all the other stones.
                                If InStr(definition.Name, "NGStone") > 0 Then
                                    stoneCtx = DrawWall(runWidth, CShort(currentHeight - contourWidth / 2), edgeRadius, edgeDepth, stoneCtx, stoneBrush, contourWidth, AppState.Runs.IsStartRun, AppState.Runs.IsEndRun, definition.Name, offsetX, offsetY, AppState.LightAngle, False, False, False, False, False, False, 0, 0, False, False, False, True)
                                Else
                                    stoneCtx = DrawWall(runWidth, currentHeight, edgeRadius, edgeDepth, stoneCtx, stoneBrush, contourWidth, AppState.Runs.IsStartRun, AppState.Runs.IsEndRun, definition.Name, offsetX, offsetY, AppState.LightAngle, closeRight, closeLeft, False, closeTop, closeBottom, False, 0, 0, False, False, False, False)
                                End If
                                lastWasSplit = False
                            End If
                            stoneCtx.Close()
                            AppState.RenderBuffer.Render(visual)
                            Try
                                ' With a main image the whole tile, joint strips included,
                                ' replaces the target area, because the tile already carries the
                                ' cropped background and the overlay. jointExtra is worked out
                                ' again to match the tile width used when the buffer was created.
                                If AppState.MainImage IsNot Nothing Then
                                    If AppState.Runs.IsEndRun Then
                                        jointExtra = 0
                                    Else
                                        jointExtra = CShort(jointWidth)
                                    End If

                                    ReDim pixels(CInt(CShort(runWidth + jointExtra) * (rowHeight + jointHeight) * 4))
                                    AppState.RenderBuffer.CopyPixels(pixels, CShort(runWidth + jointExtra) * 4, 0)
                                    writeWidth = CShort(runWidth + jointExtra)
                                    If posY = wallHeight - rowHeight Then
                                        writeHeight = rowHeight
                                    Else
                                        writeHeight = CShort(rowHeight + jointHeight)
                                    End If
                                    AppState.TargetBitmap.WritePixels(New Int32Rect(CInt(posX), CInt(posY), writeWidth, writeHeight), pixels, CShort(runWidth + jointExtra) * 4, 0)
                                Else
                                    ' Without a main image only the stone rectangle is copied out,
                                    ' so the joint strips of the target keep whatever was there
                                    ' before.
                                    ReDim pixels(runWidth * rowHeight * 4)
                                    AppState.RenderBuffer.CopyPixels(New Int32Rect(0, 0, runWidth, rowHeight), pixels, runWidth * 4, 0)
                                    AppState.TargetBitmap.WritePixels(New Int32Rect(CInt(posX), CInt(posY), runWidth, rowHeight), pixels, runWidth * 4, 0)
                                End If
                            Catch ex As Exception
                                ' Failures are only written to the debug output. The stone is
                                ' skipped and the row continues.
                                Debug.WriteLine(ex.InnerException)
                            End Try
                        End If
                    End If

                    ' The next stone starts ActualRun(0) further right, pulled back by runOverlap
                    ' when the stone plus joint is wider than the overlap. If ActualRun returns 64
                    ' and runOverlap is 6, posX advances by 58.
                    posX = posX + AppState.Runs.ActualRun(0)
                    If runWidth + jointWidth > runOverlap Then posX = posX - runOverlap
                    If Not isEndRun Then runWidth = CShort(AppState.Runs.GetNextRun(jointWidth))
                Loop

                ' The next row's height is chosen only for ridge definitions with variation. It is
                ' either replayed from the stored list or picked and then fitted to the space left
                ' below the top edge.
                If AppState.MainWindow.ChB_HeightVar.IsChecked And InStr(definition.Name, "Ridge") > 0 Then
                    If variationIndex > AppState.DefaultVariations.Count - 1 Then
                        ' And binds tighter than Or. The loop therefore runs at least once, since
                        ' heightPicked starts False for each row, and repeats while the pick
                        ' equals the previous row's height unless that height is brickHeight.
                        ' After a 52 px row another 52 is drawn again, while 40 may follow 40.
                        Do While rowHeight = lastRowHeight And rowHeight <> brickHeight Or Not heightPicked
                            Select Case heightRandom.Next(1, 10)
                                Case 1
                                    rowHeight = CShort(0.6 * brickHeight)
                                Case 2
                                    rowHeight = CShort(0.8 * brickHeight)
                                Case 3
                                    rowHeight = brickHeight
                                Case 4
                                    rowHeight = brickHeight
                                Case 5
                                    rowHeight = brickHeight
                                Case 6
                                    rowHeight = CShort(1.1 * brickHeight)
                                Case 7
                                    rowHeight = CShort(1.2 * brickHeight + jointHeight)
                                Case 8
                                    rowHeight = CShort(1.25 * brickHeight + jointHeight)
                                Case 9
                                    rowHeight = CShort(1.3 * brickHeight + jointHeight)
                                Case 10
                                    rowHeight = CShort(1.35 * brickHeight + jointHeight)
                            End Select
                            heightPicked = True
                        Loop

                        ' If the next row would reach the top and is not the smallest size, it is
                        ' stretched to fill the remaining space, provided that space holds at
                        ' least a minimal row. With 40/4 and posY 50, 50 ≥ 28 gives rowHeight 46,
                        ' or 42 for closures other than Symetric and TileAble, which keep one more
                        ' joint at the top.
                        If posY - (rowHeight + jointHeight) <= 0 And (rowHeight > 0.6 * brickHeight Or lastRowReached) Then
                            If posY >= (0.6 * brickHeight) + jointHeight Then
                                rowHeight = CShort(posY - jointHeight)
                                If Not (AppState.Runs.Closure = Class_StructureRuns.WallClosure.Symetric Or AppState.Runs.Closure = Class_StructureRuns.WallClosure.TileAble) Then
                                    rowHeight = CShort(rowHeight - jointHeight)
                                End If
                                lastRowReached = True
                            End If
                        ElseIf posY - (rowHeight + jointHeight + (0.6 * brickHeight) + jointHeight) <= 0 Then
                            lastRowReached = True
                            If posY - (brickHeight + jointHeight) > (0.6 * brickHeight) + jointHeight Then
                                rowHeight = brickHeight
                            ElseIf posY - ((0.6 * brickHeight) + jointHeight) > (0.6 * brickHeight) + jointHeight Then
                                rowHeight = CShort(0.6 * brickHeight)
                            Else
                                rowHeight = CShort(posY - jointHeight)
                                If Not (AppState.Runs.Closure = Class_StructureRuns.WallClosure.Symetric Or AppState.Runs.Closure = Class_StructureRuns.WallClosure.TileAble) Then
                                    rowHeight = CShort(rowHeight - jointHeight)
                                End If
                            End If
                        End If
                        ' Every planned height is stored, including the fitted top rows, so a
                        ' replay reproduces the wall exactly.
                        AppState.DefaultVariations.Add(rowHeight)
                    Else
                        ' Replaying takes the stored height as it is, without the fitting above. A
                        ' list recorded for another wall height can therefore end differently at
                        ' the top.
                        rowHeight = CShort(AppState.DefaultVariations.Item(variationIndex))
                    End If
                    variationIndex = variationIndex + 1S
                    lastRowHeight = rowHeight
                Else
                    ' Without variation every row returns to brickHeight, including after a first
                    ' row that was replayed.
                    rowHeight = brickHeight
                End If
                ' The next row's top is posY minus the new row height and one joint, plus
                ' rowOverlap: 468 - (40 + 4 - 0) = 424. The loop ends once this value goes
                ' negative.
                posY = posY - (rowHeight + jointHeight - rowOverlap)
            Loop

        Else

            ' The radii are typed in unscaled units and multiplied by the scale slider. CDbl
            ' raises an exception on text it cannot convert, and that exception is not caught
            ' here.
            innerRadius = CDbl(AppState.MainWindow.TB_InnerRad.Text) * AppState.MainWindow.Sld_Scale.Value
            outerRadius = CDbl(AppState.MainWindow.TB_OuterRad.Text) * AppState.MainWindow.Sld_Scale.Value

            ' With outer shadows switched off the mortar mask stops at the outer radius. Otherwise
            ' it reaches one joint beyond it.
            If AppState.MainWindow.Chb_noOuterShad.IsChecked = True Then
                outerEdge = outerRadius
            Else
                outerEdge = outerRadius + jointWidth
            End If
            startAngle = CDbl(AppState.MainWindow.TB_StartAngle.Text)
            endAngle = CDbl(AppState.MainWindow.TB_EndAngle.Text)

            midRadius = innerRadius + (outerRadius - innerRadius) / 2

            arcAngle = endAngle - startAngle

            ' berechne maximale Höhe für Verblendung und Korrigiere ggf.
            angleByInner = (brickHeight + jointHeight / 1.5) * 180 / Math.PI / innerRadius
            ' These are the degrees that one stone plus its joint subtends on the inner circle and
            ' on the middle circle, found as arc length over radius. With brickHeight 40,
            ' jointHeight 6, innerRadius 200 and midRadius 250 they are (40 + 4)·57.3/200 ≈ 12.6°
            ' and 46·57.3/250 ≈ 10.5°. The larger one limits the count.
            angleByMid = (brickHeight + jointHeight) * 180 / Math.PI / midRadius

            ' Subtracting 0.5 before rounding makes this close to a floor: 180 / 12.6 ≈ 14.28 →
            ' 13.78 → 14 stones. A count of one or less shows a message box and returns without
            ' drawing anything.
            arcStoneCount = CShort(Math.Round(arcAngle / Math.Max(angleByInner, angleByMid) - 0.5))
            If arcStoneCount <= 1 Then
                MsgBox("Steine zu groß (Achse zu klein, Bogen zu schmal oder keine Mörtelfuge)", MsgBoxStyle.Exclamation, "Fehler")
                Return False
            End If
            ' An odd count is lowered by one, so 13 becomes 12 and the arch always holds an even
            ' number of steps.
            If arcStoneCount Mod 2 = 1 Then arcStoneCount = arcStoneCount - 1S

            stepAngle = arcAngle / arcStoneCount
            ' Arc length of one step on the inner circle: 180 / 14 ≈ 12.86° ≈ 0.2244 rad, times
            ' 200 ≈ 44.9 px.
            chord = stepAngle * Math.PI / 180 * innerRadius

            ' Auto height enlarges the stone to fill that step less two thirds of a joint. 44.9 -
            ' 4 = 40.9 > 40, so brickHeight becomes 41 for the rest of this call. It is never
            ' reduced.
            If AppState.MainWindow.Chb_AutoHeight.IsChecked = True Then
                If chord - jointHeight / 1.5 > brickHeight Then
                    brickHeight = CShort(Math.Round(chord - jointHeight / 1.5))
                End If
            End If

            ' Wedge stones get extra height at each end so that brickHeight plus twice the wedge
            ' equals the step's arc length less one joint, with 2% taken off on the outer face.
            ' With brickWidth 50 the outer face at 275 px gives (61.7·0.98 - 41)/2 - 3 ≈ 6.7 px
            ' per side.
            If AppState.MainWindow.Chb_Wedge.IsChecked = True Then
                chord = stepAngle * Math.PI / 180 * (midRadius + brickWidth / 2)
                wedgeOuter = (chord * 0.98 - brickHeight) / 2 - jointHeight / 2
                If wedgeOuter < 0 Then
                    wedgeOuter = 0
                End If
                chord = stepAngle * Math.PI / 180 * (midRadius - brickWidth / 2)
                ' The inner face at 225 px gives (50.5 - 41)/2 - 3 ≈ 1.7 px. Unlike wedgeOuter
                ' this value is not clamped, and it goes to DrawWall even when negative.
                wedgeInner = (chord - brickHeight) / 2 - jointHeight / 2
            Else
                wedgeOuter = 0
                wedgeInner = 0
            End If

            ' Square tile large enough for the stone's diagonal with a 20% margin, so the stone
            ' fits at any rotation: √(50² + (41 + 13.4)²) ≈ 73.9, × 1.2 → 89 px.
            tileSize = CInt(Math.Sqrt(brickWidth ^ 2 + (brickHeight + 2 * wedgeOuter) ^ 2) * 1.2)

            ' The arch type is read with CallByName from a property of the selected combo-box
            ' item, whose name comes from the string table. "Bogen" selects a circular arc between
            ' the typed angles, and the numbers 2 to 4 select the two-arc variants further down.
            If CallByName(AppState.MainWindow.CB_ArcType.SelectedItem, StringTable.GetString(10070), CallType.Get) = "Bogen" Then

                ' With Chb_DrawSide ticked the whole arc is handed to RenderTilePattern, and
                ' nothing else is drawn in this branch.
                If AppState.MainWindow.Chb_DrawSide.IsChecked = True Then
                    RenderTilePattern(CShort(innerRadius), CShort(outerRadius), startAngle, endAngle, stepAngle, arcAngle, brickWidth, brickHeight, wedgeOuter, wedgeInner, CShort(jointHeight), edgeRadius, contourWidth, definition, edgeDepth, 0, 0)
                Else
                    runWidth = brickWidth

                    ' A partial ring gets a mortar mask that runs a little past the first and last
                    ' stone centres. A ring within one step of a full circle is masked in two
                    ' passes instead, and endGap stops the stone loop before endAngle, where a
                    ' stone would overlap the first one.
                    If endAngle - startAngle < 360 - stepAngle Then
                        ' The mask is widened on each side by (brickHeight + jointWidth) / 1.6 /
                        ' outerEdge radians, so 44 / 1.6 / 270 ≈ 0.102 rad ≈ 5.8°.
                        startRad = startAngle * Math.PI / 180 - (brickHeight + jointWidth) / 1.6 / outerEdge
                        endRad = endAngle * Math.PI / 180 + (brickHeight + jointWidth) / 1.6 / outerEdge

                        'berechneter Startwinkel
                        startDeg = startRad / Math.PI * 180

                        'berechneter Endwinkel
                        endDeg = endRad / Math.PI * 180

                        endGap = 0
                        passCount = 1
                    Else
                        ' For a near-full circle the start and end angles of the mask come from
                        ' the fixed bounds set in each pass below, not from the typed angles.
                        passCount = 2
                        endGap = stepAngle
                    End If

                    ' The mask is drawn only when a main image is loaded. Without one, the stones
                    ' are placed directly on the existing target.
                    If AppState.MainImage IsNot Nothing Then
                        cropRect = New Int32Rect(0, 0, AppState.MainImage.PixelWidth, AppState.MainImage.PixelHeight)
                        overlayBrush = New ImageBrush(New CroppedBitmap(AppState.MainImage, cropRect))
                        ' Same relative Viewport as in the row path: one mirrored image-sized tile
                        ' at a time across the whole wall.
                        overlayBrush.Viewport = New Rect(0, 0, AppState.MainImage.PixelWidth / wallWidth, AppState.MainImage.PixelHeight / wallHeight)
                        overlayBrush.TileMode = TileMode.FlipXY
                        overlayBrush.Stretch = Stretch.None

                        AppState.RenderBuffer = New RenderTargetBitmap(wallWidth, wallHeight, 96, 96, PixelFormats.Pbgra32)

                        visual = New DrawingVisual
                        maskCtx = visual.RenderOpen()

                        For pass = 1 To passCount
                            ' A full ring is drawn as two half rings with fixed radian bounds,
                            ' because an ArcSegment whose end point equals its start point draws
                            ' nothing.
                            If passCount = 2 Then
                                If pass = 1 Then
                                    startRad = 0
                                    endRad = 3.1503192998497647
                                ElseIf pass = 2 Then
                                    startRad = Math.PI
                                    endRad = 6.291911953439557
                                End If
                                startDeg = startRad / Math.PI * 180
                                endDeg = endRad / Math.PI * 180
                            End If

                            figure = New PathFigure()

                            ' Each ring corner comes from y = r·sin(angle) and x = ±√(r² − y²),
                            ' with the sign taken from the quadrant (the left half for 90° < angle
                            ' < 270°). Adding tileSize/2 turns the tile-corner formula into the
                            ' wall centre, so with wallHeight 600, innerRadius 200 and a 0° start
                            ' the point is (wallWidth/2 + 200, 300).
                            offsetY = innerRadius * Math.Sin(startRad)
                            tileY = (wallHeight - tileSize) / 2 + offsetY + tileSize / 2
                            If startDeg > 90 And startDeg < 270 Then
                                tileX = (wallWidth - tileSize) / 2 - Math.Sqrt(innerRadius ^ 2 - offsetY ^ 2) + tileSize / 2
                            Else
                                tileX = (wallWidth - tileSize) / 2 + Math.Sqrt(innerRadius ^ 2 - offsetY ^ 2) + tileSize / 2
                            End If
                            figure.StartPoint = New Point(tileX, tileY)

                            offsetY = outerEdge * Math.Sin(startRad)
                            tileY = (wallHeight - tileSize) / 2 + offsetY + tileSize / 2
                            If startDeg > 90 And startDeg < 270 Then
                                tileX = (wallWidth - tileSize) / 2 - Math.Sqrt(outerEdge ^ 2 - offsetY ^ 2) + tileSize / 2
                            Else
                                tileX = (wallWidth - tileSize) / 2 + Math.Sqrt(outerEdge ^ 2 - offsetY ^ 2) + tileSize / 2
                            End If
                            segment = New LineSegment(New Point(tileX, tileY), False)
                            figure.Segments.Add(segment)

                            offsetY = outerEdge * Math.Sin(endRad)
                            tileY = (wallHeight - tileSize) / 2 + offsetY + tileSize / 2
                            If endDeg > 90 And endDeg < 270 Then
                                tileX = (wallWidth - tileSize) / 2 - Math.Sqrt(outerEdge ^ 2 - offsetY ^ 2) + tileSize / 2
                            Else
                                tileX = (wallWidth - tileSize) / 2 + Math.Sqrt(outerEdge ^ 2 - offsetY ^ 2) + tileSize / 2
                            End If
                            ' The outer edge sweeps clockwise, which on screen, with y pointing
                            ' down, follows increasing angles. The large-arc flag is set for spans
                            ' over 180°.
                            arc = New ArcSegment( _
                                New Point(tileX, tileY), New Size(outerEdge, outerEdge), endDeg - startDeg, endDeg - startDeg > 180, _
                                SweepDirection.Clockwise, False)
                            figure.Segments.Add(arc)

                            offsetY = innerRadius * Math.Sin(endRad)
                            tileY = (wallHeight - tileSize) / 2 + offsetY + tileSize / 2
                            If endDeg > 90 And endDeg < 270 Then
                                tileX = (wallWidth - tileSize) / 2 - Math.Sqrt(innerRadius ^ 2 - offsetY ^ 2) + tileSize / 2
                            Else
                                tileX = (wallWidth - tileSize) / 2 + Math.Sqrt(innerRadius ^ 2 - offsetY ^ 2) + tileSize / 2
                            End If
                            segment = New LineSegment(New Point(tileX, tileY), False)
                            figure.Segments.Add(segment)

                            offsetY = innerRadius * Math.Sin(startRad)
                            tileY = (wallHeight - tileSize) / 2 + offsetY + tileSize / 2
                            If startDeg > 90 And startDeg < 270 Then
                                tileX = (wallWidth - tileSize) / 2 - Math.Sqrt(innerRadius ^ 2 - offsetY ^ 2) + tileSize / 2
                            Else
                                tileX = (wallWidth - tileSize) / 2 + Math.Sqrt(innerRadius ^ 2 - offsetY ^ 2) + tileSize / 2
                            End If
                            ' The inner edge returns counterclockwise to the start point, closing
                            ' an annular sector.
                            arc = New ArcSegment( _
                                New Point(tileX, tileY), New Size(innerRadius, innerRadius), endDeg - startDeg, endDeg - startDeg > 180, _
                                SweepDirection.Counterclockwise, False)
                            figure.Segments.Add(arc)

                            figure.IsFilled = True
                            figure.IsClosed = True

                            geometry = New PathGeometry()
                            geometry.Figures.Add(figure)

                            ' Filled with the tiled main image and no pen, so only the mortar band
                            ' of the arch receives the image.
                            maskCtx.DrawGeometry(overlayBrush, Nothing, geometry)
                        Next
                        maskCtx.Close()
                        AppState.RenderBuffer.Render(visual)
                        ' The whole wall is copied back. Target pixels outside the band become
                        ' transparent, since the mask left them empty in the buffer.
                        ReDim pixels(wallWidth * wallHeight * 4)
                        AppState.RenderBuffer.CopyPixels(pixels, wallWidth * 4, 0)
                        AppState.TargetBitmap.WritePixels(New Int32Rect(0, 0, wallWidth, wallHeight), pixels, wallWidth * 4, 0)
                    End If

                    ' One transform is shared by all tiles. This works only because each tile is
                    ' rendered into the buffer before the angle is changed for the next stone.
                    rotation = New RotateTransform

                    angle = startAngle
                    stoneIndex = 0
                    ' Stone centres run from startAngle in steps of stepAngle up to endAngle -
                    ' endGap. The comparison uses whole degrees, so an accumulated 179.9999 still
                    ' counts as 180.
                    Do While Math.Round(angle) <= Math.Round(endAngle - endGap)
                        stoneIndex = stoneIndex + 1S
                        ' Even-numbered stones take their texture from Texture2Source when one is
                        ' loaded. The crop covers the stone plus both wedges.
                        If AppState.Texture2Source IsNot Nothing And stoneIndex Mod 2 = 0 Then
                            cropRect = New Int32Rect(cropRandom.Next(AppState.Texture2Source.PixelWidth - runWidth), cropRandom.Next(CInt(AppState.Texture2Source.PixelHeight - (brickHeight + 2 * wedgeOuter))), runWidth, CInt(brickHeight + 2 * wedgeOuter))
                            stoneBrush = New ImageBrush(New CroppedBitmap(AppState.Texture2Source, cropRect))
                        Else
                            cropRect = New Int32Rect(cropRandom.Next(AppState.TextureImage.PixelWidth - runWidth), cropRandom.Next(CInt(AppState.TextureImage.PixelHeight - (brickHeight + 2 * wedgeOuter))), runWidth, CInt(brickHeight + 2 * wedgeOuter))
                            stoneBrush = New ImageBrush(New CroppedBitmap(AppState.TextureImage, cropRect))
                        End If
                        stoneBrush.Stretch = Stretch.None

                        AppState.RenderBuffer = New RenderTargetBitmap(tileSize, tileSize, 96, 96, PixelFormats.Pbgra32)

                        ' Tile corner placed so the tile centre lies on midRadius at this angle. A
                        ' 600 × 600 wall, tileSize 89 and midRadius 250 at 0° give (505.5, 255.5).
                        offsetY = midRadius * Math.Sin(angle * Math.PI / 180)
                        tileY = (wallHeight - tileSize) / 2 + offsetY
                        If angle > 90 And angle < 270 Then
                            tileX = (wallWidth - tileSize) / 2 - Math.Sqrt(midRadius ^ 2 - offsetY ^ 2)
                        Else
                            tileX = (wallWidth - tileSize) / 2 + Math.Sqrt(midRadius ^ 2 - offsetY ^ 2)
                        End If

                        ' A tile that would start left of or above the bitmap stops the whole
                        ' render with a message box. Stones drawn so far stay in the target.
                        If tileX < 0 Or tileY < 0 Then
                            MsgBox("Steine zu groß (Achse zu klein, Bogen zu schmal oder keine Mörtelfuge)", MsgBoxStyle.Exclamation, "Fehler")
                            Return False
                        End If

                        visual = New DrawingVisual
                        tileCtx = visual.RenderOpen()
                        ' The tile starts from the target's current pixels, so the mortar mask and
                        ' neighbouring stones remain around the rotated stone.
                        cropRect = New Int32Rect(CInt(Math.Round(tileX)), CInt(Math.Round(tileY)), tileSize, tileSize)
                        backgroundBrush = New ImageBrush(New CroppedBitmap(AppState.TargetBitmap, cropRect))
                        tileCtx.DrawRectangle(backgroundBrush, Nothing, New Rect(0, 0, tileSize, tileSize))
                        ' Rotating by angle - 180 about the tile centre lays the stone's width
                        ' along the radius: at 0° the stone is turned half a turn, at 90° a
                        ' quarter turn back.
                        rotation.Angle = angle - 180
                        rotation.CenterX = tileSize / 2
                        rotation.CenterY = tileSize / 2
                        tileCtx.PushTransform(rotation)

                        ' One whole stone is drawn when the bond option is off, in stone mode, or
                        ' for odd stones. The two flags after the wedges mark the first stone when
                        ' startAngle is a multiple of 90°, and the last stone when the next step
                        ' would pass the end, both only for arcs under 360°.
                        If Not AppState.MainWindow.Chb_ArcBound.IsChecked Or stoneIndex Mod 2 = 1 Or AppState.MainWindow.RB_Stone.IsChecked Then
                            tileCtx = DrawWall(brickWidth, brickHeight, edgeRadius, edgeDepth, tileCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, (tileSize - brickWidth) / 2, (tileSize - brickHeight) / 2, angle - 135, CBool(AppState.MainWindow.Chb_noInnerShad.IsChecked), CBool(AppState.MainWindow.Chb_noOuterShad.IsChecked), False, False, False, False, wedgeInner, wedgeOuter, angle = startAngle And startAngle Mod 90 = 0 And endAngle - startAngle < 360, Math.Round(angle + stepAngle) > Math.Round(endAngle - endGap) And endAngle Mod 90 = 0 And endAngle - startAngle < 360, False, False)
                        Else
                            ' Otherwise the stone is split across its width into two pieces of
                            ' (brickWidth - jointHeight)/2 with jointHeight between them, so 50
                            ' and 6 give 22 + 6 + 22. This first piece keeps only the outer-shadow
                            ' flag, and its wedge runs from the midpoint value to wedgeOuter.
                            tileCtx = DrawWall((brickWidth - jointHeight) / 2, brickHeight, edgeRadius, edgeDepth, tileCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, (tileSize - brickWidth) / 2, (tileSize - brickHeight) / 2, angle - 135, False, CBool(AppState.MainWindow.Chb_noOuterShad.IsChecked), False, False, False, False, wedgeOuter - (wedgeOuter - wedgeInner) / 2, wedgeOuter, angle = startAngle And startAngle Mod 90 = 0 And endAngle - startAngle < 360, Math.Round(angle + stepAngle) > Math.Round(endAngle - endGap) And endAngle Mod 90 = 0 And endAngle - startAngle < 360, False, False)
                            If AppState.Texture2Source IsNot Nothing And stoneIndex Mod 2 = 0 Then
                                cropRect = New Int32Rect(cropRandom.Next(AppState.Texture2Source.PixelWidth - runWidth), cropRandom.Next(CInt(AppState.Texture2Source.PixelHeight - (brickHeight + 2 * wedgeOuter))), runWidth, CInt(brickHeight + 2 * wedgeOuter))
                                stoneBrush = New ImageBrush(New CroppedBitmap(AppState.Texture2Source, cropRect))
                            Else
                                cropRect = New Int32Rect(cropRandom.Next(AppState.TextureImage.PixelWidth - runWidth), cropRandom.Next(CInt(AppState.TextureImage.PixelHeight - (brickHeight + 2 * wedgeOuter))), runWidth, CInt(brickHeight + 2 * wedgeOuter))
                                stoneBrush = New ImageBrush(New CroppedBitmap(AppState.TextureImage, cropRect))
                            End If
                            stoneBrush.Stretch = Stretch.None
                            ' The second piece gets a fresh texture crop and is placed one joint
                            ' past the first. It keeps only the inner-shadow flag, and its wedge
                            ' runs from wedgeInner to the midpoint value.
                            tileCtx = DrawWall((brickWidth - jointHeight) / 2, brickHeight, edgeRadius, edgeDepth, tileCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, (tileSize - brickWidth) / 2 + (brickWidth - jointHeight) / 2 + jointHeight, (tileSize - brickHeight) / 2, angle - 135, CBool(AppState.MainWindow.Chb_noInnerShad.IsChecked), False, False, False, False, False, wedgeInner, wedgeOuter - (wedgeOuter - wedgeInner) / 2, angle = startAngle And startAngle Mod 90 = 0 And endAngle - startAngle < 360, Math.Round(angle + stepAngle) > Math.Round(endAngle - endGap) And endAngle Mod 90 = 0 And endAngle - startAngle < 360, False, False)
                        End If

                        tileCtx.Close()
                        AppState.RenderBuffer.Render(visual)
                        ReDim pixels(tileSize * tileSize * 4)
                        AppState.RenderBuffer.CopyPixels(pixels, tileSize * 4, 0)
                        ' The finished tile overwrites its whole square in the target, which is
                        ' why it had to start from the target's own pixels.
                        AppState.TargetBitmap.WritePixels(New Int32Rect(CInt(Math.Round(tileX)), CInt(Math.Round(tileY)), tileSize, tileSize), pixels, tileSize * 4, 0)

                        angle = angle + stepAngle
                    Loop

                    ' Arches up to 180° are cut down to the rectangle _ArcSegmentCalc.CalculateSize returns, and
                    ' the target is replaced by a new bitmap of that size.
                    If arcAngle <= 180 Then
                        trimRect = AppState._ArcSegmentCalc.CalculateSize(CShort(wallWidth), CShort(wallHeight), CShort(outerEdge - innerRadius), AppState.MainWindow.Sld_Scale.Value, -1, 0, 270, CShort(arcAngle))

                        visual = New DrawingVisual
                        cropCtx = visual.RenderOpen()
                        AppState.RenderBuffer = New RenderTargetBitmap(trimRect.Width, trimRect.Height, 96, 96, PixelFormats.Pbgra32)

                        ' The background must be cropped from the old target before
                        ' AppState.TargetBitmap is replaced below. A crop taken afterwards would
                        ' read the new, empty bitmap.
                        backgroundBrush = New ImageBrush(New CroppedBitmap(AppState.TargetBitmap, trimRect))

                        ' The image control is resized by the shared texture scale and pointed at
                        ' the new bitmap, so the window shows the trimmed result.
                        AppState.TargetBitmap = New WriteableBitmap(trimRect.Width, trimRect.Height, 96, 96, PixelFormats.Bgra32, Nothing)
                        AppState.MainWindow.Img_TargTex.Height = trimRect.Height * AppState._TexScale
                        AppState.MainWindow.Img_TargTex.Width = trimRect.Width * AppState._TexScale
                        AppState.MainWindow.Img_TargTex.Source = AppState.TargetBitmap

                        cropCtx.DrawRectangle(backgroundBrush, Nothing, New Rect(0, 0, trimRect.Width, trimRect.Height))
                        cropCtx.Close()
                        AppState.RenderBuffer.Render(visual)
                        ReDim pixels(trimRect.Width * trimRect.Height * 4)
                        AppState.RenderBuffer.CopyPixels(pixels, trimRect.Width * 4, 0)
                        AppState.TargetBitmap.WritePixels(New Int32Rect(0, 0, trimRect.Width, trimRect.Height), pixels, trimRect.Width * 4, 0)
                    End If
                End If

            ElseIf CallByName(AppState.MainWindow.CB_ArcType.SelectedItem, StringTable.GetString(10070), CallType.Get) > 1 And CallByName(AppState.MainWindow.CB_ArcType.SelectedItem, StringTable.GetString(10070), CallType.Get) < 5 Then
                ' Types 2 to 4 build two circular arcs whose centres lie on opposite sides of the
                ' wall's middle and which meet at an apex. A keystone fills the gap where they
                ' meet.
                foundationPoints = New List(Of Point)
                keystonePoints = New List(Of Point)

                startAngle = 180
                endAngle = 360
                ringWidth = CShort(outerRadius - innerRadius)
                ' Both halves are laid in a fixed 180° to 360° frame, and each type sets how far a
                ' half climbs and its radius relative to innerRadius. With innerRadius 200 the
                ' angles match the apex: type 2 gives atan(173.2/100) = 60°, type 3 (radius 152.4)
                ' atan(143.1/52.4) ≈ 69.9°, and type 4 (radius 266.7) atan(208.2/166.7) ≈ 51.3°.
                If CallByName(AppState.MainWindow.CB_ArcType.SelectedItem, StringTable.GetString(10070), CallType.Get) = 2 Then
                    arcAngle = 60
                    targetRadius = innerRadius
                    targetOuter = outerRadius
                ElseIf CallByName(AppState.MainWindow.CB_ArcType.SelectedItem, StringTable.GetString(10070), CallType.Get) = 3 Then
                    arcAngle = 69
                    targetRadius = innerRadius * 0.762
                    targetOuter = targetRadius + ringWidth
                ElseIf CallByName(AppState.MainWindow.CB_ArcType.SelectedItem, StringTable.GetString(10070), CallType.Get) = 4 Then
                    arcAngle = 51
                    targetRadius = innerRadius * 1.33333333333333
                    targetOuter = targetRadius + ringWidth
                Else
                    Return False
                End If
                ' The ring keeps its typed thickness whatever radius the type chooses, so
                ' midRadius follows targetRadius.
                midRadius = targetRadius + ringWidth / 2

                ' berechne maximale Höhe für Verblendung und Korrigiere ggf.
                angleByInner = (brickHeight + jointHeight / 1.5) * 180 / Math.PI / targetRadius
                angleByMid = (brickHeight + jointHeight) * 180 / Math.PI / midRadius
                arcStoneCount = CShort(Math.Round(arcAngle / Math.Max(angleByInner, angleByMid) - 0.5))
                If arcStoneCount <= 1 Then
                    MsgBox("Steine zu groß (Achse zu klein, Bogen zu schmal oder keine Mörtelfuge)", MsgBoxStyle.Exclamation, "Fehler")
                    Return False
                End If

                If arcStoneCount Mod 2 = 1 Then arcStoneCount = arcStoneCount - 1S
                stepAngle = arcAngle / arcStoneCount
                chord = stepAngle * Math.PI / 180 * targetRadius

                If AppState.MainWindow.Chb_AutoHeight.IsChecked = True Then
                    If chord - jointHeight / 1.5 > brickHeight Then
                        brickHeight = CShort(Math.Round(chord - jointHeight / 1.5))
                    End If
                End If

                If AppState.MainWindow.Chb_Wedge.IsChecked = True Then
                    chord = stepAngle * Math.PI / 180 * (midRadius + brickWidth / 2)
                    wedgeOuter = (chord * 0.98 - brickHeight) / 2 - jointHeight / 2
                    If wedgeOuter < 0 Then
                        wedgeOuter = 0
                    End If
                    chord = stepAngle * Math.PI / 180 * (midRadius - brickWidth / 2)
                    wedgeInner = (chord - brickHeight) / 2 - jointHeight / 2
                Else
                    wedgeOuter = 0
                    wedgeInner = 0
                End If

                tileSize = CInt(Math.Sqrt(brickWidth ^ 2 + (brickHeight + 2 * wedgeOuter) ^ 2) * 1.2)

                ' Half a joint expressed as an angle on the inner circle: 2 px at radius 200 is
                ' about 0.57°.
                jointAngle = jointHeight / 2 * 180 / Math.PI / targetRadius

                ' Springing points of the two arcs, innerRadius apart and centred on the wall, on
                ' a line tileSize plus half a brick and a joint above the bottom. Each half's
                ' circle centre lies on this line, targetRadius inward from its own springing
                ' point.
                arcStart = New Point(wallWidth / 2 - innerRadius / 2, wallHeight - (brickHeight / 2 + jointHeight) - tileSize)
                arcEnd = New Point(wallWidth / 2 + innerRadius / 2, wallHeight - (brickHeight / 2 + jointHeight) - tileSize)

                ' Foundation outline: below each springing point, out one ring width plus a joint
                ' to the pier's outer side, and up to the springing line. Index 3 is the outer
                ' apex one joint beyond targetOuter, and index 7 is the inner apex, which later
                ' anchors the keystone.
                foundationPoints.Add(New Point(arcStart.X, wallHeight - tileSize))
                foundationPoints.Add(New Point(arcStart.X - ringWidth - jointWidth, wallHeight - tileSize))
                foundationPoints.Add(New Point(arcStart.X - ringWidth - jointWidth, arcStart.Y))
                foundationPoints.Add(New Point(wallWidth / 2, arcStart.Y - Math.Sqrt((targetOuter + jointWidth) ^ 2 - (targetRadius - innerRadius / 2) ^ 2)))
                foundationPoints.Add(New Point(arcEnd.X + ringWidth + jointWidth, arcEnd.Y))
                foundationPoints.Add(New Point(arcEnd.X + ringWidth + jointWidth, wallHeight - tileSize))
                foundationPoints.Add(New Point(arcEnd.X, wallHeight - tileSize))
                foundationPoints.Add(New Point(wallWidth / 2, arcStart.Y - Math.Sqrt(targetRadius ^ 2 - (targetRadius - innerRadius / 2) ^ 2)))

                If AppState.MainWindow.Chb_DrawSide.IsChecked = True Then
                    ' Elevation angles of the inner and outer apex, measured over targetRadius -
                    ' innerRadius/2, which is 100 px in the type 2 example, where the inner apex
                    ' gives 60°. Both are handed to RenderTilePattern.
                    innerAngle = Math.Atan((arcStart.Y - foundationPoints.Item(7).Y) / (targetRadius - innerRadius / 2)) * 180 / Math.PI
                    outerAngle = Math.Atan((arcStart.Y - foundationPoints.Item(3).Y) / (targetRadius - innerRadius / 2)) * 180 / Math.PI

                    RenderTilePattern(CShort(targetRadius), CShort(targetOuter), startAngle, endAngle, stepAngle, arcAngle, brickWidth, brickHeight, wedgeOuter, wedgeInner, CShort(jointHeight), edgeRadius, contourWidth, definition, edgeDepth, innerAngle, outerAngle)
                Else
                    If AppState.MainImage IsNot Nothing Then
                        cropRect = New Int32Rect(0, 0, AppState.MainImage.PixelWidth, AppState.MainImage.PixelHeight)
                        overlayBrush = New ImageBrush(New CroppedBitmap(AppState.MainImage, cropRect))
                        overlayBrush.Viewport = New Rect(0, 0, AppState.MainImage.PixelWidth / wallWidth, AppState.MainImage.PixelHeight / wallHeight)
                        overlayBrush.TileMode = TileMode.FlipXY
                        overlayBrush.Stretch = Stretch.None

                        AppState.RenderBuffer = New RenderTargetBitmap(wallWidth, wallHeight, 96, 96, PixelFormats.Pbgra32)

                        visual = New DrawingVisual
                        foundationCtx = visual.RenderOpen()

                        ' Mortar mask: from arcStart down the left pier and up its outer side,
                        ' over the outer arcs to the right pier, then back over the inner arcs,
                        ' filled with the tiled main image.
                        figure = New PathFigure
                        figure.StartPoint = arcStart
                        segment = New LineSegment(foundationPoints.Item(0), False)
                        figure.Segments.Add(segment)

                        segment = New LineSegment(foundationPoints.Item(1), False)
                        figure.Segments.Add(segment)

                        segment = New LineSegment(foundationPoints.Item(2), False)
                        figure.Segments.Add(segment)

                        ' For a circular ArcSegment the rotation-angle argument has no effect.
                        ' What fixes the arc is its radius, its end point and the small-arc and
                        ' clockwise flags.
                        arc = New ArcSegment( _
                            foundationPoints.Item(3), New Size(targetOuter + jointWidth, targetOuter + jointWidth), 60, False, _
                            SweepDirection.Clockwise, False)
                        figure.Segments.Add(arc)

                        arc = New ArcSegment( _
                            foundationPoints.Item(4), New Size(targetOuter + jointWidth, targetOuter + jointWidth), 60, False, _
                            SweepDirection.Clockwise, False)
                        figure.Segments.Add(arc)

                        segment = New LineSegment(foundationPoints.Item(5), False)
                        figure.Segments.Add(segment)

                        segment = New LineSegment(foundationPoints.Item(6), False)
                        figure.Segments.Add(segment)

                        segment = New LineSegment(arcEnd, False)
                        figure.Segments.Add(segment)

                        ' The inner arcs are traced counterclockwise from arcEnd through the inner
                        ' apex back to arcStart, which closes the foundation shape around the
                        ' opening.
                        arc = New ArcSegment( _
                            foundationPoints.Item(7), New Size(targetRadius, targetRadius), -60, False, _
                            SweepDirection.Counterclockwise, False)
                        figure.Segments.Add(arc)

                        arc = New ArcSegment( _
                            arcStart, New Size(targetRadius, targetRadius), -60, False, _
                            SweepDirection.Counterclockwise, False)
                        figure.Segments.Add(arc)

                        figure.IsFilled = True
                        figure.IsClosed = True

                        geometry = New PathGeometry()
                        geometry.Figures.Add(figure)

                        foundationCtx.DrawGeometry(overlayBrush, Nothing, geometry)

                        foundationCtx.Close()
                        AppState.RenderBuffer.Render(visual)
                        ReDim pixels(wallWidth * wallHeight * 4)
                        AppState.RenderBuffer.CopyPixels(pixels, wallWidth * 4, 0)
                        AppState.TargetBitmap.WritePixels(New Int32Rect(0, 0, wallWidth, wallHeight), pixels, wallWidth * 4, 0)
                    End If

                    runWidth = brickWidth
                    rotation = New RotateTransform

                    ' Left half: stone centres go from 180° upward in steps of stepAngle while the
                    ' rounded angle stays below 180 + arcAngle. The right half mirrors this from
                    ' 360° downward.
                    angle = 180
                    stoneIndex = 0
                    Do While Math.Round(angle) < Math.Round(180 + arcAngle)
                        stoneIndex = stoneIndex + 1S
                        If AppState.Texture2Source IsNot Nothing And stoneIndex Mod 2 = 0 Then
                            cropRect = New Int32Rect(cropRandom.Next(AppState.Texture2Source.PixelWidth - runWidth), cropRandom.Next(CInt(AppState.Texture2Source.PixelHeight - (brickHeight + 2 * wedgeOuter))), runWidth, CInt(brickHeight + 2 * wedgeOuter))
                            stoneBrush = New ImageBrush(New CroppedBitmap(AppState.Texture2Source, cropRect))
                        Else
                            cropRect = New Int32Rect(cropRandom.Next(AppState.TextureImage.PixelWidth - runWidth), cropRandom.Next(CInt(AppState.TextureImage.PixelHeight - (brickHeight + 2 * wedgeOuter))), runWidth, CInt(brickHeight + 2 * wedgeOuter))
                            stoneBrush = New ImageBrush(New CroppedBitmap(AppState.TextureImage, cropRect))
                        End If
                        stoneBrush.Stretch = Stretch.None

                        AppState.RenderBuffer = New RenderTargetBitmap(tileSize, tileSize, 96, 96, PixelFormats.Pbgra32)

                        offsetY = midRadius * Math.Sin(angle * Math.PI / 180)
                        ' Tile corner whose centre lies on midRadius around this half's own
                        ' circle, r·sin(angle) from the springing line. At 180° the centre lies
                        ' exactly on that line.
                        tileY = (wallHeight - tileSize) + offsetY - tileSize / 2 - brickHeight / 2 - jointHeight
                        If angle > 90 And angle < 270 Then
                            ' The left half's angles lie between 90° and 270°, so the minus branch
                            ' is used. x is measured from the left circle's centre, which sits
                            ' targetRadius to the right of arcStart.
                            tileX = wallWidth / 2 + innerRadius / 2 + (targetRadius - innerRadius) - Math.Sqrt(midRadius ^ 2 - offsetY ^ 2) - tileSize / 2
                        Else
                            tileX = wallWidth / 2 - innerRadius / 2 - (targetRadius - innerRadius) + Math.Sqrt(midRadius ^ 2 - offsetY ^ 2) - tileSize / 2
                        End If

                        visual = New DrawingVisual
                        leftCtx = visual.RenderOpen()

                        ' Same bounds check as for the circular arc. Stones already written stay
                        ' in the target when it fails.
                        If tileX < 0 Or tileY < 0 Then
                            MsgBox("Steine zu groß (Achse zu klein, Bogen zu schmal oder keine Mörtelfuge)", MsgBoxStyle.Exclamation, "Fehler")
                            Return False
                        End If

                        cropRect = New Int32Rect(CInt(Math.Round(tileX)), CInt(Math.Round(tileY)), tileSize, tileSize)
                        backgroundBrush = New ImageBrush(New CroppedBitmap(AppState.TargetBitmap, cropRect))
                        leftCtx.DrawRectangle(backgroundBrush, Nothing, New Rect(0, 0, tileSize, tileSize))
                        rotation.Angle = angle - 180
                        rotation.CenterX = tileSize / 2
                        rotation.CenterY = tileSize / 2
                        leftCtx.PushTransform(rotation)

                        If Not AppState.MainWindow.Chb_ArcBound.IsChecked Or stoneIndex Mod 2 = 1 Or AppState.MainWindow.RB_Stone.IsChecked Then
                            ' Here startAngle is 180, endAngle is 360 and endGap keeps its default
                            ' of 0. The first-stone flag is set only for the 180° springer, and
                            ' the last-stone flag only for the 360° springer of the right half.
                            leftCtx = DrawWall(brickWidth, brickHeight, edgeRadius, edgeDepth, leftCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, (tileSize - brickWidth) / 2, (tileSize - brickHeight) / 2, angle - 135, CBool(AppState.MainWindow.Chb_noInnerShad.IsChecked), CBool(AppState.MainWindow.Chb_noOuterShad.IsChecked), False, False, False, False, wedgeInner, wedgeOuter, angle = startAngle And startAngle Mod 90 = 0 And endAngle - startAngle < 360, Math.Round(angle + stepAngle) > Math.Round(endAngle - endGap) And endAngle Mod 90 = 0 And endAngle - startAngle < 360, False, False)
                        Else
                            leftCtx = DrawWall((brickWidth - jointHeight) / 2, brickHeight, edgeRadius, edgeDepth, leftCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, (tileSize - brickWidth) / 2, (tileSize - brickHeight) / 2, angle - 135, False, CBool(AppState.MainWindow.Chb_noOuterShad.IsChecked), False, False, False, False, wedgeOuter - (wedgeOuter - wedgeInner) / 2, wedgeOuter, angle = startAngle And startAngle Mod 90 = 0 And endAngle - startAngle < 360, Math.Round(angle + stepAngle) > Math.Round(endAngle - endGap) And endAngle Mod 90 = 0 And endAngle - startAngle < 360, False, False)
                            If AppState.Texture2Source IsNot Nothing And stoneIndex Mod 2 = 0 Then
                                cropRect = New Int32Rect(cropRandom.Next(AppState.Texture2Source.PixelWidth - runWidth), cropRandom.Next(CInt(AppState.Texture2Source.PixelHeight - (brickHeight + 2 * wedgeOuter))), runWidth, CInt(brickHeight + 2 * wedgeOuter))
                                stoneBrush = New ImageBrush(New CroppedBitmap(AppState.Texture2Source, cropRect))
                            Else
                                cropRect = New Int32Rect(cropRandom.Next(AppState.TextureImage.PixelWidth - runWidth), cropRandom.Next(CInt(AppState.TextureImage.PixelHeight - (brickHeight + 2 * wedgeOuter))), runWidth, CInt(brickHeight + 2 * wedgeOuter))
                                stoneBrush = New ImageBrush(New CroppedBitmap(AppState.TextureImage, cropRect))
                            End If
                            stoneBrush.Stretch = Stretch.None
                            leftCtx = DrawWall((brickWidth - jointHeight) / 2, brickHeight, edgeRadius, edgeDepth, leftCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, (tileSize - brickWidth) / 2 + (brickWidth - jointHeight) / 2 + jointHeight, (tileSize - brickHeight) / 2, angle - 135, CBool(AppState.MainWindow.Chb_noInnerShad.IsChecked), False, False, False, False, False, wedgeInner, wedgeOuter - (wedgeOuter - wedgeInner) / 2, angle = startAngle And startAngle Mod 90 = 0 And endAngle - startAngle < 360, Math.Round(angle + stepAngle) > Math.Round(endAngle - endGap) And endAngle Mod 90 = 0 And endAngle - startAngle < 360, False, False)
                        End If

                        leftCtx.Close()
                        AppState.RenderBuffer.Render(visual)
                        ReDim pixels(tileSize * tileSize * 4)
                        AppState.RenderBuffer.CopyPixels(pixels, tileSize * 4, 0)
                        AppState.TargetBitmap.WritePixels(New Int32Rect(CInt(Math.Round(tileX)), CInt(Math.Round(tileY)), tileSize, tileSize), pixels, tileSize * 4, 0)

                        angle = angle + stepAngle
                    Loop

                    ' The loop leaves angle one step past the last left stone. Stepping back half
                    ' a step less jointAngle gives the direction of the keystone's left face, half
                    ' a step plus jointAngle beyond the last stone's centre.
                    angle = angle - (stepAngle / 2 - jointAngle)

                    ' Keystone corner 0 lies on the inner face of the ring (midRadius -
                    ' brickWidth/2). Unlike the tile formulas there is no tileSize/2 term, because
                    ' this is a point rather than a tile corner.
                    offsetY = (midRadius - brickWidth / 2) * Math.Sin(angle * Math.PI / 180)
                    tileY = (wallHeight - tileSize) + offsetY - brickHeight / 2 - jointHeight
                    If angle > 90 And angle < 270 Then
                        tileX = wallWidth / 2 + innerRadius / 2 + (targetRadius - innerRadius) - Math.Sqrt((midRadius - brickWidth / 2) ^ 2 - offsetY ^ 2)
                    Else
                        tileX = wallWidth / 2 - innerRadius / 2 - (targetRadius - innerRadius) + Math.Sqrt((midRadius - brickWidth / 2) ^ 2 - offsetY ^ 2)
                    End If
                    keystonePoints.Add(New Point(tileX, tileY))

                    ' Corner 1 lies on the outer face, taken half a jointAngle lower so the side
                    ' leans with the neighbouring joint.
                    offsetY = (midRadius + brickWidth / 2) * Math.Sin((angle - jointAngle / 2) * Math.PI / 180)
                    tileY = (wallHeight - tileSize) + offsetY - brickHeight / 2 - jointHeight
                    If angle > 90 And angle < 270 Then
                        tileX = wallWidth / 2 + innerRadius / 2 + (targetRadius - innerRadius) - Math.Sqrt((midRadius + brickWidth / 2) ^ 2 - offsetY ^ 2)
                    Else
                        tileX = wallWidth / 2 - innerRadius / 2 - (targetRadius - innerRadius) + Math.Sqrt((midRadius + brickWidth / 2) ^ 2 - offsetY ^ 2)
                    End If
                    keystonePoints.Add(New Point(tileX, tileY))

                    ' Right half, from 360° downward, using the right circle whose centre sits
                    ' targetRadius to the left of arcEnd. The else branch applies because these
                    ' angles are not between 90° and 270°.
                    angle = 360
                    stoneIndex = 0
                    Do While Math.Round(angle) > Math.Round(360 - arcAngle)
                        stoneIndex = stoneIndex + 1S
                        If AppState.Texture2Source IsNot Nothing And stoneIndex Mod 2 = 0 Then
                            cropRect = New Int32Rect(cropRandom.Next(AppState.Texture2Source.PixelWidth - runWidth), cropRandom.Next(CInt(AppState.Texture2Source.PixelHeight - (brickHeight + 2 * wedgeOuter))), runWidth, CInt(brickHeight + 2 * wedgeOuter))
                            stoneBrush = New ImageBrush(New CroppedBitmap(AppState.Texture2Source, cropRect))
                        Else
                            cropRect = New Int32Rect(cropRandom.Next(AppState.TextureImage.PixelWidth - runWidth), cropRandom.Next(CInt(AppState.TextureImage.PixelHeight - (brickHeight + 2 * wedgeOuter))), runWidth, CInt(brickHeight + 2 * wedgeOuter))
                            stoneBrush = New ImageBrush(New CroppedBitmap(AppState.TextureImage, cropRect))
                        End If
                        stoneBrush.Stretch = Stretch.None

                        AppState.RenderBuffer = New RenderTargetBitmap(tileSize, tileSize, 96, 96, PixelFormats.Pbgra32)

                        offsetY = midRadius * Math.Sin(angle * Math.PI / 180)
                        tileY = (wallHeight - tileSize) + offsetY - tileSize / 2 - brickHeight / 2 - jointHeight
                        If angle > 90 And angle < 270 Then
                            tileX = wallWidth / 2 + innerRadius / 2 + (targetRadius - innerRadius) - Math.Sqrt(midRadius ^ 2 - offsetY ^ 2) - tileSize / 2
                        Else
                            tileX = wallWidth / 2 - innerRadius / 2 - (targetRadius - innerRadius) + Math.Sqrt(midRadius ^ 2 - offsetY ^ 2) - tileSize / 2
                        End If

                        visual = New DrawingVisual
                        rightCtx = visual.RenderOpen()
                        cropRect = New Int32Rect(CInt(Math.Round(tileX)), CInt(Math.Round(tileY)), tileSize, tileSize)
                        backgroundBrush = New ImageBrush(New CroppedBitmap(AppState.TargetBitmap, cropRect))
                        rightCtx.DrawRectangle(backgroundBrush, Nothing, New Rect(0, 0, tileSize, tileSize))
                        rotation.Angle = angle - 180
                        rotation.CenterX = tileSize / 2
                        rotation.CenterY = tileSize / 2
                        rightCtx.PushTransform(rotation)

                        If Not AppState.MainWindow.Chb_ArcBound.IsChecked Or stoneIndex Mod 2 = 1 Or AppState.MainWindow.RB_Stone.IsChecked Then
                            rightCtx = DrawWall(brickWidth, brickHeight, edgeRadius, edgeDepth, rightCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, (tileSize - brickWidth) / 2, (tileSize - brickHeight) / 2, angle - 135, CBool(AppState.MainWindow.Chb_noInnerShad.IsChecked), CBool(AppState.MainWindow.Chb_noOuterShad.IsChecked), False, False, False, False, wedgeInner, wedgeOuter, angle = startAngle And startAngle Mod 90 = 0 And endAngle - startAngle < 360, Math.Round(angle + stepAngle) > Math.Round(endAngle - endGap) And endAngle Mod 90 = 0 And endAngle - startAngle < 360, False, False)
                        Else
                            rightCtx = DrawWall((brickWidth - jointHeight) / 2, brickHeight, edgeRadius, edgeDepth, rightCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, (tileSize - brickWidth) / 2, (tileSize - brickHeight) / 2, angle - 135, False, CBool(AppState.MainWindow.Chb_noOuterShad.IsChecked), False, False, False, False, wedgeOuter - (wedgeOuter - wedgeInner) / 2, wedgeOuter, angle = startAngle And startAngle Mod 90 = 0 And endAngle - startAngle < 360, Math.Round(angle + stepAngle) > Math.Round(endAngle - endGap) And endAngle Mod 90 = 0 And endAngle - startAngle < 360, False, False)
                            If AppState.Texture2Source IsNot Nothing And stoneIndex Mod 2 = 0 Then
                                cropRect = New Int32Rect(cropRandom.Next(AppState.Texture2Source.PixelWidth - runWidth), cropRandom.Next(CInt(AppState.Texture2Source.PixelHeight - (brickHeight + 2 * wedgeOuter))), runWidth, CInt(brickHeight + 2 * wedgeOuter))
                                stoneBrush = New ImageBrush(New CroppedBitmap(AppState.Texture2Source, cropRect))
                            Else
                                cropRect = New Int32Rect(cropRandom.Next(AppState.TextureImage.PixelWidth - runWidth), cropRandom.Next(CInt(AppState.TextureImage.PixelHeight - (brickHeight + 2 * wedgeOuter))), runWidth, CInt(brickHeight + 2 * wedgeOuter))
                                stoneBrush = New ImageBrush(New CroppedBitmap(AppState.TextureImage, cropRect))
                            End If
                            stoneBrush.Stretch = Stretch.None
                            rightCtx = DrawWall((brickWidth - jointHeight) / 2, brickHeight, edgeRadius, edgeDepth, rightCtx, stoneBrush, contourWidth, extendDown, isEndRun, definition.Name, (tileSize - brickWidth) / 2 + (brickWidth - jointHeight) / 2 + jointHeight, (tileSize - brickHeight) / 2, angle - 135, CBool(AppState.MainWindow.Chb_noInnerShad.IsChecked), False, False, False, False, False, wedgeInner, wedgeOuter - (wedgeOuter - wedgeInner) / 2, angle = startAngle And startAngle Mod 90 = 0 And endAngle - startAngle < 360, Math.Round(angle + stepAngle) > Math.Round(endAngle - endGap) And endAngle Mod 90 = 0 And endAngle - startAngle < 360, False, False)
                        End If

                        rightCtx.Close()
                        AppState.RenderBuffer.Render(visual)
                        ReDim pixels(tileSize * tileSize * 4)
                        AppState.RenderBuffer.CopyPixels(pixels, tileSize * 4, 0)
                        AppState.TargetBitmap.WritePixels(New Int32Rect(CInt(Math.Round(tileX)), CInt(Math.Round(tileY)), tileSize, tileSize), pixels, tileSize * 4, 0)

                        ' Stepping down leaves angle one step below the last right stone,
                        ' mirroring the left loop.
                        angle = angle - stepAngle
                    Loop

                    ' Slider value handed to CreateContourPenFromPoints for every keystone edge.
                    illumination = CShort(AppState.MainWindow.Sld_Ilum.Value)

                    ' Corner 2 sits above the inner apex by d / sin(arcAngle), written here as
                    ' √((d·tan(90° − arcAngle))² + d²), where d is half the ring's spare width
                    ' plus brickWidth. A ring of 60 with brickWidth 50 gives d = 55, which is
                    ' about 63.5 px at 60°.
                    keyOffset = Math.Sqrt((((targetOuter - targetRadius - brickWidth) / 2 + brickWidth) * Math.Tan((90 - arcAngle) * Math.PI / 180)) ^ 2 + ((targetOuter - targetRadius - brickWidth) / 2 + brickWidth) ^ 2)
                    keystonePoints.Add(New Point(foundationPoints.Item(7).X, foundationPoints.Item(7).Y - keyOffset))

                    ' Mirrors the left side: half a step less jointAngle back toward the last
                    ' right stone gives the keystone's right face.
                    angle = angle + (stepAngle / 2 - jointAngle)

                    ' Corner 3 lies on the outer face, taken half a jointAngle higher to mirror
                    ' corner 1.
                    offsetY = (midRadius + brickWidth / 2) * Math.Sin((angle + jointAngle / 2) * Math.PI / 180)
                    tileY = (wallHeight - tileSize) + offsetY - brickHeight / 2 - jointHeight
                    If angle > 90 And angle < 270 Then
                        tileX = wallWidth / 2 + innerRadius / 2 + (targetRadius - innerRadius) - Math.Sqrt((midRadius + brickWidth / 2) ^ 2 - offsetY ^ 2)
                    Else
                        tileX = wallWidth / 2 - innerRadius / 2 - (targetRadius - innerRadius) + Math.Sqrt((midRadius + brickWidth / 2) ^ 2 - offsetY ^ 2)
                    End If
                    keystonePoints.Add(New Point(tileX, tileY))

                    ' Corner 4 lies on the inner face, mirroring corner 0.
                    offsetY = (midRadius - brickWidth / 2) * Math.Sin(angle * Math.PI / 180)
                    tileY = (wallHeight - tileSize) + offsetY - brickHeight / 2 - jointHeight
                    If angle > 90 And angle < 270 Then
                        tileX = wallWidth / 2 + innerRadius / 2 + (targetRadius - innerRadius) - Math.Sqrt((midRadius - brickWidth / 2) ^ 2 - offsetY ^ 2)
                    Else
                        tileX = wallWidth / 2 - innerRadius / 2 - (targetRadius - innerRadius) + Math.Sqrt((midRadius - brickWidth / 2) ^ 2 - offsetY ^ 2)
                    End If
                    keystonePoints.Add(New Point(tileX, tileY))

                    ' Corner 5 uses the same formula with d = (ring - brickWidth)/2. That is 5 px
                    ' in the example, about 5.8 px at 60°, just above the inner apex.
                    keyOffset = Math.Sqrt(((midRadius - targetRadius - brickWidth / 2) * Math.Tan((90 - arcAngle) * Math.PI / 180)) ^ 2 + (midRadius - targetRadius - brickWidth / 2) ^ 2)
                    keystonePoints.Add(New Point(foundationPoints.Item(7).X, foundationPoints.Item(7).Y - keyOffset))

                    ' The keystone texture comes from Texture3Source when it is loaded, otherwise
                    ' from the main stone texture. The crop has the polygon's bounding size
                    ' (corner 3 minus corner 1 wide, corner 0 minus corner 2 high) at a random
                    ' offset.
                    If AppState.Texture3Source Is Nothing Then
                        cropRect = New Int32Rect(cropRandom.Next(CInt(AppState.TextureImage.PixelWidth - (keystonePoints.Item(3).X - keystonePoints.Item(1).X))), _
                                                 cropRandom.Next(CInt(AppState.TextureImage.PixelHeight - (keystonePoints.Item(0).Y - keystonePoints.Item(2).Y))), _
                                                 CInt(keystonePoints.Item(3).X - keystonePoints.Item(1).X), CInt(keystonePoints.Item(0).Y - keystonePoints.Item(2).Y))
                        stoneBrush = New ImageBrush(New CroppedBitmap(AppState.TextureImage, cropRect))
                    Else
                        cropRect = New Int32Rect(cropRandom.Next(CInt(AppState.Texture3Source.PixelWidth - (keystonePoints.Item(3).X - keystonePoints.Item(1).X))), _
                                                 cropRandom.Next(CInt(AppState.Texture3Source.PixelHeight - (keystonePoints.Item(0).Y - keystonePoints.Item(2).Y))), _
                                                 CInt(keystonePoints.Item(3).X - keystonePoints.Item(1).X), CInt(keystonePoints.Item(0).Y - keystonePoints.Item(2).Y))
                        stoneBrush = New ImageBrush(New CroppedBitmap(AppState.Texture3Source, cropRect))
                    End If

                    visual = New DrawingVisual
                    ' The keystone is composed on a full-size buffer: a copy of the whole target
                    ' as background, the polygon filled with the crop, then one contour line per
                    ' edge.
                    AppState.RenderBuffer = New RenderTargetBitmap(AppState.TargetBitmap.PixelWidth, AppState.TargetBitmap.PixelHeight, 96, 96, PixelFormats.Pbgra32)
                    keyCtx = visual.RenderOpen()
                    cropRect = New Int32Rect(0, 0, AppState.TargetBitmap.PixelWidth, AppState.TargetBitmap.PixelHeight)
                    backgroundBrush = New ImageBrush(New CroppedBitmap(AppState.TargetBitmap, cropRect))
                    keyCtx.DrawRectangle(backgroundBrush, Nothing, New Rect(0, 0, AppState.TargetBitmap.PixelWidth, AppState.TargetBitmap.PixelHeight))

                    figure = New PathFigure
                    figure.StartPoint = keystonePoints.Item(0)
                    segment = New LineSegment(keystonePoints.Item(1), False)
                    figure.Segments.Add(segment)
                    segment = New LineSegment(keystonePoints.Item(2), False)
                    figure.Segments.Add(segment)
                    segment = New LineSegment(keystonePoints.Item(3), False)
                    figure.Segments.Add(segment)
                    segment = New LineSegment(keystonePoints.Item(4), False)
                    figure.Segments.Add(segment)
                    segment = New LineSegment(keystonePoints.Item(5), False)
                    figure.Segments.Add(segment)

                    figure.IsFilled = True
                    figure.IsClosed = True

                    geometry = New PathGeometry()
                    geometry.Figures.Add(figure)
                    keyCtx.DrawGeometry(stoneBrush, Nothing, geometry)

                    ' Edges 5–0 and 4–5 are drawn only when inner shadows are enabled, and edges
                    ' 1–2 and 2–3 only with outer shadows, while the side faces 0–1 and 3–4 are
                    ' always outlined. A Light contour is moved by fractions of contourWidth, and
                    ' the other kind runs exactly along the edge.
                    If Not AppState.MainWindow.Chb_noInnerShad.IsChecked Then
                        contour = CreateContourPenFromPoints(keystonePoints(5), keystonePoints(0), illumination, contourWidth, False)

                        If contour.Contour = Class_ContourPen.ContourType.Light Then
                            lineStart = New Point(keystonePoints(5).X, keystonePoints(5).Y - contourWidth / 2)
                            lineEnd = New Point(keystonePoints(0).X, keystonePoints(0).Y - contourWidth / 2)
                        Else
                            lineStart = keystonePoints.Item(5)
                            lineEnd = keystonePoints.Item(0)
                        End If

                        figure = New PathFigure
                        figure.StartPoint = lineStart
                        segment = New LineSegment(lineEnd, True)
                        figure.Segments.Add(segment)
                        geometry = New PathGeometry()
                        geometry.Figures.Add(figure)
                        keyCtx.DrawGeometry(Nothing, contour.CPen, geometry)
                    End If

                    ' Left side face 0–1. A light line is shifted right and up by about half a
                    ' contour width.
                    contour = CreateContourPenFromPoints(keystonePoints(0), keystonePoints(1), illumination, contourWidth, False)

                    If contour.Contour = Class_ContourPen.ContourType.Light Then
                        lineStart = New Point(keystonePoints.Item(0).X + contourWidth / 1.9, keystonePoints.Item(0).Y - contourWidth / 2)
                        lineEnd = New Point(keystonePoints.Item(1).X + contourWidth / 1.5, keystonePoints.Item(1).Y)
                    Else
                        lineStart = keystonePoints.Item(0)
                        lineEnd = keystonePoints.Item(1)
                    End If

                    figure = New PathFigure
                    figure.StartPoint = lineStart
                    segment = New LineSegment(lineEnd, True)
                    figure.Segments.Add(segment)
                    geometry = New PathGeometry()
                    geometry.Figures.Add(figure)
                    keyCtx.DrawGeometry(Nothing, contour.CPen, geometry)

                    ' Upper edges 1–2 and 2–3 meet at the top point. A light line is lowered by
                    ' half a contour width there and pulled inward at the sides.
                    If Not AppState.MainWindow.Chb_noOuterShad.IsChecked Then
                        contour = CreateContourPenFromPoints(keystonePoints(1), keystonePoints(2), illumination, contourWidth, False)

                        If contour.Contour = Class_ContourPen.ContourType.Light Then
                            lineStart = New Point(keystonePoints.Item(1).X + contourWidth / 1.5, keystonePoints.Item(1).Y + contourWidth / 4.5)
                            lineEnd = New Point(keystonePoints.Item(2).X, keystonePoints.Item(2).Y + contourWidth / 2)
                        Else
                            lineStart = keystonePoints.Item(1)
                            lineEnd = keystonePoints.Item(2)
                        End If

                        figure = New PathFigure
                        figure.StartPoint = lineStart
                        segment = New LineSegment(lineEnd, True)
                        figure.Segments.Add(segment)
                        geometry = New PathGeometry()
                        geometry.Figures.Add(figure)
                        keyCtx.DrawGeometry(Nothing, contour.CPen, geometry)

                        contour = CreateContourPenFromPoints(keystonePoints(2), keystonePoints(3), illumination, contourWidth, False)

                        If contour.Contour = Class_ContourPen.ContourType.Light Then
                            lineStart = New Point(keystonePoints.Item(2).X, keystonePoints.Item(2).Y + contourWidth / 2)
                            lineEnd = New Point(keystonePoints.Item(3).X - contourWidth / 1.5, keystonePoints.Item(3).Y + contourWidth / 4.5)
                        Else
                            lineStart = keystonePoints.Item(2)
                            lineEnd = keystonePoints.Item(3)
                        End If

                        figure = New PathFigure
                        figure.StartPoint = lineStart
                        segment = New LineSegment(lineEnd, True)
                        figure.Segments.Add(segment)
                        geometry = New PathGeometry()
                        geometry.Figures.Add(figure)
                        keyCtx.DrawGeometry(Nothing, contour.CPen, geometry)
                    End If

                    ' Right side face 3–4, mirroring the light offsets of the left face.
                    contour = CreateContourPenFromPoints(keystonePoints(3), keystonePoints(4), illumination, contourWidth, False)

                    If contour.Contour = Class_ContourPen.ContourType.Light Then
                        lineStart = New Point(keystonePoints.Item(3).X - contourWidth / 1.5, keystonePoints.Item(3).Y)
                        lineEnd = New Point(keystonePoints.Item(4).X - contourWidth / 1.9, keystonePoints.Item(4).Y - contourWidth / 2)
                    Else
                        lineStart = keystonePoints.Item(3)
                        lineEnd = keystonePoints.Item(4)
                    End If

                    figure = New PathFigure
                    figure.StartPoint = lineStart
                    segment = New LineSegment(lineEnd, True)
                    figure.Segments.Add(segment)
                    geometry = New PathGeometry()
                    geometry.Figures.Add(figure)
                    keyCtx.DrawGeometry(Nothing, contour.CPen, geometry)

                    If Not AppState.MainWindow.Chb_noInnerShad.IsChecked Then
                        contour = CreateContourPenFromPoints(keystonePoints(4), keystonePoints(5), illumination, contourWidth, False)

                        If contour.Contour = Class_ContourPen.ContourType.Light Then
                            lineStart = New Point(keystonePoints.Item(4).X + contourWidth / 2, keystonePoints.Item(4).Y - contourWidth / 2)
                            lineEnd = New Point(keystonePoints.Item(5).X, keystonePoints.Item(5).Y - contourWidth / 2)
                        Else
                            lineStart = keystonePoints.Item(4)
                            lineEnd = keystonePoints.Item(5)
                        End If

                        figure = New PathFigure
                        figure.StartPoint = lineStart
                        segment = New LineSegment(lineEnd, True)
                        figure.Segments.Add(segment)
                        geometry = New PathGeometry()
                        geometry.Figures.Add(figure)
                        keyCtx.DrawGeometry(Nothing, contour.CPen, geometry)
                    End If

                    keyCtx.Close()

                    AppState.RenderBuffer.Render(visual)

                    ReDim pixels(AppState.TargetBitmap.PixelWidth * AppState.TargetBitmap.PixelHeight * 4)
                    AppState.RenderBuffer.CopyPixels(pixels, AppState.TargetBitmap.PixelWidth * 4, 0)
                    ' Writing the full buffer back replaces the whole target. The buffer already
                    ' contains the arch drawn above as background.
                    AppState.TargetBitmap.WritePixels(New Int32Rect(0, 0, AppState.TargetBitmap.PixelWidth, AppState.TargetBitmap.PixelHeight), pixels, AppState.TargetBitmap.PixelWidth * 4, 0)
                End If
            End If
        End If

        Return False
    End Function
End Module
End Namespace
