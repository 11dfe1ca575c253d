Imports Brick
Imports Xunit

Public Class StructureTests

    <Fact>
    Public Sub DefinitionParsesRowsAndWrapsItsCursors()
        Dim Def As New Class_StructDefinition("Test", "1.5,2|3;4,4")
        Assert.Equal(2, Def.Rows)
        Assert.Equal(1.5, Def.StartDelta)
        Assert.Equal(2.0, Def.Length)
        Def.NextLength()
        Assert.Equal(3.0, Def.Length)
        Def.NextLength()
        Assert.Equal(2.0, Def.Length)
        Assert.Equal(3.0, Def.PreviousLength)
        Def.NextRow()
        Assert.Equal(4.0, Def.StartDelta)
        Assert.Equal(New List(Of Double) From {2, 3}, Def.Previous_Cycle)
        Def.NextRow()
        Assert.Equal(0, Def.RowIndex)
    End Sub

    <Fact>
    Public Sub RowDataTakesAQuarterForAnUnreadablePart()
        Assert.Equal(New List(Of Double) From {1, 0.25, 2}, New RowData(0, "1|x|2").Cycle)
    End Sub

    Private Shared Function Build(ByVal Closure As Class_StructureRuns.WallClosure) As Class_StructureRuns
        ' Width 106 with joint 2 gives a module of (106 - 6) / 4 + 2 = 27.
        Dim Runs As New Class_StructureRuns(Closure, 2, 106, 600, New Class_StructDefinition("Running Bond", "4,4;2,4"))
        Assert.True(Runs.StructureWidth > 0)
        Return Runs
    End Function

    <Fact>
    Public Sub RowsStartWithTheirDeltaInModules()
        Dim Runs As Class_StructureRuns = Build(Class_StructureRuns.WallClosure.MatchingEdge)
        Assert.Equal(0.0, Runs(0)(0))
        Assert.Equal(4 * 27.0, Runs(0)(1))
        Assert.Equal(2 * 27.0, Runs(1)(1))
        ' Symetric rows open with one joint as their tile-able offset.
        Assert.Equal(2.0, Build(Class_StructureRuns.WallClosure.Symetric)(0)(0))
    End Sub

    ''' <summary>
    ''' BuildStructure's rules: the wall takes the whole bricks nearest the target, start pieces
    ''' over four modules alternate from row to row, a row's closing piece does not hang on the row
    ''' before, and the cursors read row 0 once the rows are built.
    ''' </summary>
    <Fact>
    Public Sub RowsFollowTheBondRules()
        Dim Wall As Class_StructureRuns = Build(Class_StructureRuns.WallClosure.MatchingEdge)
        ' 600 / 27 is 22.2 bricks: 22 of them, less one joint.
        Assert.Equal(CShort(22 * 27 - 2), Wall.StructureWidth)
        Assert.Equal(Wall(0)(Wall(0).Count - 1), Wall.EndRun)
        Dim Five As New Class_StructureRuns(Class_StructureRuns.WallClosure.MatchingEdge, 2, 106, 600, New Class_StructDefinition("Bond", "5,4;5,4"))
        Assert.True(Five.StructureWidth > 0)
        Assert.Equal(3 * 27.0, Five(0)(1))
        Assert.Equal(2 * 27.0, Five(1)(1))
        Dim Alone As New Class_StructureRuns(Class_StructureRuns.WallClosure.MatchingEdge, 2, 106, 600, New Class_StructDefinition("Bond", "1,4"))
        Dim After As New Class_StructureRuns(Class_StructureRuns.WallClosure.MatchingEdge, 2, 106, 600, New Class_StructDefinition("Bond", "4,4;1,4"))
        Assert.True(Alone.StructureWidth > 0 And After.StructureWidth > 0)
        Assert.Equal(Alone(0), After(1))
    End Sub

    <Fact>
    Public Sub GetNextRunReportsStartAndEndAndWrapsToRowZero()
        Dim Runs As New Class_StructureRuns(New List(Of List(Of Double)) From {
            New List(Of Double) From {0, 10, 20},
            New List(Of Double) From {5, 30}})
        Assert.Equal(0.0, Runs.GetNextRun)
        Assert.True(Runs.IsStartDelta)
        Assert.Equal(10.0, Runs.GetNextRun)
        Assert.True(Runs.IsStartRun)
        Assert.False(Runs.IsEndRun)
        Assert.Equal(19.0, Runs.GetNextRun(1))
        Assert.False(Runs.IsStartRun)
        Assert.True(Runs.IsEndRun)
        Assert.Equal(5.0, Runs.GetNextRun)
        Assert.False(Runs.IsEndRun)
        Assert.Equal(30.0, Runs.GetNextRun)
        Assert.True(Runs.IsEndRun)
        Assert.Equal(0.0, Runs.GetNextRun)
        Assert.True(Runs.IsStartDelta)
        Assert.Equal(0.0, Runs.ActualRun)
        Assert.Equal(20.0, Runs.EndRun)
        Assert.Null(Runs(5))
    End Sub

    ''' <summary>
    ''' The shipped structure list (read as AppState.ReadStructures reads it): the window shows the
    ''' height options for names holding "Toko" and the overlap and shadow for "Corner", while the
    ''' renderer uses them for "Ridge" and "NGStone", so each name holds both or neither.
    ''' </summary>
    <Fact>
    Public Sub ShippedStructures_NamesMeetTheRendererAndBuildRows()
        For Each Line As String In IO.File.ReadAllLines(IO.Path.Combine(AppContext.BaseDirectory, "Data", "Structures.txt"))
            If Line.Trim = "" Or Line.StartsWith("#") Then Continue For
            Dim Parts() As String = Line.Split("|"c, 3)
            Assert.Equal(Parts(0).Contains("Toko"), Parts(0).Contains("Ridge"))
            Assert.Equal(Parts(0).Contains("Corner"), Parts(0).Contains("NGStone"))
            Assert.True(New Class_StructDefinition(Parts(0), Parts(2)).Rows > 0, Parts(0))
        Next
    End Sub

    <Fact>
    Public Sub ArcFromPitchAndSpan()
        Dim Arc As New Class_ArcSegmentCalc
        Arc.Calculate(20, 100)
        ' Radius 72.5 and a half-angle of about 43.6 degrees around 270, kept as whole numbers.
        Assert.Equal(72, CInt(Arc.Radius))
        Assert.InRange(CInt(Arc.StartAngle), 226, 227)
        Assert.InRange(CInt(Arc.EndAngle), 313, 314)
        ' A pitch above half the span has no arc: radius -1, both angles on the middle.
        Arc.Calculate(60, 100, 90)
        Assert.Equal(-1, CInt(Arc.Radius))
        Assert.Equal(90, CInt(Arc.StartAngle))
        Assert.Equal(90, CInt(Arc.EndAngle))
    End Sub

End Class
