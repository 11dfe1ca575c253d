Imports Brick
Imports Xunit

''' <summary>
''' The runs that RenderBrickWall walks, built as Btn_Start_Click builds them: stone width
''' TB_SWidth 25 and vertical joint TB_GV 2.5 at Sld_Scale 4 (100 and 10 pixels), TB_TW 1024, and
''' the wall as wide as StructureWidth.
''' </summary>
Public Class GenerateTests

    Private Const Joint As Double = 2.5 * 4
    Private Const Width As Short = 25 * 4

    Private Shared Function Build(ByVal Name As String, ByVal Closure As Class_StructureRuns.WallClosure) As Class_StructureRuns
        Return New Class_StructureRuns(Closure, Joint, Width, 1024, New Class_StructDefinition(Name, "4,4;2,4"))
    End Function

    ''' <summary>
    ''' One row as the row path of RenderBrickWall lays it: (left edge, width) of each stone, the
    ''' end stone stretched or cut to the wall's edge as the closure says.
    ''' </summary>
    Private Shared Function WalkRow(ByVal Runs As Class_StructureRuns, ByVal WallWidth As Integer) As List(Of Double())
        Dim Stones As New List(Of Double())
        Dim PosX As Double = Runs.GetNextRun(0)
        Dim RunWidth As Short = CShort(Runs.GetNextRun(Joint))
        Dim IsEndRun As Boolean = False
        Do While Not IsEndRun
            IsEndRun = Runs.IsEndRun
            If IsEndRun Then
                PosX = Math.Round(PosX)
                If Runs.Closure = Class_StructureRuns.WallClosure.TileAble Or Runs.Closure = Class_StructureRuns.WallClosure.MatchingEdge Or Runs.Closure = Class_StructureRuns.WallClosure.Cut Then
                    RunWidth = CShort(WallWidth - PosX)
                Else
                    RunWidth = CShort(WallWidth - (PosX + Joint))
                End If
            End If
            Stones.Add({PosX, RunWidth})
            PosX = PosX + Runs.ActualRun(0)
            If Not IsEndRun Then RunWidth = CShort(Runs.GetNextRun(Joint))
        Loop
        Return Stones
    End Function

    ''' <summary>
    ''' Every stone the renderer copies the target under must lie inside the wall, or CroppedBitmap
    ''' fails and the render stops; an end stone of no width is not drawn.
    ''' </summary>
    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    <InlineData(2)>
    <InlineData(3)>
    <InlineData(4)>
    <InlineData(5)>
    Public Sub PlainBond_EveryStoneLiesInsideTheWall(ByVal Closure As Integer)
        ' Every WallClosure, by number (theories with arguments of the program's types are not found).
        Dim Runs As Class_StructureRuns = Build("Running Bond", CType(Closure, Class_StructureRuns.WallClosure))
        Dim WallWidth As Integer = Runs.StructureWidth
        For Row As Integer = 1 To 4
            Dim Stones As List(Of Double()) = WalkRow(Runs, WallWidth)
            Assert.True(Stones.Count > 1)
            For Each Stone As Double() In Stones.Take(Stones.Count - 1)
                Assert.InRange(Stone(0), 0, WallWidth - Stone(1) - Joint)
            Next
            Assert.True(Stones.Last()(1) > 0)
            Assert.InRange(Stones.Last()(0) + Stones.Last()(1), 0, WallWidth)
        Next
    End Sub

    ''' <summary>
    ''' MatchingEdge: the start stone cuts the end stone's texture from beside its own, EndRun(joint)
    ''' wide, so the end stone must be that wide for the two edges of the wall to meet.
    ''' </summary>
    <Fact>
    Public Sub PlainBond_MatchingEdge_EndStoneIsTheWidthTheStartStoneCutItsEdgeFor()
        Dim Runs As Class_StructureRuns = Build("Running Bond", Class_StructureRuns.WallClosure.MatchingEdge)
        Dim WallWidth As Integer = Runs.StructureWidth
        For Row As Integer = 1 To 2
            Dim Stones As List(Of Double()) = WalkRow(Runs, WallWidth)
            Assert.InRange(Stones.Last()(1), Math.Round(Runs.EndRun(Joint)) - 1, Math.Round(Runs.EndRun(Joint)) + 1)
        Next
    End Sub

    ''' <summary>
    ''' Symetric (as a corner is laid): each row ends with a stone as wide as the one it starts
    ''' with.
    ''' </summary>
    <Fact>
    Public Sub Corner_Symetric_EndStoneMirrorsTheStartStone()
        Dim Runs As Class_StructureRuns = Build("Corner", Class_StructureRuns.WallClosure.Symetric)
        Dim WallWidth As Integer = Runs.StructureWidth
        For Row As Integer = 1 To 2
            Dim Stones As List(Of Double()) = WalkRow(Runs, WallWidth)
            Assert.InRange(Stones.Last()(1), Stones.First()(1) - 1, Stones.First()(1) + 1)
        Next
    End Sub

    ''' <summary>
    ''' A side filler row begins after the offset and the start piece (two GetNextRun calls) and
    ''' ends on the row's last piece, so every row lays its own pieces and the next row starts on
    ''' its own offset.
    ''' </summary>
    <Fact>
    Public Sub SideFiller_RowsStartAfterTheStartPieceAndStayInStep()
        Dim Runs As Class_StructureRuns = Build("SideFiller", Class_StructureRuns.WallClosure.MatchingEdge)
        Assert.True(Runs.StructureWidth > 0)
        For Row As Integer = 0 To 3
            Dim Pieces As List(Of Double) = Runs(Row Mod Runs.Count)
            Dim PosX As Double = Runs.GetNextRun(0)
            Assert.True(Runs.IsStartDelta)
            PosX = PosX + Runs.GetNextRun(0)
            Assert.Equal(Pieces(0) + Pieces(1), PosX)
            Dim Laid As Integer = 0
            Dim IsEndRun As Boolean = False
            Dim RunWidth As Double = Runs.GetNextRun(Joint)
            Do While Not IsEndRun
                IsEndRun = Runs.IsEndRun
                Laid += 1
                If Not IsEndRun Then RunWidth = Runs.GetNextRun(Joint)
            Loop
            Assert.Equal(Pieces.Count - 2, Laid)
        Next
    End Sub

End Class
