Imports System.Windows

Namespace Brick
Public Class Class_ArcSegmentCalc

    ''' <summary>
    ''' Until Calculate runs, dbAngle is 0, so CalculateSize returns an empty rect unless Angle is
    ''' passed.
    ''' </summary>
    Public Sub New()
        dbRadius = 0
        dbStartAngle = 270
        dbEndAngle = 270
    End Sub

    Private dbRadius, dbStartAngle, dbEndAngle As Double
    Private dbAngle As Double
    Private dbDeltaL As Double
    Private dbHalfSpan As Double

    ''' <summary>
    ''' Pitch is the rise of the arc over a chord of width Span, so Radius = (HalfSpan² + Pitch²) /
    ''' (2·Pitch); the angles are centred on MidAngle.
    ''' </summary>
    Public Sub Calculate(ByVal Pitch As Short, ByVal Span As Short, Optional ByVal MidAngle As Short = 270)

        ' Radius is given such as Pitch is tangent of internal and external arcs
        dbHalfSpan = Span / 2
        ' Example: Span 100, Pitch 20 gives HalfSpan 50 and Delta (2500 - 400) / 40 = 52.5, so
        ' Radius 72.5, half-angle asin(50/72.5) ≈ 43.6°, Start ≈ 226.4 and End ≈ 313.6.
        dbDeltaL = (Math.Pow(dbHalfSpan, 2) - Math.Pow(Pitch, 2)) / (2 * Pitch)

        ' Validate Delta
        If dbDeltaL < 0 Then
            ' Wrong Delta
            ' if it happens draw a relief is maybe better than nothing
            dbRadius = -1
            ' Radius -1 marks a Pitch larger than HalfSpan; dbAngle keeps its previous value.
            dbEndAngle = MidAngle
            dbStartAngle = MidAngle
        Else
            ' Calculate the external radius (and so the Arc Radius)
            dbRadius = dbDeltaL + Pitch
            ' Calculate the angle
            dbAngle = Math.Asin(dbHalfSpan / dbRadius) * 180 / Math.PI
            ' Calculate Start (Clockwise)
            dbStartAngle = MidAngle - dbAngle
            ' Calculate End (Clockwise)
            dbEndAngle = MidAngle + dbAngle
        End If

    End Sub

    ''' <summary>
    ''' Returns the area around the target centre that holds the arc plus margins; Radius -1 and
    ''' Angle 0 mean using the values from Calculate, and only the stored radius is scaled.
    ''' </summary>
    Public Function CalculateSize(ByVal TargetWidth As Short, ByVal TargetHeight As Short, ByVal ArcHeight As Short, _
                                Optional ByVal Scale As Double = 1, Optional ByVal Radius As Short = -1, _
                                 Optional ByVal Angle As Short = 0, Optional ByVal MidAngle As Short = 270, _
                                 Optional ByVal DeltaAngle As Short = 0) As Int32Rect

        ' Calculate X and Y
        ' Angle.
        Dim dbAngle, dbEndAngle, dbBeginAngle As Double
        Dim dbRefAngle As Double

        Dim dbRadius As Double
        Dim dbInnerRadius As Double
        Dim dbStartPoint As Point
        Dim dbEndPoint As Point
        Dim dbInnerStartPoint As Point
        Dim dbInnerEndPoint As Point
        Dim dbCentre As Double
        Dim dbCentreY As Double

        Dim dbXPos As Double
        Dim dbYPos As Double

        If Radius = -1 Then
            dbRadius = Me.dbRadius * Scale
        Else
            dbRadius = Radius
        End If
        ' The inner radius is the larger one: the arc band grows outward by ArcHeight.
        dbInnerRadius = dbRadius + ArcHeight

        If Angle = 0 Then
            dbAngle = Me.dbAngle
        Else
            dbAngle = Angle
        End If

        ' A degenerate arc (radius -1, scaled or not) gives an empty rect rather than a size.
        If dbRadius < 0 Or dbAngle = 0 Then
            Return (New Int32Rect(0, 0, 0, 0))
        End If

        ' Changed to consider the Rotate Angle
        dbCentre = (TargetWidth / 2)
        dbCentreY = TargetHeight / 2

        ' Calculate 00 reference corrected to Angle
        dbRefAngle = 270 - MidAngle
        dbBeginAngle = (dbRefAngle - dbAngle) * (Math.PI / 180)
        dbEndAngle = (dbRefAngle + dbAngle) * (Math.PI / 180)

        ' For each Corner, but then check if de first Arc is visible or not
        ' Start Point
        dbXPos = Math.Sin(dbBeginAngle) * dbRadius
        ' Sqrt always gives a non-negative Y, so each point is folded to one side of the centre;
        ' the branches below pick the sign.
        dbYPos = Math.Sqrt(Math.Pow(dbRadius, 2) - Math.Pow(dbXPos, 2))
        dbStartPoint = New Point(dbXPos, dbYPos)

        ' Start Inner point
        dbXPos = Math.Sin(dbBeginAngle) * dbInnerRadius
        dbYPos = Math.Sqrt(Math.Pow(dbInnerRadius, 2) - Math.Pow(dbXPos, 2))
        dbInnerStartPoint = New Point(dbXPos, dbYPos)

        ' End Point
        dbXPos = Math.Sin(dbEndAngle) * dbRadius
        dbYPos = Math.Sqrt(Math.Pow(dbRadius, 2) - Math.Pow(dbXPos, 2))
        dbEndPoint = New Point(dbXPos, dbYPos)

        ' End Inner Point
        dbXPos = Math.Sin(dbEndAngle) * dbInnerRadius
        dbYPos = Math.Sqrt(Math.Pow(dbInnerRadius, 2) - Math.Pow(dbXPos, 2))
        dbInnerEndPoint = New Point(dbXPos, dbYPos)

        ' Now Check Left and Right
        Dim dbSX, dbSY, dbDX, dbDY As Double

        dbSX = Math.Min(dbStartPoint.X, dbInnerStartPoint.X) + dbCentre
        dbDX = Math.Max(dbEndPoint.X, dbInnerEndPoint.X) + dbCentre

        ' Check Y Coordinate
        If Math.Abs(dbBeginAngle) < Math.PI / 2 And Math.Abs(dbEndAngle) < Math.PI / 2 Then
            ' Both Less
            dbDY = dbCentreY - Math.Max(dbInnerStartPoint.Y, dbInnerEndPoint.Y)
            dbSY = dbCentreY - Math.Min(dbStartPoint.Y, dbEndPoint.Y)
        ElseIf Math.Abs(dbBeginAngle) > Math.PI / 2 And Math.Abs(dbEndAngle) < Math.PI / 2 Then
            ' Start Angle > 90 and End angle < 90
            ' It happens also when StartAngle is 270 and EndAngle is 90
            ' so it is 180, or just like 100 and 300 when we make the delta..
            dbDY = dbCentreY - dbInnerEndPoint.Y
            dbSY = dbCentreY + dbInnerStartPoint.Y
        ElseIf Math.Abs(dbBeginAngle) < Math.PI / 2 And Math.Abs(dbEndAngle) > Math.PI / 2 Then
            ' Start Angle < 90 and End angle > 90
            dbDY = dbCentreY - dbInnerStartPoint.Y
            dbSY = dbCentreY + dbInnerEndPoint.Y
        ElseIf Math.Abs(dbBeginAngle) > Math.PI / 2 And Math.Abs(dbEndAngle) > Math.PI / 2 Then
            ' Both More
            dbDY = dbCentreY + Math.Max(dbInnerStartPoint.Y, dbInnerEndPoint.Y)
            dbSY = dbCentreY + Math.Min(dbStartPoint.Y, dbEndPoint.Y)
        End If

        ' Redesign. If delta 180, set presets
        ' Else adjust to hide truncated corners
        Dim ptWidth, ptHeigth As Short
        ' At DeltaAngle 180 the arc is treated as a half circle: fixed left and top of 0, full
        ' width, and height down to the centre plus 30·Scale.
        If DeltaAngle = 180 Then
            dbSX = 0
            dbDY = 0

            ptWidth = TargetWidth
            ptHeigth = CShort(dbCentreY + 30 * Scale)
        Else
            ' Adjust the Dimensions to include the Points
            dbDY = Math.Min(dbDY - ArcHeight / 2, dbCentreY - (dbInnerRadius + 10 * Scale))
            dbSY = dbSY + 10 * Scale
            dbSX = dbSX - 10 * Scale
            dbDX = dbDX + 10 * Scale

            ' The CInt result goes into a Short, so a size above 32767 throws an
            ' OverflowException.
            ptWidth = CInt(dbDX - dbSX)
            ptHeigth = CInt(dbSY - dbDY)
        End If

        ' Left and top are clamped at 0, but width and height are not reduced to match.
        Return New Int32Rect(Math.Max(0, dbSX), Math.Max(0, dbDY), _
                             ptWidth, ptHeigth)

    End Function

    Public ReadOnly Property Radius() As Short
        Get
            Return Math.Round(dbRadius)
        End Get
    End Property

    Public ReadOnly Property StartAngle() As Short
        Get
            ' Adding 0.5 before rounding keeps the whole-number start inside the arc, so 226.4
            ' becomes 227.
            Return CInt(Math.Round(dbStartAngle + 0.5))
        End Get

    End Property

    Public ReadOnly Property EndAngle() As Short
        Get
            ' Subtracting 0.5 keeps the end inside the arc, so 313.6 becomes 313.
            Return CInt(Math.Round(dbEndAngle - 0.5))
        End Get

    End Property

End Class
End Namespace
