' Picks a color and alpha for a contour line from the edge's direction relative to a light
' direction, then wraps the result in pen or brush objects. ChooseContour and
' CreateContourPenFromPoints both use IsLightSide to decide which side of the light the edge
' faces. They then pick the app-wide default light or shadow color and pass it to
' ComputeContourColor, which scales alpha by how close the edge is to perpendicular to the light.
' ChooseContour returns an ArrayList holding the color and then the kind, which CreateContourPen
' and CreateContourBrush unpack by position. VaryColor randomly darkens shadow colors and changes
' their alpha, using the two module-level Random instances.
Imports System.Windows
Imports System.Windows.Media
Imports Brick
Namespace App.ImageProcessing
Partial Module BrickWallRenderer

    ''' <summary>
    ''' Used only to pick which of the three branches VaryColor takes.
    ''' </summary>
    Private _rngSecondary As New Random
    ''' <summary>
    ''' Supplies the random magnitudes VaryColor uses for its alpha and darkening changes.
    ''' </summary>
    Private _amountRandom As New Random

#Region " #contour pen from contour item "
    Public Function CreateContourPen(ByVal angle As Double, ByVal lightAngle As Short, ByVal thickness As Double, Optional ByVal limitAlpha As Boolean = False, Optional ByVal forceLight As Boolean = False, Optional ByVal forceShadow As Boolean = False, Optional ByVal varyShadow As Boolean = False) As Class_ContourPen
        Dim contour As ArrayList = ChooseContour(angle, lightAngle, thickness, limitAlpha, forceLight, forceShadow, varyShadow)
        ' Item 0 is the color and item 1 is the kind, in the order ChooseContour adds them.
        Return New Class_ContourPen(New Pen(New SolidColorBrush(CType(contour.Item(0), Color)), thickness), CType(contour.Item(1), Class_ContourPen.ContourType), CType(contour.Item(0), Color))
    End Function

    Public Function CreateContourBrush(ByVal angle As Double, ByVal lightAngle As Short, ByVal thickness As Double, Optional ByVal limitAlpha As Boolean = False, Optional ByVal forceLight As Boolean = False, Optional ByVal forceShadow As Boolean = False, Optional ByVal varyShadow As Boolean = False) As Class_ContourBrush
        Dim contour As ArrayList = ChooseContour(angle, lightAngle, thickness, limitAlpha, forceLight, forceShadow, varyShadow)
        ' The kind is stored as a Class_ContourPen.ContourType and converted here to the brush
        ' class's ContourType.
        Return New Class_ContourBrush(New SolidColorBrush(CType(contour.Item(0), Color)), CType(contour.Item(1), Class_ContourBrush.ContourType), CType(contour.Item(0), Color))
    End Function

    Public Function ChooseContour(ByVal angle As Double, ByVal lightAngle As Short, Optional ByVal thickness As Double = 1.0, Optional ByVal limitAlpha As Boolean = False, Optional ByVal forceLight As Boolean = False, Optional ByVal forceShadow As Boolean = False, Optional ByVal varyShadow As Boolean = False) As ArrayList
        Dim result As New ArrayList
        Dim contourColor As Color
        Dim kind As Class_ContourPen.ContourType
        Dim lightColor As Color
        Dim shadowColor As Color
        ' Only the shadow color is varied, with the slider value as the amount, and only for a
        ' positive thickness. The light color is the default in both branches.
        If (varyShadow And thickness > 0) Then lightColor = Helpers.AppState.DefaultContouSolidColorLight : shadowColor = VaryColor(Helpers.AppState.DefaultContouSolidColorShadow, Helpers.AppState.MainWindow.Sld_CVGrade.Value) Else lightColor = Helpers.AppState.DefaultContouSolidColorLight : shadowColor = Helpers.AppState.DefaultContouSolidColorShadow
        ' Forced contours use the fixed angles 90 and 45, a difference of 45 degrees, so
        ' ComputeContourColor gives a weight of 0.5.
        If forceLight Then kind = Class_ContourPen.ContourType.Light : contourColor = ComputeContourColor(90, 45, lightColor, kind, limitAlpha) : GoTo l_Return
        If forceShadow Then kind = Class_ContourPen.ContourType.Shadow : contourColor = ComputeContourColor(90, 45, shadowColor, kind, limitAlpha) : GoTo l_Return
        If IsLightSide(angle, lightAngle) Then kind = Class_ContourPen.ContourType.Light : contourColor = ComputeContourColor(angle, lightAngle, lightColor, kind, limitAlpha) Else kind = Class_ContourPen.ContourType.Shadow : contourColor = ComputeContourColor(angle, lightAngle, shadowColor, kind, limitAlpha)
