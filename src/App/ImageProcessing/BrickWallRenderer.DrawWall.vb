' Renders one brick onto a WPF DrawingContext. It fills a closed outline with the supplied image
' brush, then strokes each visible side and corner with a contour pen whose shading depends on the
' light Angle. Corner sizes start from EdgeSize and are suppressed on sides that DrawL or DrawR
' mark as joined. They can also be varied at random per corner, using checkboxes and sliders on
' AppState.MainWindow. Both passes share the same eight vertex coordinates, so the strokes follow
' the fill exactly. Because it reads WPF control state, it has to run on the thread that owns the
' main window.
Imports System.Windows
Imports System.Windows.Media
Imports Brick
Imports Brick.Class_ContourPen
Imports Helpers

Namespace App.ImageProcessing
Partial Module BrickWallRenderer

  ''' <summary>
  ''' dX and dY offset the whole brick, and Angle is combined with a fixed offset per side to pick
  ''' each pen. HideLeft, HideTop, HideRight and HideBottom suppress a side's stroke. ShiftLeft and
  ''' ShiftRight stretch the left and right sides vertically, unless KeepTop or KeepBottom cancels
  ''' that end. The returned context is the same instance that was passed in, with commands
  ''' appended.
  ''' </summary>
  Public Function DrawWall(ByVal BrickWidth As Double,
                           ByVal BrickHeight As Int16,
                           ByVal EdgeSize As Double,
                           ByVal BedJoint As Double,
                           ByRef DrawingContext As DrawingContext,
                           ByVal VBrush As ImageBrush,
                           ByVal ContourWidth As Double,
                           ByVal DrawL As Boolean,
                           ByVal DrawR As Boolean,
                           ByVal DefinitionName As String,
                           Optional ByVal dX As Double = 0.0,
                           Optional ByVal dY As Double = 0.0,
                           Optional ByVal Angle As Double = 180,
                           Optional ByVal HideRight As Boolean = False,
                           Optional ByVal HideLeft As Boolean = False,
                           Optional ByVal ContourTopBottom As Boolean = False,
                           Optional ByVal HideTop As Boolean = False,
                           Optional ByVal HideBottom As Boolean = False,
                           Optional ByVal ContourSides As Boolean = False,
                           Optional ByVal ShiftRight As Double = 0.0,
                           Optional ByVal ShiftLeft As Double = 0.0,
                           Optional ByVal KeepBottom As Boolean = False,
                           Optional ByVal KeepTop As Boolean = False,
                           Optional ByVal Apparellment As Boolean = False,
                           Optional ByVal SingleRun As Boolean = False) As DrawingContext


    Dim AD As New Random

    ' RandomSeed supplies every draw used for the per-corner radius variation further down.
    Dim RandomSeed As New Random
    Dim RandomSeed2 As New Random

    ' The corner pen is shared by all four corner passes and is assigned inside each
    ' rounded-corner branch before it is read.
    Dim Cutting_color As Media.Pen = Nothing

    ' Each corner's edge size stays 0, meaning a square corner, unless its checkbox is on and its
    ' side is not joined.
    Dim EdgeTL As Double = 0
    Dim EdgeTR As Double = 0
    Dim EdgeBL As Double = 0
    Dim EdgeBR As Double = 0

    ' These flags record which corners received EdgeSize. Combined with Rounding or Fase, they
    ' decide whether a corner segment is emitted in both the fill and the stroke pass.
    Dim EdgeOnTL As Boolean
    Dim EdgeOnTR As Boolean
    Dim EdgeOnBR As Boolean
    Dim EdgeOnBL As Boolean

    Dim EndH As Int16 = CShort(Math.Round(BrickHeight + BedJoint))

    Dim AddL As Double = BedJoint / 2
    ' HalfContour is how far a lit side's stroke is pulled inward, so a pen centred on the path
    ' stays inside the brick.
    Dim HalfContour As Double = ContourWidth / 2

    EdgeOnTL = False
    EdgeOnTR = False
    EdgeOnBR = False
    EdgeOnBL = False

    Dim ShiftTL As Double
    Dim ShiftTR As Double
    Dim ShiftBL As Double
    Dim ShiftBR As Double

    ' With ShiftLeft 4 and neither Keep flag, the top-left vertex sits at dY - 4 and the
    ' bottom-left at dY + BrickHeight + 4. The left side therefore grows by 8. KeepBottom zeroes
    ' only the bottom shifts.
    If KeepBottom Then
      ShiftBR = 0
      ShiftBL = 0
    Else
      ShiftBR = ShiftRight
      ShiftBL = ShiftLeft
    End If

    If KeepTop Then
      ShiftTR = 0
      ShiftTL = 0
    Else
      ShiftTR = ShiftRight
      ShiftTL = ShiftLeft
    End If

    ' This mutates the caller's brush: with no tiling and no stretching, the image is painted once
    ' at its natural size. The settings persist after the call.
    VBrush.TileMode = Media.TileMode.None
    VBrush.Stretch = Media.Stretch.None

    ' Rounding produces arc corners and Fase produces straight chamfers. If neither is checked,
    ' the fill still joins the trimmed points with the next straight segment, but no corner stroke
    ' is drawn.
    Dim Rounding As Boolean = CBool(AppState.MainWindow.RB_Rounding.IsChecked)
    Dim Fase As Boolean = CBool(AppState.MainWindow.RB_Fase.IsChecked)

    ' The ratio compares the smaller brick dimension with EdgeSize. A 60 by 20 brick with EdgeSize
    ' 5 gives 4. An EdgeSize of 0 with positive dimensions gives Infinity, which also passes the >
    ' 3 test.
    Dim Ratio As Double = Math.Min(BrickWidth, CDbl(BrickHeight)) / EdgeSize

    ' Outside the three closure modes, a ratio above 3 clears both join flags. Edges can then
    ' appear on all four corners whatever the caller passed.
    If Ratio > 3 And Not (AppState.Runs.Closure = Class_StructureRuns.WallClosure.MatchingEdge) And
       Not (AppState.Runs.Closure = Class_StructureRuns.WallClosure.TileAble) And
       Not (AppState.Runs.Closure = Class_StructureRuns.WallClosure.Cut) Then
      DrawL = False
      DrawR = False
    End If

    ' A corner gets EdgeSize when its checkbox is on and its side (DrawL for left, DrawR for
    ' right) is not joined. In single-run mode, a brick exactly SingleWidth wide gets it on both
    ' sides regardless. This comparison uses the width before the widening below.
    If AppState.MainWindow.ChB_EdgeTL.IsChecked And (Not DrawL Or (SingleRun And BrickWidth = AppState.Runs.SingleWidth)) Then
      EdgeTL = EdgeSize
      EdgeOnTL = True
    End If

    If AppState.MainWindow.ChB_EdgeTR.IsChecked And (Not DrawR Or (SingleRun And BrickWidth = AppState.Runs.SingleWidth)) Then
      EdgeTR = EdgeSize
      EdgeOnTR = True
    End If

    If AppState.MainWindow.ChB_EdgeBL.IsChecked And (Not DrawL Or (SingleRun And BrickWidth = AppState.Runs.SingleWidth)) Then
      EdgeBL = EdgeSize
      EdgeOnBL = True
    End If

    If AppState.MainWindow.ChB_EdgeBR.IsChecked And (Not DrawR Or (SingleRun And BrickWidth = AppState.Runs.SingleWidth)) Then
      EdgeBR = EdgeSize
      EdgeOnBR = True
    End If

    ' In the three closure modes, a brick joined on the right is widened by 3 after the corner
    ' decisions. Its fill, right-side stroke and right corners all move out by 3.
    If (AppState.Runs.Closure = Class_StructureRuns.WallClosure.MatchingEdge Or
        AppState.Runs.Closure = Class_StructureRuns.WallClosure.TileAble Or
        AppState.Runs.Closure = Class_StructureRuns.WallClosure.Cut) And DrawR Then
      BrickWidth = BrickWidth + 3
    End If

    ' Randomitzar => ** **************************************************
    Randomize(Now.Millisecond)

    Dim RadiusTL As Double
    Dim RadiusTR As Double
    Dim RadiusBR As Double
    Dim RadiusBL As Double
    Dim Rand_Bias As Double   ' Biaix del random
    Dim Rand_Step As Double
    Dim Step2 As Double

    ' A slider value of 10 gives Rand_Step 0.5, which is below 1, so 0.25 is added to every random
    ' factor. A value of 40 gives 2 with no bias.
    Rand_Step = (AppState.MainWindow.Sld_ERandom.Value * 5 / 100)

    If Rand_Step < 1 Then
      Rand_Bias = 0.25
    Else
      Rand_Bias = 0
    End If

    ' Corners are drawn in the order TL, TR, BR, BL, each consuming one or two RandomSeed values.
    ' When the first draw exceeds 0.85, the factor becomes a second draw times Rand_Step plus the
    ' bias; otherwise it is 1. The result is capped at half the brick height. For example, EdgeTL
    ' 8, Rand_Step 2, draws 0.9 and 0.75 give a factor of 1.5 and a radius of 12, which a 20-high
    ' brick caps at 10. Corners with edge size 0 stay 0.
    If AppState.MainWindow.ChB_EdgeRandom.IsChecked Then
      If RandomSeed.NextDouble > 0.85 Then
        Step2 = (RandomSeed.NextDouble * Rand_Step) + Rand_Bias
      Else
        Step2 = 1.0
      End If
      RadiusTL = Math.Min(Step2 * EdgeTL, BrickHeight / 2)

      If RandomSeed.NextDouble > 0.85 Then
        Step2 = (RandomSeed.NextDouble * Rand_Step) + Rand_Bias
      Else
        Step2 = 1.0
      End If
      RadiusTR = Math.Min(Step2 * EdgeTR, BrickHeight / 2)

      If RandomSeed.NextDouble > 0.85 Then
        Step2 = (RandomSeed.NextDouble * Rand_Step) + Rand_Bias
      Else
        Step2 = 1.0
      End If
      RadiusBR = Math.Min(Step2 * EdgeBR, BrickHeight / 2)

      If RandomSeed.NextDouble > 0.85 Then
        Step2 = (RandomSeed.NextDouble * Rand_Step) + Rand_Bias
      Else
        Step2 = 1.0
      End If
      RadiusBL = Math.Min(Step2 * EdgeBL, BrickHeight / 2)

    Else
      ' Without random variation, each radius equals its edge size and is not capped.
      RadiusTL = EdgeTL
      RadiusTR = EdgeTR
      RadiusBR = EdgeBR
      RadiusBL = EdgeBL

    End If


    ' The fill outline is traced clockwise from the top-left: top edge, TR corner, right edge, BR,
    ' bottom, BL, left edge, TL. Every segment is created unstroked because all strokes are drawn
    ' separately later.
    Dim BrickStack As New Media.PathFigure
    BrickStack.StartPoint = New System.Windows.Point(RadiusTL + dX, 0.0 + dY - ShiftTL)
    BrickStack.Segments.Add(New Media.LineSegment(New Point(BrickWidth - RadiusTR + dX, 0.0 + dY - ShiftTR), False))

    ' The arc size equals the radius, so the arc is circular and its 90-degree rotation has no
    ' visible effect. A clockwise small arc matches the tracing direction.
    If Rounding And EdgeOnTR And EdgeSize > 0 Then
      BrickStack.Segments.Add(New Media.ArcSegment(New Point(BrickWidth + dX, RadiusTR + dY - ShiftTR),
                                                   New Size(RadiusTR, RadiusTR),
                                                   90.0, False, Media.SweepDirection.Clockwise, True))
    ElseIf Fase And EdgeOnTR And EdgeSize > 0 Then
      BrickStack.Segments.Add(New Media.LineSegment(New Point(BrickWidth + dX, RadiusTR + dY - ShiftTR), False))
    End If

    ' The right edge runs downward. ShiftTR lifts its top end and ShiftBR lowers its bottom end.
    BrickStack.Segments.Add(New Media.LineSegment(New Point(BrickWidth + dX, BrickHeight - RadiusBR + dY + ShiftBR), False))

    If Rounding And EdgeOnBR And EdgeSize > 0 Then
      BrickStack.Segments.Add(New Media.ArcSegment(New Point(BrickWidth - RadiusBR + dX, BrickHeight + dY + ShiftBR),
                                                   New Size(RadiusBR, RadiusBR),
                                                   90.0, False, Media.SweepDirection.Clockwise, True))
    ElseIf Fase And EdgeOnBR And EdgeSize > 0 Then
      BrickStack.Segments.Add(New Media.LineSegment(New Point(BrickWidth - RadiusBR + dX, BrickHeight + dY + ShiftBR), False))

    End If

    ' The bottom edge runs right to left, ending where the bottom-left corner begins.
    BrickStack.Segments.Add(New Media.LineSegment(New Point(RadiusBL + dX, BrickHeight + dY + ShiftBL), False))

    If Rounding And EdgeOnBL And EdgeSize > 0 Then
      BrickStack.Segments.Add(New Media.ArcSegment(New Point(dX, BrickHeight - RadiusBL + dY + ShiftBL),
                                                   New Size(RadiusBL, RadiusBL),
                                                   90.0, False,
                                                   Media.SweepDirection.Clockwise,
                                                   True))
    ElseIf Fase And EdgeOnBL And EdgeSize > 0 Then
      BrickStack.Segments.Add(New Media.LineSegment(New Point(dX, BrickHeight - RadiusBL + dY + ShiftBL), False))
    End If


    ' The left edge runs upward. If the top-left corner adds nothing, closing the figure supplies
    ' the last diagonal back to StartPoint.
    BrickStack.Segments.Add(New Media.LineSegment(New Point(dX, RadiusTL + dY - ShiftTL), False))

    If Rounding And EdgeOnTL And EdgeSize > 0 Then
      BrickStack.Segments.Add(New Media.ArcSegment(New Point(RadiusTL + dX, dY - ShiftTL),
                                                   New Size(RadiusTL, RadiusTL),
                                                   90.0, False,
                                                   Media.SweepDirection.Clockwise,
                                                   True))
    ElseIf Fase And EdgeOnTL And EdgeSize > 0 Then
      BrickStack.Segments.Add(New Media.LineSegment(New Point(RadiusTL + dX, dY - ShiftTL), False))
    End If


    ' Filled and closed, so the image brush covers the whole outline, including the implicit
    ' closing segment.
    BrickStack.IsFilled = True
    BrickStack.IsClosed = True
    Dim BrickStackGeometry As New Media.PathGeometry
    BrickStackGeometry.Figures.Add(BrickStack)

    ' Only the fill is drawn here, with no pen. The contour strokes are layered on top of it
    ' below.
    DrawingContext.DrawGeometry(VBrush, Nothing, BrickStackGeometry)

    ' The illumination slider value is passed unchanged to all eight contour pens.
    Dim Illumination As Int16 = CShort(AppState.MainWindow.Sld_Ilum.Value)

    ' Each side has two end points, named side first: LB is the left side's bottom end, TR is the
    ' top side's right end. They repeat the fill outline's coordinates.
    Dim LB As New Point(dX, BrickHeight - RadiusBL + dY + ShiftBL)
    Dim LT As New Point(dX, RadiusTL + dY - ShiftTL)
    Dim TL As New Point(RadiusTL + dX, dY - ShiftTL)
    Dim TR As New Point(BrickWidth - RadiusTR + dX, dY - ShiftTR)
    Dim RT As New Point(BrickWidth + dX, RadiusTR + dY - ShiftTR)
    Dim RB As New Point(BrickWidth + dX, BrickHeight - RadiusBR + dY + ShiftBR)
    Dim BR As New Point(BrickWidth - RadiusBR + dX, BrickHeight + dY + ShiftBR)
    Dim BL As New Point(RadiusBL + dX, BrickHeight + dY + ShiftBL)

    Dim LineLeft As Boolean
    Dim LineTop As Boolean
    Dim LineRight As Boolean
    Dim LineBottom As Boolean
    Dim ContourL As Boolean
    Dim ContourT As Boolean
    Dim ContourR As Boolean
    Dim ContourB As Boolean

    ' A side is stroked only when it is not hidden and still has positive length after its corners
    ' are trimmed. With BrickHeight 20, both left radii 10 and no shifts, LB.Y equals LT.Y, so no
    ' left line is drawn. The contour flag keeps its default False when the side is hidden.
    If HideLeft Then
      LineLeft = False
    Else
      LineLeft = LB.Y > LT.Y
      ContourL = ContourSides
    End If

    ' These repeat the fill pass's corner conditions, so each corner stroke matches the shape that
    ' was filled.
    Dim RoundTL As Boolean = Rounding And EdgeOnTL And EdgeSize > 0
    Dim FaseTL As Boolean = Fase And EdgeOnTL And EdgeSize > 0

    If HideTop Then
      LineTop = False
    Else
      LineTop = TR.X > TL.X
      ' Top and bottom contours are enabled by either ContourTopBottom or Apparellment. The sides
      ' use ContourSides alone.
      ContourT = ContourTopBottom Or Apparellment
    End If

    Dim RoundTR As Boolean = Rounding And EdgeOnTR And EdgeSize > 0
    Dim FaseTR As Boolean = Fase And EdgeOnTR And EdgeSize > 0

    If HideRight Then
      LineRight = False
    Else
      LineRight = RB.Y > RT.Y
      ContourR = ContourSides
    End If

    Dim RoundBR As Boolean = Rounding And EdgeOnBR And EdgeSize > 0
    Dim FaseBR As Boolean = Fase And EdgeOnBR And EdgeSize > 0

    If HideBottom Then
      LineBottom = False
    Else
      LineBottom = BR.X > BL.X
      ContourB = ContourTopBottom Or Apparellment
    End If

    Dim RoundBL As Boolean = Rounding And EdgeOnBL And EdgeSize > 0
    Dim FaseBL As Boolean = Fase And EdgeOnBL And EdgeSize > 0


    ' --------------------------------------------------------------------------------------------------------
    ' Setup dels generadors de patrons dels contours de tots els corners de la peça
    ' --------------------------------------------------------------------------------------------------------
    Dim Cutting_Left As Class_ContourPen = CreateContourPen(NormalizeAngle(Angle, 225), Illumination, ContourWidth, ContourL, False, False, CBool(AppState.MainWindow.ChB_VariateContour.IsChecked))
    ' Together with the left pen above, the pens step around the brick in 45-degree offsets from
    ' Angle: left 225, TL 270, top 315, TR 0, right 45, BR 90, bottom 135, BL 180. Each corner pen
    ' shares the contour flag of the side that precedes it clockwise. Apparellment is passed in
    ' one argument slot for the top pair and in the other for the bottom pair.
    Dim Cutting_TL As Class_ContourPen = CreateContourPen(NormalizeAngle(Angle, 270), Illumination, ContourWidth, ContourL, False, False, CBool(AppState.MainWindow.ChB_VariateContour.IsChecked))
    Dim Cutting_Top As Class_ContourPen = CreateContourPen(NormalizeAngle(Angle, 315), Illumination, ContourWidth, ContourT, False, Apparellment, CBool(AppState.MainWindow.ChB_VariateContour.IsChecked))
    Dim Cutting_TR As Class_ContourPen = CreateContourPen(NormalizeAngle(Angle, 0), Illumination, ContourWidth, ContourT, False, Apparellment, CBool(AppState.MainWindow.ChB_VariateContour.IsChecked))
    Dim Cutting_Right As Class_ContourPen = CreateContourPen(NormalizeAngle(Angle, 45), Illumination, ContourWidth, ContourR, False, False, CBool(AppState.MainWindow.ChB_VariateContour.IsChecked))
    Dim Cutting_BR As Class_ContourPen = CreateContourPen(NormalizeAngle(Angle, 90), Illumination, ContourWidth, ContourR, False, False, CBool(AppState.MainWindow.ChB_VariateContour.IsChecked))
    Dim Cutting_Bottom As Class_ContourPen = CreateContourPen(NormalizeAngle(Angle, 135), Illumination, ContourWidth, ContourB, Apparellment, False, CBool(AppState.MainWindow.ChB_VariateContour.IsChecked))
    Dim Cutting_BL As Class_ContourPen = CreateContourPen(NormalizeAngle(Angle, 180), Illumination, ContourWidth, ContourB, Apparellment, False, CBool(AppState.MainWindow.ChB_VariateContour.IsChecked))


    ' --------------------------------------------------------------------------------------------------------
    ' Deslocament dels vèrtexos del contorn
    ' --------------------------------------------------------------------------------------------------------
    Dim DrawLB As Point
    Dim DrawLT As Point
    Dim DrawTL As Point
    Dim DrawTR As Point
    Dim DrawRT As Point
    Dim DrawRB As Point
    Dim DrawBR As Point
    Dim DrawBL As Point

    ' When a side's pen reports a Light contour, both ends of that side move inward by
    ' HalfContour. With ContourWidth 4, the left stroke is centred on dX + 2 and covers dX to dX +
    ' 4. The corners then connect these displaced ends.
    If Cutting_Left.Contour = ContourType.Light Then
      DrawLB = New Point(LB.X + HalfContour, LB.Y)
      DrawLT = New Point(LT.X + HalfContour, LT.Y)
    Else
      DrawLB = LB
      DrawLT = LT
    End If

    If Cutting_Top.Contour = ContourType.Light Then
      DrawTL = New Point(TL.X, TL.Y + HalfContour)
      DrawTR = New Point(TR.X, TR.Y + HalfContour)
    Else
      DrawTL = TL
      DrawTR = TR
    End If

    If Cutting_Right.Contour = ContourType.Light Then
      DrawRT = New Point(RT.X - HalfContour, RT.Y)
      DrawRB = New Point(RB.X - HalfContour, RB.Y)
    Else
      DrawRT = RT
      DrawRB = RB
    End If

    If Cutting_Bottom.Contour = ContourType.Light Then
      DrawBR = New Point(BR.X, BR.Y - HalfContour)
      DrawBL = New Point(BL.X, BL.Y - HalfContour)
    Else
      DrawBR = BR
      DrawBL = BL
    End If


    ' Arc sizes come from the displaced endpoints, so a corner between a lit edge and an unlit
    ' edge becomes elliptical. With RadiusTL 10, HalfContour 2 and only the left edge lit, the size is 8
    ' by 10.
    Dim CornerTL As New Size(Math.Abs(DrawLT.X - DrawTL.X), Math.Abs(DrawLT.Y - DrawTL.Y))
    Dim CornerTR As New Size(Math.Abs(DrawTR.X - DrawRT.X), Math.Abs(DrawTR.Y - DrawRT.Y))
    Dim CornerBR As New Size(Math.Abs(DrawRB.X - DrawBR.X), Math.Abs(DrawRB.Y - DrawBR.Y))
    Dim CornerBL As New Size(Math.Abs(DrawBL.X - DrawLB.X), Math.Abs(DrawBL.Y - DrawLB.Y))


    ' Each stroke gets its own figure and geometry so it can use its own pen. Reusing the fill's
    ' variables is harmless because the fill has already been drawn.
    If LineLeft Then
      BrickStack = New Media.PathFigure
      BrickStack.StartPoint = DrawLB
      BrickStack.Segments.Add(New Media.LineSegment(DrawLT, True))
      BrickStackGeometry = New Media.PathGeometry
      BrickStackGeometry.Figures.Add(BrickStack)
      DrawingContext.DrawGeometry(Nothing, Cutting_Left.CPen, BrickStackGeometry)
    End If


    ' The top-left corner stroke runs clockwise from the left side's top end to the top side's
    ' left end, matching the fill's direction.
    If RoundTL Or FaseTL Then
      BrickStack = New Media.PathFigure
      BrickStack.StartPoint = DrawLT

      If RoundTL Then
        ' On each lit side the corner extent shrinks by HalfContour. When either extent drops below half
        ' the radius, a straight line in the corner's own pen replaces the arc. For example, a
        ' radius of 6 with ContourWidth 8 gives HalfContour 4 and an extent of 2, which is below 3.
        If (CornerTL.Width < (RadiusTL / 2)) Or (CornerTL.Height < (RadiusTL / 2)) Then

          BrickStack.Segments.Add(New Media.LineSegment(DrawTL, True))
          Cutting_color = Cutting_TL.CPen

        Else
          ' The gradient's 90-degree angle runs from the top pen's colour to the left pen's colour
          ' across the arc's bounding box. The colour therefore blends along the bend between the
          ' two sides.
          Cutting_color = New Media.Pen(New Media.LinearGradientBrush(Cutting_Top.CColor, Cutting_Left.CColor, 90),
                                        ContourWidth)

          BrickStack.Segments.Add(New Media.ArcSegment(DrawTL,
                                                       CornerTL,
                                                       90.0,
                                                       False,
                                                       Media.SweepDirection.Clockwise,
                                                       True))

        End If


      ElseIf FaseTL Then
        BrickStack.Segments.Add(New Media.LineSegment(DrawTL, True))
      End If

      BrickStackGeometry = New Media.PathGeometry
      BrickStackGeometry.Figures.Add(BrickStack)

      ' Cutting_color was set by whichever rounding branch ran above, so it is only read when
      ' RoundTL holds.
      If RoundTL Then
        DrawingContext.DrawGeometry(Nothing, Cutting_color, BrickStackGeometry)
      End If

      ' Chamfered corners use the corner's own pen rather than a blend of its neighbours.
      If FaseTL Then
        DrawingContext.DrawGeometry(Nothing, Cutting_TL.CPen, BrickStackGeometry)
      End If

    End If


    If LineTop Then
      BrickStack = New Media.PathFigure
      BrickStack.StartPoint = DrawTL
      BrickStack.Segments.Add(New Media.LineSegment(DrawTR, True))
      BrickStackGeometry = New Media.PathGeometry
      BrickStackGeometry.Figures.Add(BrickStack)
      DrawingContext.DrawGeometry(Nothing, Cutting_Top.CPen, BrickStackGeometry)
    End If


    ' The top-right corner follows the same pattern, from DrawTR to DrawRT, with a gradient from
    ' the top colour to the right colour.
    If RoundTR Or FaseTR Then
      BrickStack = New Media.PathFigure
      BrickStack.StartPoint = DrawTR

      If RoundTR Then
        If (CornerTR.Width < (RadiusTR / 2)) Or (CornerTR.Height < (RadiusTR / 2)) Then

          BrickStack.Segments.Add(New Media.LineSegment(DrawRT, True))
          Cutting_color = Cutting_TR.CPen

        Else
          Cutting_color = New Media.Pen(New Media.LinearGradientBrush(Cutting_Top.CColor, Cutting_Right.CColor, 90),
                                        ContourWidth)

          BrickStack.Segments.Add(New Media.ArcSegment(DrawRT,
                                                       CornerTR,
                                                       90.0,
                                                       False,
                                                       Media.SweepDirection.Clockwise,
                                                       True))

        End If

      ElseIf FaseTR Then
        BrickStack.Segments.Add(New Media.LineSegment(DrawRT, True))
      End If


      BrickStackGeometry = New Media.PathGeometry
      BrickStackGeometry.Figures.Add(BrickStack)

      If RoundTR Then
        DrawingContext.DrawGeometry(Nothing, Cutting_color, BrickStackGeometry)
      End If

      If FaseTR Then
        DrawingContext.DrawGeometry(Nothing, Cutting_TR.CPen, BrickStackGeometry)
      End If

    End If

    ' The right side is stroked downward, between the possibly displaced right-side ends.
    If LineRight Then
      BrickStack = New Media.PathFigure
      BrickStack.StartPoint = DrawRT
      BrickStack.Segments.Add(New Media.LineSegment(DrawRB, True))
      BrickStackGeometry = New Media.PathGeometry
      BrickStackGeometry.Figures.Add(BrickStack)
      DrawingContext.DrawGeometry(Nothing, Cutting_Right.CPen, BrickStackGeometry)
    End If

    ' The bottom-right corner runs from DrawRB to DrawBR, blending the right colour into the
    ' bottom colour when it stays an arc.
    If RoundBR Or FaseBR Then
      BrickStack = New Media.PathFigure
      BrickStack.StartPoint = DrawRB

      If RoundBR Then
        If (CornerBR.Width < (RadiusBR / 2)) Or (CornerBR.Height < (RadiusBR / 2)) Then
          BrickStack.Segments.Add(New Media.LineSegment(DrawBR, True))
          Cutting_color = Cutting_BR.CPen
        Else

          Cutting_color = New Media.Pen(New Media.LinearGradientBrush(Cutting_Right.CColor, Cutting_Bottom.CColor, 90),
                                        ContourWidth)

          BrickStack.Segments.Add(New Media.ArcSegment(DrawBR,
                                                       CornerBR,
                                                       90.0,
                                                       False,
                                                       Media.SweepDirection.Clockwise,
                                                       True))

        End If
      ElseIf FaseBR Then
        BrickStack.Segments.Add(New Media.LineSegment(DrawBR, True))
      End If


      BrickStackGeometry = New Media.PathGeometry
      BrickStackGeometry.Figures.Add(BrickStack)

      If RoundBR Then
        DrawingContext.DrawGeometry(Nothing, Cutting_color, BrickStackGeometry)
      End If

      If FaseBR Then
        DrawingContext.DrawGeometry(Nothing, Cutting_BR.CPen, BrickStackGeometry)
      End If
    End If

    ' The bottom side is stroked from right to left with the bottom pen.
    If LineBottom Then
      BrickStack = New Media.PathFigure
      BrickStack.StartPoint = DrawBR
      BrickStack.Segments.Add(New Media.LineSegment(DrawBL, True))
      BrickStackGeometry = New Media.PathGeometry
      BrickStackGeometry.Figures.Add(BrickStack)
      DrawingContext.DrawGeometry(Nothing, Cutting_Bottom.CPen, BrickStackGeometry)
    End If

    ' The bottom-left corner closes the stroke loop from DrawBL back to DrawLB, blending the left
    ' colour and the bottom colour.
    If RoundBL Or FaseBL Then
      BrickStack = New Media.PathFigure
      BrickStack.StartPoint = DrawBL

      If RoundBL Then
        If (CornerBL.Width < (RadiusBL / 2)) Or (CornerBL.Height < (RadiusBL / 2)) Then
          BrickStack.Segments.Add(New Media.LineSegment(DrawLB, True))
          Cutting_color = Cutting_BL.CPen
        Else
          Cutting_color = New Media.Pen(New Media.LinearGradientBrush(Cutting_Left.CColor, Cutting_Bottom.CColor, 90),
                                        ContourWidth)

          BrickStack.Segments.Add(New Media.ArcSegment(DrawLB,
                                                       CornerBL,
                                                       90.0,
                                                       False,
                                                       Media.SweepDirection.Clockwise,
                                                       True))

        End If

      ElseIf FaseBL Then
        BrickStack.Segments.Add(New Media.LineSegment(DrawLB, True))
      End If


      BrickStackGeometry = New Media.PathGeometry
      BrickStackGeometry.Figures.Add(BrickStack)

      If RoundBL Then
        DrawingContext.DrawGeometry(Nothing, Cutting_color, BrickStackGeometry)
      End If

      If FaseBL Then
        DrawingContext.DrawGeometry(Nothing, Cutting_BL.CPen, BrickStackGeometry)
      End If

    End If

    ' The context is never closed here, so the caller can keep drawing on it and must close it
    ' afterwards.
    Return DrawingContext
  End Function

End Module
End Namespace
