' Builds a flat texture strip for one curved band of bricks and shows it in the main window's
' target image. The outer and inner circumferences are each laid out as a straight row, with one
' brick placed per angle step. The function reads shared module state: MainImage, TextureImage,
' Texture2Source, Texture3Source, RenderBuffer, TargetBitmap and AngleOffset, plus several
' MainWindow controls. Each brick is a random crop of a texture, drawn through DrawWall onto one
' DrawingVisual. That visual is rendered into RenderBuffer, and its pixels are copied into
' TargetBitmap. TextureImage is read without a null check, so it must be loaded before this is
' called.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Math
Imports Helpers.AppState
Imports ResourceStrings

Namespace App.ImageProcessing
Partial Module BrickWallRenderer
#Region "materials"

''' <summary>
''' Draws one curved band as two straight rows into TargetBitmap: the outer-radius row on top, then
''' a 4 px gap, then the inner-radius row. When a texture is smaller than a block, it shows a
''' warning and returns False before anything is copied to the target; else it returns True.
''' </summary>
Private Function RenderTilePattern(innerRadius As Short, outerRadius As Short, startAngle As Double, endAngle As Double, stepAngle As Double, spanAngle As Double, brickHeight As Short, brickWidth As Short, outerJoint As Double, innerJoint As Double, mortarWidth As Short, bevelSize As Double, contourWidth As Double, definition As Brick.Class_StructDefinition, bedJoint As Double, Optional innerSplitAngle As Double = 0, Optional outerSplitAngle As Double = 0) As Boolean
        ' Set only in split mode, where they hold the full two-sided width that the closing piece
        ' is measured against.
        Dim innerFullWidth, outerFullWidth As Short
        Dim innerStep, outerStep As Double
        Dim innerWidth, outerWidth As Short
        ' The parity of this counter chooses the texture source and, with the arc-bound option,
        ' whether a brick is drawn full height.
        Dim brickCount As Short
        Dim dc As DrawingContext
        Dim visual As DrawingVisual
        Dim backBrush, brickBrush As ImageBrush
        Dim segment As LineSegment
        Dim shade As Double
        Dim geometry As PathGeometry
        Dim pixels As Byte()
        Dim rotation As RotateTransform
        Dim cropRect As Int32Rect
        Dim angle, posX, closingWidth As Double
        Dim drawLeft, drawRight As Boolean
        ' Read once, so every DrawWall call in this pass uses the same smoothing setting.
        Dim smooth As Boolean = MainWindow.Chb_DrawSmooth.IsChecked
        ' A new Random on each call gives different crop offsets every time the band is redrawn.
        Dim rnd As New Random

        ' Converts the angular step to an arc length at each radius. For example, a 10 degree step
        ' at radius 200 gives about 34.91 px, and at radius 100 about 17.45 px.
        innerStep = stepAngle * Pi / 180 * innerRadius
        outerStep = stepAngle * Pi / 180 * outerRadius

        If innerSplitAngle = 0 Then
            ' The row is the span's arc length plus one extra step. With span 90, step 10 and
            ' radius 200, that is 314.16 + 34.91 = 349.07, which is stored as 349 in the Short.
            innerWidth = spanAngle * Pi / 180 * innerRadius + innerStep
            outerWidth = spanAngle * Pi / 180 * outerRadius + outerStep
        Else
            ' Split mode measures twice the span or split angle, plus one step and two mortar
            ' widths. The difference between the split width and the full width later sizes the
            ' closing piece.
            innerFullWidth = 2 * spanAngle * Pi / 180 * innerRadius + innerStep + 2 * mortarWidth
            outerFullWidth = 2 * spanAngle * Pi / 180 * outerRadius + outerStep + 2 * mortarWidth
            innerWidth = 2 * innerSplitAngle * Pi / 180 * innerRadius + innerStep + 2 * mortarWidth
            outerWidth = 2 * outerSplitAngle * Pi / 180 * outerRadius + outerStep + 2 * mortarWidth
        End If

        ' With no MainImage, the background figures are skipped and the mortar gaps stay
        ' transparent.
        If Not MainImage Is Nothing Then
            cropRect = New Int32Rect(0, 0, MainImage.PixelWidth, MainImage.PixelHeight)
            backBrush = New ImageBrush(New CroppedBitmap(MainImage, cropRect))
            backBrush.Stretch = Stretch.None
            ' The viewport uses the brush's relative units, so each pixel size is divided by a
            ' band dimension. FlipXY mirrors neighbouring tiles so their edges meet.
            backBrush.Viewport = New Rect(0, 0, MainImage.PixelWidth / outerWidth, MainImage.PixelHeight / (brickHeight * 2 + 4))
            backBrush.TileMode = TileMode.FlipXY
        Else
            backBrush = Nothing
        End If

        ' The canvas is the wider row by two brick heights plus a 4 px gap between the rows. With
        ' brickHeight 40 it is 84 px tall.
        RenderBuffer = New RenderTargetBitmap(Max(outerWidth, innerWidth), brickHeight * 2 + 4, 96, 96, PixelFormats.Pbgra32)

        MainWindow.Img_TargTex.Height = brickHeight * 2 + 4
        MainWindow.Img_TargTex.Width = Max(outerWidth, innerWidth)

        ' The new bitmap becomes the image source at once, so an early return below leaves a blank
        ' target on screen.
        TargetBitmap = New WriteableBitmap(Max(outerWidth, innerWidth), brickHeight * 2 + 4, 96, 96, PixelFormats.Bgra32, Nothing)
        MainWindow.Img_TargTex.Source = TargetBitmap

        ' With Angle 0 this transform leaves points unchanged. Its centre is the middle of the
        ' canvas, in the middle of the gap between the two rows.
        rotation = New RotateTransform
        rotation.Angle = 0
        rotation.CenterX = Max(outerWidth, innerWidth) / 2
        rotation.CenterY = brickHeight + 2

        visual = New DrawingVisual
        dc = visual.RenderOpen

        dc.PushTransform(rotation)
        ' The background is filled first so that bricks paint over it and it shows only in the
        ' joints. The filled rectangle is outerWidth wide and brickHeight tall, starting at the
        ' origin.
        If Not MainImage Is Nothing Then
            Dim topFigure As New PathFigure
            topFigure.StartPoint = New Point(0, 0)
            Dim topRight As Point
            topRight = New Point(outerWidth, 0)
            segment = New LineSegment(topRight, False)
            topFigure.Segments.Add(segment)
            Dim bottomRight As Point
            bottomRight = New Point(outerWidth, brickHeight)
            segment = New LineSegment(bottomRight, False)
            topFigure.Segments.Add(segment)
            Dim bottomLeft As Point
            bottomLeft = New Point(0, brickHeight)
            segment = New LineSegment(bottomLeft, False)
            topFigure.Segments.Add(segment)
            topFigure.IsFilled = True
            topFigure.IsClosed = True
            geometry = New PathGeometry()
            geometry.Figures.Add(topFigure)
            dc.DrawGeometry(backBrush, Nothing, geometry)
        End If

        ' Outer bricks start one mortar width from the left edge and advance by outerStep.
        posX = mortarWidth
        ' Angles are shifted by AngleOffset - 180, so loop bounds, shading and the end tests below
        ' all use the shifted value.
        angle = startAngle + (AngleOffset - 180)

        brickCount = 0

        ' In split mode the first segment stops one step short of startAngle + spanAngle. The
        ' endAngle parameter stays overwritten for the inner row, which only resets it when
        ' innerSplitAngle > 0.
        If outerSplitAngle > 0 Then
            endAngle = startAngle + spanAngle - stepAngle
        End If

        ' Both sides are rounded so that accumulated floating error in angle does not drop the
        ' last brick. With start 0, end 90 and step 10, angles 0 to 90 give 11 bricks.
        Do While Round(angle) <= Round(endAngle + (AngleOffset - 180))
            Dim extraWidth, shift As Double
            ' The first brick of an open arc starting on a multiple of 90 gets one joint of extra
            ' width, extended rightward, because it has a neighbour on one side only.
            If angle = startAngle + (AngleOffset - 180) And startAngle Mod 90 = 0 And endAngle - startAngle < 360 Then
                extraWidth = outerJoint
                shift = 0
            ElseIf Round(angle + stepAngle) > Round(endAngle + (AngleOffset - 180)) And endAngle Mod 90 = 0 And endAngle - startAngle < 360 Then
                extraWidth = outerJoint
                shift = outerJoint
            Else
                ' Interior bricks are widened by a joint on each side and moved left by one joint.
                ' With brickWidth 30 and outerJoint 3, a brick 36 px wide is drawn from posX - 3.
                extraWidth = 2 * outerJoint
                shift = outerJoint
            End If

            brickCount += 1
            ' The shade passed to DrawWall depends on the brick's angle and the illumination
            ' slider.
            shade = NormalizeAngle(angle, NormalizeAngle(MainWindow.Sld_Ilum.Value, -90))

            ' When a second texture is loaded, it is used for every even-numbered brick. Odd
            ' bricks, or all bricks without it, use TextureImage.
            If Not Texture2Source Is Nothing And brickCount Mod 2 = 0 Then
                ' The crop must fit inside the texture. If the widened brick is larger than the
                ' texture in either direction, the function warns and returns False with nothing
                ' written to TargetBitmap.
                If Min(Texture2Source.PixelWidth - (brickWidth + extraWidth), Texture2Source.PixelHeight - brickHeight) < 0 Then
                    MsgBox(StringTable.GetString(11666), MsgBoxStyle.Exclamation, StringTable.GetString(11588))
                    Return False
                End If
                ' The crop origin is random within the room left over. Random.Next(0) returns 0,
                ' so a texture exactly the brick's size is accepted and cropped at the origin.
                cropRect = New Int32Rect(rnd.Next(Texture2Source.PixelWidth - (brickWidth + extraWidth)), rnd.Next(Texture2Source.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                brickBrush = New ImageBrush(New CroppedBitmap(Texture2Source, cropRect))
            Else
                If Min(TextureImage.PixelWidth - (brickWidth + extraWidth), TextureImage.PixelHeight - brickHeight) < 0 Then
                    MsgBox(StringTable.GetString(11916), MsgBoxStyle.Exclamation, StringTable.GetString(11588))
                    Return False
                End If
                cropRect = New Int32Rect(rnd.Next(TextureImage.PixelWidth - (brickWidth + extraWidth)), rnd.Next(TextureImage.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                brickBrush = New ImageBrush(New CroppedBitmap(TextureImage, cropRect))
            End If

            ' VB evaluates And before Or. A full-height brick is drawn for even bricks when
            ' arc-bound is checked, or for every brick when stone is selected. Otherwise two
            ' half-height courses are drawn.
            If MainWindow.Chb_ArcBound.IsChecked And brickCount Mod 2 = 0 Or MainWindow.RB_Stone.IsChecked Then
                dc = DrawWall(brickWidth + extraWidth, brickHeight, bevelSize, bedJoint, dc, brickBrush, contourWidth, drawLeft, drawRight, definition.Name, posX - shift, 0, shade, False, False, smooth, True, True, smooth, 0, 0, False, False, True, False)
            Else
                ' Each half course is (brickHeight - mortarWidth) / 2 tall. With brickHeight 40
                ' and mortarWidth 4, that is 18 px.
                dc = DrawWall(brickWidth + extraWidth, (brickHeight - mortarWidth) / 2, bevelSize, bedJoint, dc, brickBrush, contourWidth, drawLeft, drawRight, definition.Name, posX - shift, 0, shade, False, False, smooth, True, False, smooth, 0, 0, False, False, True, False)

                ' The lower half gets its own random crop. No new size check is needed, because
                ' the crop has the same size that was already checked.
                If Not Texture2Source Is Nothing And brickCount Mod 2 = 0 Then
                    cropRect = New Int32Rect(rnd.Next(Texture2Source.PixelWidth - (brickWidth + extraWidth)), rnd.Next(Texture2Source.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                    brickBrush = New ImageBrush(New CroppedBitmap(Texture2Source, cropRect))
                Else
                    cropRect = New Int32Rect(rnd.Next(TextureImage.PixelWidth - (brickWidth + extraWidth)), rnd.Next(TextureImage.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                    brickBrush = New ImageBrush(New CroppedBitmap(TextureImage, cropRect))
                End If

                ' The lower half starts below the upper half plus one mortar width. In the example
                ' that is y = 22, so it ends at 40.
                dc = DrawWall(brickWidth + extraWidth, (brickHeight - mortarWidth) / 2, bevelSize, bedJoint, dc, brickBrush, contourWidth, drawLeft, drawRight, definition.Name, posX - shift, (brickHeight - mortarWidth) / 2 + mortarWidth, shade, False, False, smooth, False, True, smooth, 0, 0, False, False, True, False)
            End If

            ' Advancing by one arc step keeps each brick's slot proportional to its angle on this
            ' radius.
            posX += outerStep
            angle += stepAngle
        Loop

        ' In split mode a single closing piece fills the extra length between the split width and
        ' the full width. A mirrored segment covering the last span of the circle follows it.
        If outerSplitAngle > 0 Then

            ' The closing width is the extra arc from the split angle, plus one step. With radius
            ' 200, span 60, split 70 and step 10, it is (532 - 462) + 34.91, about 104.91 px.
            closingWidth = (outerWidth - outerFullWidth) + outerStep
            shade = NormalizeAngle(angle, NormalizeAngle(MainWindow.Sld_Ilum.Value, -90))

            ' A third texture, when loaded, is used only for this closing piece.
            If Not Texture3Source Is Nothing Then
                If Min(Texture3Source.PixelWidth - closingWidth, Texture3Source.PixelHeight - brickHeight) < 0 Then
                    MsgBox(StringTable.GetString(11666), MsgBoxStyle.Exclamation, StringTable.GetString(11588))
                    Return False
                End If
                cropRect = New Int32Rect(rnd.Next(Texture3Source.PixelWidth - closingWidth), rnd.Next(Texture3Source.PixelHeight - brickHeight), closingWidth, brickHeight)
                brickBrush = New ImageBrush(New CroppedBitmap(Texture3Source, cropRect))
            Else
                If Min(TextureImage.PixelWidth - closingWidth, TextureImage.PixelHeight - brickHeight) < 0 Then
                    MsgBox(StringTable.GetString(11916), MsgBoxStyle.Exclamation, StringTable.GetString(11588))
                    Return False
                End If
                cropRect = New Int32Rect(rnd.Next(TextureImage.PixelWidth - closingWidth), rnd.Next(TextureImage.PixelHeight - brickHeight), closingWidth, brickHeight)
                brickBrush = New ImageBrush(New CroppedBitmap(TextureImage, cropRect))
            End If

            ' The closing piece is always full height. It is widened by one joint and shifted left
            ' by that joint to cover the joint before it.
            dc = DrawWall(closingWidth + outerJoint, brickHeight, bevelSize, bedJoint, dc, brickBrush, contourWidth, drawLeft, drawRight, definition.Name, posX - outerJoint, 0, shade, False, False, smooth, True, True, smooth, 0, 0, False, False, True, False)
            ' The gap after the closing piece clamps a negative joint to 0, adds mortar, adds 0.5
            ' and rounds half to even. With joint 3 and mortar 4, Round(7.5) gives 8; with joint
            ' 2, Round(6.5) gives 6.
            posX += closingWidth + Round(Max(outerJoint, 0) + mortarWidth + 0.5)
            ' The second segment runs from 360 - spanAngle to 360 - stepAngle in shifted angles,
            ' so it mirrors the first segment's brick count.
            angle = 360 - spanAngle + (AngleOffset - 180)

            ' Stepping the counter back means the first brick after the closing piece repeats the
            ' parity of the last brick before it. The two bricks flanking the piece therefore get
            ' the same texture choice.
            brickCount -= 1

            ' This uses the same rounded bound test as the first loop, ending one step before 360.
            Do While Round(angle) <= Round(360 - stepAngle + (AngleOffset - 180))
                Dim extraWidth, shift As Double
                If angle = 360 + (AngleOffset - 180) Then
                    extraWidth = 0
                    shift = outerJoint
                Else
                    extraWidth = 2 * outerJoint
                    shift = outerJoint
                End If
                brickCount += 1
                shade = NormalizeAngle(angle, NormalizeAngle(MainWindow.Sld_Ilum.Value, -90))

                If Not Texture2Source Is Nothing And brickCount Mod 2 = 0 Then
                    If Min(Texture2Source.PixelWidth - (brickWidth + extraWidth), Texture2Source.PixelHeight - brickHeight) < 0 Then
                        MsgBox(StringTable.GetString(11666), MsgBoxStyle.Exclamation, StringTable.GetString(11588))
                        Return False
                    End If
                    cropRect = New Int32Rect(rnd.Next(Texture2Source.PixelWidth - (brickWidth + extraWidth)), rnd.Next(Texture2Source.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                    brickBrush = New ImageBrush(New CroppedBitmap(Texture2Source, cropRect))
                Else
                    If Min(TextureImage.PixelWidth - (brickWidth + extraWidth), TextureImage.PixelHeight - brickHeight) < 0 Then
                        MsgBox(StringTable.GetString(11916), MsgBoxStyle.Exclamation, StringTable.GetString(11588))
                        Return False
                    End If
                    cropRect = New Int32Rect(rnd.Next(TextureImage.PixelWidth - (brickWidth + extraWidth)), rnd.Next(TextureImage.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                    brickBrush = New ImageBrush(New CroppedBitmap(TextureImage, cropRect))
                End If

                ' This uses the same full-height or two-course choice as the first segment, so
                ' parity and the stone option behave identically after the closing piece.
                If MainWindow.Chb_ArcBound.IsChecked And brickCount Mod 2 = 0 Or MainWindow.RB_Stone.IsChecked Then
                    dc = DrawWall(brickWidth + extraWidth, brickHeight, bevelSize, bedJoint, dc, brickBrush, contourWidth, drawLeft, drawRight, definition.Name, posX - shift, 0, shade, False, False, smooth, True, True, smooth, 0, 0, False, False, True, False)
                Else
                    dc = DrawWall(brickWidth + extraWidth, (brickHeight - mortarWidth) / 2, bevelSize, bedJoint, dc, brickBrush, contourWidth, drawLeft, drawRight, definition.Name, posX - shift, 0, shade, False, False, smooth, True, False, smooth, 0, 0, False, False, True, False)

                    If Not Texture2Source Is Nothing And brickCount Mod 2 = 0 Then
                        cropRect = New Int32Rect(rnd.Next(Texture2Source.PixelWidth - (brickWidth + extraWidth)), rnd.Next(Texture2Source.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                        brickBrush = New ImageBrush(New CroppedBitmap(Texture2Source, cropRect))
                    Else
                        cropRect = New Int32Rect(rnd.Next(TextureImage.PixelWidth - (brickWidth + extraWidth)), rnd.Next(TextureImage.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                        brickBrush = New ImageBrush(New CroppedBitmap(TextureImage, cropRect))
                    End If

                    dc = DrawWall(brickWidth + extraWidth, (brickHeight - mortarWidth) / 2, bevelSize, bedJoint, dc, brickBrush, contourWidth, drawLeft, drawRight, definition.Name, posX - shift, (brickHeight - mortarWidth) / 2 + mortarWidth, shade, False, False, smooth, False, True, smooth, 0, 0, False, False, True, False)
                End If

                posX += outerStep
                angle += stepAngle
            Loop

        End If

        ' The inner background rectangle is innerWidth wide and starts below the 4 px gap, at y =
        ' brickHeight + 4.
        If Not MainImage Is Nothing Then
            Dim bottomFigure As New PathFigure
            bottomFigure.StartPoint = New Point(0, brickHeight + 4)
            Dim upperRight As Point
            upperRight = New Point(innerWidth, brickHeight + 4)
            segment = New LineSegment(upperRight, False)
            bottomFigure.Segments.Add(segment)
            Dim lowerRight As Point
            lowerRight = New Point(innerWidth, (2 * brickHeight + 4))
            segment = New LineSegment(lowerRight, False)
            bottomFigure.Segments.Add(segment)
            Dim lowerLeft As Point
            lowerLeft = New Point(0, (2 * brickHeight + 4))
            segment = New LineSegment(lowerLeft, False)
            bottomFigure.Segments.Add(segment)
            bottomFigure.IsFilled = True
            bottomFigure.IsClosed = True
            geometry = New PathGeometry()
            geometry.Figures.Add(bottomFigure)
            dc.DrawGeometry(backBrush, Nothing, geometry)
        End If

        ' Inner bricks are centred in their step when the step is wider than a brick, but never
        ' start closer than one mortar width. With innerStep 40 and brickWidth 30, they start at
        ' 5; with innerStep 17.45, they start at mortarWidth.
        posX = Max((innerStep - brickWidth) / 2, mortarWidth)
        angle = startAngle + (AngleOffset - 180)

        brickCount = 0

        ' This recomputes the shortened end for the inner row's own split, with the same result as
        ' for the outer row.
        If innerSplitAngle > 0 Then
            endAngle = startAngle + spanAngle - stepAngle
        End If

        ' The inner row repeats the outer row's end-brick rules, using innerJoint and innerStep in
        ' place of the outer values.
        Do While Round(angle) <= Round(endAngle + (AngleOffset - 180))
            Dim extraWidth, shift As Double
            If angle = startAngle + (AngleOffset - 180) And startAngle Mod 90 = 0 And endAngle - startAngle < 360 Then
                extraWidth = innerJoint
                shift = 0
            ElseIf Round(angle + stepAngle) > Round(endAngle + (AngleOffset - 180)) And endAngle Mod 90 = 0 And endAngle - startAngle < 360 Then
                extraWidth = innerJoint
                shift = innerJoint
            Else
                extraWidth = 2 * innerJoint
                shift = innerJoint
            End If
            brickCount += 1
            shade = NormalizeAngle(angle, NormalizeAngle(MainWindow.Sld_Ilum.Value, -90))

            If Not Texture2Source Is Nothing And brickCount Mod 2 = 0 Then
                If Min(Texture2Source.PixelWidth - (brickWidth + extraWidth), Texture2Source.PixelHeight - brickHeight) < 0 Then
                    MsgBox(StringTable.GetString(11666), MsgBoxStyle.Exclamation, StringTable.GetString(11588))
                    Return False
                End If
                cropRect = New Int32Rect(rnd.Next(Texture2Source.PixelWidth - (brickWidth + extraWidth)), rnd.Next(Texture2Source.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                brickBrush = New ImageBrush(New CroppedBitmap(Texture2Source, cropRect))
            Else
                If Min(TextureImage.PixelWidth - (brickWidth + extraWidth), TextureImage.PixelHeight - brickHeight) < 0 Then
                    MsgBox(StringTable.GetString(11916), MsgBoxStyle.Exclamation, StringTable.GetString(11588))
                    Return False
                End If
                cropRect = New Int32Rect(rnd.Next(TextureImage.PixelWidth - (brickWidth + extraWidth)), rnd.Next(TextureImage.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                brickBrush = New ImageBrush(New CroppedBitmap(TextureImage, cropRect))
            End If

            If MainWindow.Chb_ArcBound.IsChecked And brickCount Mod 2 = 0 Or MainWindow.RB_Stone.IsChecked Then
                ' Inner-row bricks are offset down by brickHeight + 4 so they sit in the lower
                ' half of the canvas.
                dc = DrawWall(brickWidth + extraWidth, brickHeight, bevelSize, bedJoint, dc, brickBrush, contourWidth, drawLeft, drawRight, definition.Name, posX - shift, brickHeight + 4, shade, False, False, False, True, True, True, 0, 0, False, False, True, False)
            Else
                dc = DrawWall(brickWidth + extraWidth, (brickHeight - mortarWidth) / 2, bevelSize, bedJoint, dc, brickBrush, contourWidth, drawLeft, drawRight, definition.Name, posX - shift, brickHeight + 4, shade, False, False, True, True, False, True, 0, 0, False, False, True, False)

                If Not Texture2Source Is Nothing And brickCount Mod 2 = 0 Then
                    cropRect = New Int32Rect(rnd.Next(Texture2Source.PixelWidth - (brickWidth + extraWidth)), rnd.Next(Texture2Source.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                    brickBrush = New ImageBrush(New CroppedBitmap(Texture2Source, cropRect))
                Else
                    cropRect = New Int32Rect(rnd.Next(TextureImage.PixelWidth - (brickWidth + extraWidth)), rnd.Next(TextureImage.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                    brickBrush = New ImageBrush(New CroppedBitmap(TextureImage, cropRect))
                End If

                ' The lower inner half course sits at the same offset as in the outer row, plus
                ' brickHeight + 4.
                dc = DrawWall(brickWidth + extraWidth, (brickHeight - mortarWidth) / 2, bevelSize, bedJoint, dc, brickBrush, contourWidth, drawLeft, drawRight, definition.Name, posX - shift, (brickHeight - mortarWidth) / 2 + mortarWidth + brickHeight + 4, shade, False, False, True, False, True, True, 0, 0, False, False, True, False)
            End If

            posX += innerStep
            angle += stepAngle
        Loop

        If innerSplitAngle > 0 Then

            ' This is the same closing-width formula as the outer row, using the inner radius
            ' values.
            closingWidth = (innerWidth - innerFullWidth) + innerStep
            shade = NormalizeAngle(angle, NormalizeAngle(MainWindow.Sld_Ilum.Value, -90))

            If Not Texture3Source Is Nothing Then
                If Min(Texture3Source.PixelWidth - closingWidth, Texture3Source.PixelHeight - brickHeight) < 0 Then
                    MsgBox(StringTable.GetString(11666), MsgBoxStyle.Exclamation, StringTable.GetString(11588))
                    Return False
                End If
                cropRect = New Int32Rect(rnd.Next(Texture3Source.PixelWidth - closingWidth), rnd.Next(Texture3Source.PixelHeight - brickHeight), closingWidth, brickHeight)
                brickBrush = New ImageBrush(New CroppedBitmap(Texture3Source, cropRect))
            Else
                If Min(TextureImage.PixelWidth - closingWidth, TextureImage.PixelHeight - brickHeight) < 0 Then
                    MsgBox(StringTable.GetString(11916), MsgBoxStyle.Exclamation, StringTable.GetString(11588))
                    Return False
                End If
                cropRect = New Int32Rect(rnd.Next(TextureImage.PixelWidth - closingWidth), rnd.Next(TextureImage.PixelHeight - brickHeight), closingWidth, brickHeight)
                brickBrush = New ImageBrush(New CroppedBitmap(TextureImage, cropRect))
            End If

            ' The inner closing piece is full height and joint-widened, like the outer one, and
            ' placed in the lower row.
            dc = DrawWall(closingWidth + innerJoint, brickHeight, bevelSize, bedJoint, dc, brickBrush, contourWidth, drawLeft, drawRight, definition.Name, posX - innerJoint, brickHeight + 4, shade, False, False, smooth, True, True, smooth, 0, 0, False, False, True, False)
            posX += closingWidth + Round(Max(innerJoint, 0) + mortarWidth + 0.5)
            angle = 360 - spanAngle + (AngleOffset - 180)

            brickCount -= 1

            ' The inner second segment mirrors the outer one, with parity carried across the
            ' closing piece by the decrement above.
            Do While Round(angle) <= Round(360 - stepAngle + (AngleOffset - 180))
                Dim extraWidth, shift As Double
                If angle = 360 + (AngleOffset - 180) Then
                    extraWidth = 0
                    shift = innerJoint
                Else
                    extraWidth = 2 * innerJoint
                    shift = innerJoint
                End If
                brickCount += 1
                shade = NormalizeAngle(angle, NormalizeAngle(MainWindow.Sld_Ilum.Value, -90))

                If Not Texture2Source Is Nothing And brickCount Mod 2 = 0 Then
                    If Min(Texture2Source.PixelWidth - (brickWidth + extraWidth), Texture2Source.PixelHeight - brickHeight) < 0 Then
                        MsgBox(StringTable.GetString(11666), MsgBoxStyle.Exclamation, StringTable.GetString(11588))
                        Return False
                    End If
                    cropRect = New Int32Rect(rnd.Next(Texture2Source.PixelWidth - (brickWidth + extraWidth)), rnd.Next(Texture2Source.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                    brickBrush = New ImageBrush(New CroppedBitmap(Texture2Source, cropRect))
                Else
                    If Min(TextureImage.PixelWidth - (brickWidth + extraWidth), TextureImage.PixelHeight - brickHeight) < 0 Then
                        MsgBox(StringTable.GetString(11916), MsgBoxStyle.Exclamation, StringTable.GetString(11588))
                        Return False
                    End If
                    cropRect = New Int32Rect(rnd.Next(TextureImage.PixelWidth - (brickWidth + extraWidth)), rnd.Next(TextureImage.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                    brickBrush = New ImageBrush(New CroppedBitmap(TextureImage, cropRect))
                End If

                If MainWindow.Chb_ArcBound.IsChecked And brickCount Mod 2 = 0 Or MainWindow.RB_Stone.IsChecked Then
                    dc = DrawWall(brickWidth + extraWidth, brickHeight, bevelSize, bedJoint, dc, brickBrush, contourWidth, drawLeft, drawRight, definition.Name, posX - shift, brickHeight + 4, shade, False, False, smooth, True, True, smooth, 0, 0, False, False, True, False)
                Else
                    dc = DrawWall(brickWidth + extraWidth, (brickHeight - mortarWidth) / 2, bevelSize, bedJoint, dc, brickBrush, contourWidth, drawLeft, drawRight, definition.Name, posX - shift, brickHeight + 4, shade, False, False, smooth, True, False, smooth, 0, 0, False, False, True, False)

                    If Not Texture2Source Is Nothing And brickCount Mod 2 = 0 Then
                        cropRect = New Int32Rect(rnd.Next(Texture2Source.PixelWidth - (brickWidth + extraWidth)), rnd.Next(Texture2Source.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                        brickBrush = New ImageBrush(New CroppedBitmap(Texture2Source, cropRect))
                    Else
                        cropRect = New Int32Rect(rnd.Next(TextureImage.PixelWidth - (brickWidth + extraWidth)), rnd.Next(TextureImage.PixelHeight - brickHeight), brickWidth + extraWidth, brickHeight)
                        brickBrush = New ImageBrush(New CroppedBitmap(TextureImage, cropRect))
                    End If

                    dc = DrawWall(brickWidth + extraWidth, (brickHeight - mortarWidth) / 2, bevelSize, bedJoint, dc, brickBrush, contourWidth, drawLeft, drawRight, definition.Name, posX - shift, (brickHeight - mortarWidth) / 2 + mortarWidth + brickHeight + 4, shade, False, False, smooth, False, True, smooth, 0, 0, False, False, True, False)

                End If

                posX += innerStep
                angle += stepAngle
            Loop

        End If

        ' The drawing context must be closed before the visual is rendered, because only closed
        ' content is rendered.
        dc.Close()
        RenderBuffer.Render(visual)

        ' The buffer holds 4 bytes per pixel for the whole canvas; VB array bounds add one spare
        ' byte.
        pixels = New Byte(Max(outerWidth, innerWidth) * (brickHeight * 2 + 4) * 4) {}
        RenderBuffer.CopyPixels(pixels, Max(outerWidth, innerWidth) * 4, 0)
        ' The row stride is width × 4 for 4-byte pixels. The rendered bytes are written into the
        ' displayed bitmap, which updates the target image.
        TargetBitmap.WritePixels(New Int32Rect(0, 0, Max(outerWidth, innerWidth), brickHeight * 2 + 4), pixels, Max(outerWidth, innerWidth) * 4, 0)
        ' True is reached only when every texture-size check has passed and the band has been
        ' copied to TargetBitmap.
        Return True
    End Function

#End Region
End Module
End Namespace