l_Return:
        result.Add(contourColor)
        result.Add(kind)
        Return result
    End Function

    Private Function VaryColor(ByVal source As Color, Optional ByVal amount As Double = 0.3) As Color
        Dim choice As Short
        Dim alpha As Byte
        Dim blue As Byte
        Dim green As Byte
        Dim factor As Double
        choice = CShort(_rngSecondary.Next(1, 10))
        Dim result As Color = New Color
        alpha = source.A
        Dim red As Byte = source.R
        green = source.G
        blue = source.B
        Dim redBase As Byte
        Dim greenBase As Byte
        Dim blueBase As Byte
        Dim sign As Short
        ' Next(1, 10) returns 1 to 9. For 6 to 9, alpha shrinks to a random fraction of at most
        ' amount. For 1 to 4, alpha is raised to 128 plus up to 128*amount. For 5, the color is
        ' returned unchanged.
        If (choice > 5) Then alpha = CByte(alpha * _amountRandom.NextDouble * amount) Else If (choice < 5) Then alpha = CByte(128 + 128 * _amountRandom.NextDouble * amount) Else Return source
        redBase = red
        greenBase = green
        blueBase = blue
        sign = -1
        ' The factor is negative, between -amount and 0, so the next three lines can only darken
        ' each channel.
        factor = (_amountRandom.NextDouble * amount) * sign
        red = CByte(red + (redBase * factor))
        green = CByte(green + (greenBase * factor))
        blue = CByte(blue + (blueBase * factor))
        ' Worked example: amount 0.3, red 200 and a draw of 0.5 give a factor of -0.15. That
        ' yields red 170, then 170*0.7 = 119.
        red = CByte(red * (1.0 - amount))
        green = CByte(green * (1.0 - amount))
        blue = CByte(blue * (1.0 - amount))
        result = Color.FromArgb(alpha, red, green, blue)
        Return result
    End Function

    Public Function CreateContourPenFromPoints(ByVal startPoint As Point, ByVal endPoint As Point, ByVal lightAngle As Short, ByVal thickness As Double, Optional ByVal limitAlpha As Boolean = False) As Class_ContourPen
        Dim angle As Double
        Dim brush As SolidColorBrush
        Dim contourColor As Color
        Dim kind As Class_ContourPen.ContourType
        Dim dx As Double = endPoint.X - startPoint.X
        Dim dy As Double = endPoint.Y - startPoint.Y
        ' A zero-length segment gets slope 0 and angle 0. With dx 0 and dy nonzero, Double
        ' division gives infinity and Atan gives plus or minus 90.
        Dim slope As Double = If(dx = 0 And dy = 0, 0, dy / dx)
        angle = System.Math.Atan(slope) * 180 / Math.PI
        ' Atan only covers -90 to 90, so this block shifts the angle into its quadrant. For
        ' example, (-1,1) gives -45, which becomes 135, and (1,-1) gives -45, which becomes 315.
        If (dx >= 0 And dy >= 0) Then
        ElseIf (dx <= 0 And dy >= 0) Then
            angle = NormalizeAngle(180, angle)
        ElseIf (dx <= 0 And dy <= 0) Then
            angle = NormalizeAngle(180, angle)
        ElseIf (dx >= 0 And dy <= 0) Then
            angle = NormalizeAngle(360, angle)
        End If
        If IsLightSide(angle, lightAngle) Then kind = Class_ContourPen.ContourType.Light : contourColor = ComputeContourColor(angle, lightAngle, Helpers.AppState.DefaultContouSolidColorLight, kind, limitAlpha) Else kind = Class_ContourPen.ContourType.Shadow : contourColor = ComputeContourColor(angle, lightAngle, Helpers.AppState.DefaultContouSolidColorShadow, kind, limitAlpha)
        brush = New SolidColorBrush(contourColor)
        Return New Class_ContourPen(New Pen(brush, thickness), kind, contourColor)
    End Function

    Public Function ComputeContourColor(ByVal angle As Double, ByVal lightAngle As Double, ByVal baseColor As Color, ByVal kind As Class_ContourPen.ContourType, Optional ByVal limitAlpha As Boolean = False) As Color
        Dim weight As Double
        Dim result As Color = New Color
        Dim difference As Double
        Dim lightMinimum As Double = 0.3
        Dim shadowMinimum As Double = 0.4
        ' Both angles are mapped to -180..180 so the absolute difference stays within 360.
        ' Anything over 180 is then folded back by 180, into 0..180.
        If lightAngle > 180 Then lightAngle -= 360
        If angle > 180 Then angle -= 360
        difference = angle - lightAngle
        difference = System.Math.Abs(difference)
        If difference > 180 Then difference -= 180
        ' The weight is 0 when the edge is parallel to the light and 1 when it is perpendicular,
        ' with a linear ramp in between. For example, a difference of 45 or 135 gives 0.5.
        If difference Mod 180 = 0 Then
            weight = 0
        ElseIf difference Mod 90 = 0 Then
            weight = 1
        ElseIf difference > 90 Then
            weight = System.Math.Abs(90 - difference Mod 90) / 90
        Else
            weight = 1 - System.Math.Abs(90 - difference Mod 90) / 90
        End If
        result = baseColor
        ' Alpha is scaled from the minimum (0.3 for light, 0.4 for shadow) up to full. For
        ' example, a base alpha of 255 on the light side with weight 0.5 gives 255*0.65, which
        ' rounds to 166.
        If kind = Class_ContourPen.ContourType.Light Then result.A = CByte(baseColor.A * ((1 - lightMinimum) * weight + lightMinimum)) Else result.A = CByte(baseColor.A * ((1 - shadowMinimum) * weight + shadowMinimum))
        If limitAlpha Then result.A = CByte(Math.Min(50, result.A))
        Return result
    End Function

    ''' <summary>
    ''' Wraps the sum by a single turn only. A result of exactly 360 is kept, and sums beyond plus
    ''' or minus 720 stay out of range.
    ''' </summary>
    Public Function NormalizeAngle(ByVal baseAngle As Double, ByVal offset As Double) As Double
        Dim result As Double
        result = baseAngle + offset
        If result > 360 Then
            result -= 360
        ElseIf result < 0 Then
            result += 360
        End If
        Return result
    End Function

    ''' <summary>
    ''' The light side is the half-turn from lightAngle to lightAngle+180. Negative inputs are
    ''' shifted up by one turn first.
    ''' </summary>
    Public Function IsLightSide(ByVal angle As Double, ByVal lightAngle As Double) As Boolean
        Dim result As Boolean = False
        If angle < 0 Then angle += 360
        If lightAngle < 0 Then lightAngle += 360
        If angle >= lightAngle And angle <= lightAngle + 180 Then
            result = True
        ElseIf lightAngle + 180 > 360 And angle <= NormalizeAngle(lightAngle, 180) Then
            result = True
        End If
        Return result
    End Function

#End Region

End Module
End Namespace
