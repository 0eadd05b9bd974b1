Imports galbedor

''' <summary>
''' The geometry the new parts rest on: the spiral paths of a run-out, the arc chain of a joint's
''' contour and the line intersections under it.
''' </summary>
Public Class GeometryTests

    ''' <summary>
    ''' Gives a row's distance from the axial axis: axis(0) is the axial column and axis(1), axis(2)
    ''' the two radial columns, so with axis {2, 0, 1} it is Sqrt(x² + y²) of that row.
    ''' </summary>
    Private Shared Function Radial(ByVal path(,) As Double, ByVal row As Integer, ByVal axis As Integer()) As Double
        Return Math.Sqrt(path(row, axis(1)) ^ 2 + path(row, axis(2)) ^ 2)
    End Function

    ''' <summary>
    ''' Each case runs the paths once along column 2 and once along column 0, each in both axial
    ''' directions, so the sign of richtung must carry into every axial end value.
    ''' </summary>
    <Theory>
    <InlineData(2, 1.0)>
    <InlineData(2, -1.0)>
    <InlineData(0, 1.0)>
    <InlineData(0, -1.0)>
    Public Sub RootPathsRunStraightThenLiftByTheCutterRadius(ByVal axial As Integer, ByVal richtung As Double)
        ' The axial column comes first and the two radial columns follow, which is the order
        ' Radial reads.
        Dim axis As Integer() = If(axial = 2, {2, 0, 1}, {0, 1, 2})
        Dim path(,) As Double = Nothing
        ' path goes in as Nothing and comes back filled, so the row count below is set by the
        ' call.
        SpiralberechnungAnfangFuss(0.02, 0.4, 0.04, True, path, 0.002, richtung, axis)
        Assert.Equal(43, path.GetLength(0))
        Assert.Equal(0.0, path(0, axial))
        Assert.Equal(0.02, Radial(path, 1, axis), 12)
        ' The axial end 0.042 is the start offset 0.002 plus the 0.04 lift, with the sign taken
        ' from richtung.
        Assert.Equal(0.042 * richtung, path(42, axial), 12)
        ' The radius grows from 0.02 at row 1 to 0.06 at row 42, a lift of exactly the third
        ' argument, 0.04.
        Assert.Equal(0.06, Radial(path, 42, axis), 12)

        ' The end path is given from the end of the face width on.
        SpiralberechnungEndeFuss(0.02, 0.4, 0.04, True, path, 0.02, richtung, axis)
        ' The end path has 41 rows, two fewer than the start path.
        Assert.Equal(41, path.GetLength(0))
        ' The path starts at the given axial value 0.02, signed by direction.
        Assert.Equal(0.02 * richtung, path(0, axial), 12)
        Assert.Equal(0.02, Radial(path, 0, axis), 12)
        ' It ends one cutter radius further on: 0.02 + 0.04 = 0.06.
        Assert.Equal(0.06 * richtung, path(40, axial), 12)
        Assert.Equal(0.06, Radial(path, 40, axis), 12)
    End Sub

    <Fact>
    Public Sub TipPathsRunOverTheCutterRadiusAndEndWhereTheTipLeavesIt()
        Dim axis As Integer() = {2, 0, 1}
        Dim path(,) As Double = Nothing
        ' The tip paths read this shared cutter radius, so it is set before the calls, and the
        ' expected ends below use 0.04.
        SE.fraeserRadius = 0.04
        SpiralberechnungAnfangKopf(0.022, 0.4, 0.013, True, path, 0.002, 1, axis)
        Assert.Equal(43, path.GetLength(0))
        Assert.Equal(0.022, Radial(path, 1, axis), 12)
        ' The lift's 41 rows pull the axial end back by (cutter radius - way) * 40 / 41.
        Assert.Equal(0.002 + 0.04 - 0.027 * 40 / 41, path(42, 2), 12)
        ' The tip radius ends 0.013 above 0.022, a lift of the way rather than the cutter radius.
        Assert.Equal(0.022 + 0.013, Radial(path, 42, axis), 12)

        ' With direction -1 the same lengths come out negative: the start is at -0.02 and the end
        ' near -0.03366.
        SpiralberechnungEndeKopf(0.022, 0.4, 0.013, True, path, 0.02, -1, axis)
        Assert.Equal(41, path.GetLength(0))
        Assert.Equal(-0.02, path(0, 2), 12)
        Assert.Equal(-(0.02 + 0.04 - 0.027 * 40 / 41), path(40, 2), 12)
    End Sub

    <Fact>
    Public Sub ArcChainGivesOneArcForThreePointsAndTangentArcsForMore()
        ' All three points lie on the circle of radius 10 about the origin (6² + 8² = 100), so one
        ' clockwise quarter arc from (0, 10) to (10, 0) is expected.
        Dim one As New ClArcs(New Double(,) {{0, 10}, {6, 8}, {10, 0}})
        Assert.Single(one)
        Assert.Equal(0.0, one(0).centerPoint.xCoord, 9)
        Assert.Equal(0.0, one(0).centerPoint.yCoord, 9)
        Assert.Equal(10.0, one(0).getRadius(), 9)
        Assert.False(one(0).ccw)
        Assert.Equal(90.0, one(0).getSweepAngle(), 9)

        ' Five points give three arcs, and three points gave one, so here the arc count is the
        ' point count minus two.
        Dim chain As New ClArcs(New Double(,) {{0, 20}, {11, 16}, {17, 0}, {11, -16}, {0, -20}})
        Assert.Equal(3, chain.Count)
        For i As Integer = 1 To 2
            ' Tangent: the joint point and both centres lie on one line.
            Dim joint As ClGearPoint = chain(i).startPoint
            ' The joint must equal the previous arc's end exactly, with no tolerance.
            Assert.Equal(chain(i - 1).endPoint.xCoord, joint.xCoord)
            Dim a1 As Double = joint.angle(chain(i - 1).centerPoint)
            Dim a2 As Double = joint.angle(chain(i).centerPoint)
            ' A zero sine means both centres lie in the same or in opposite directions from the
            ' joint.
            Assert.Equal(0.0, Math.Sin((a1 - a2) * Math.PI / 180), 9)
        Next

        ' Collinear points have no circle through them, and two points are too few, so both give
        ' an empty chain.
        Assert.Empty(New ClArcs(New Double(,) {{0, 0}, {1, 1}, {2, 2}}))
        Assert.Empty(New ClArcs(New Double(,) {{0, 10}, {6, 8}}))
        ' A point on the tangent at the last end gives no centre, so the chain is dropped.
        Assert.Empty(New ClArcs(New Double(,) {{0, 10}, {6, 8}, {10, 0}, {10, -5}}))
        ' Mirroring negates x and swaps the ends: the old end (10, 0) becomes the start at x =
        ' -10.
        Dim mirrored As ClArc = one(0).mirrorY()
        Assert.Equal(-10.0, mirrored.startPoint.xCoord, 9)
        Assert.Equal(0.0, mirrored.endPoint.xCoord, 9)
    End Sub

    <Fact>
    Public Sub LinesIntersectInEveryPosition()
        ' The lines are y = 2x - 1, y = -x + 4, x = 2 and y = 3.
        Dim sloped As New ClLine(New ClGearPoint(1, 1), New ClGearPoint(3, 5))
        Dim falling As New ClLine(New ClGearPoint(0, 4), New ClGearPoint(4, 0))
        Dim vertical As New ClLine(New ClGearPoint(2, -1), New ClGearPoint(2, 7))
        Dim horizontal As New ClLine(New ClGearPoint(-3, 3), New ClGearPoint(5, 3))
        ' The vertical line x = 0 is stored like the line y = 0.
        Dim yAxis As New ClLine(New ClGearPoint(0, -1), New ClGearPoint(0, 7))
        ' For example, sloped with falling gives 2x - 1 = -x + 4, so x = 5/3 and y = 7/3. Both
        ' orders are tested wherever a vertical line meets another line.
        Dim cases = {Tuple.Create(sloped, falling, 5 / 3, 7 / 3), Tuple.Create(sloped, vertical, 2.0, 3.0),
                     Tuple.Create(vertical, horizontal, 2.0, 3.0), Tuple.Create(horizontal, sloped, 2.0, 3.0),
                     Tuple.Create(falling, horizontal, 1.0, 3.0), Tuple.Create(horizontal, yAxis, 0.0, 3.0),
                     Tuple.Create(yAxis, horizontal, 0.0, 3.0), Tuple.Create(falling, yAxis, 0.0, 4.0)}
        For Each c In cases
            Dim p As ClGearPoint = c.Item1.intersection(c.Item2)
            Assert.Equal(c.Item3, p.xCoord, 9)
            Assert.Equal(c.Item4, p.yCoord, 9)
        Next
        ' Both lines have slope 2, so they are parallel and there is no point.
        Assert.Null(sloped.intersection(New ClLine(New ClGearPoint(0, 0), New ClGearPoint(1, 2))))
        ' Two vertical lines give no point.
        Assert.Null(vertical.intersection(yAxis))
        ' Identical points have no bisector, so the result is Nothing.
        Assert.Null(New ClGearPoint(1, 1).bisectorSide(New ClGearPoint(1, 1)))
    End Sub

End Class
