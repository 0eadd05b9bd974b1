Imports SolidEdgePart

''' <summary>
''' The new-part commands: a part document made in the host and built from one part of the
''' calculation file (mm there, m in the host). The document keeps the calculation, so that the
''' calculation and manufacturing-data commands find it again.
''' </summary>
Module NewPart

    ' getPoint and the spiral routines put the axial value into z, the radial ones into x and y.
    Private ReadOnly axisZ As Integer() = {2, 0, 1}
    ' The lead of a spur gear's gap: too long for the profile to turn over any face width.
    Private Const StraightPitch As Double = 1.0E+12
    ' Where along a run-out a profile is drawn, as part of the cutter's way.
    Private ReadOnly runoutSteps As Double() = {0, 0.25, 0.5, 0.75, 1}
    ' The outer diameter of an internal gear's ring, as a multiple of its tip diameter.
    Private Const RingFactor As Double = 1.25

    Public Sub Create(ByVal calcType As String, ByVal index As Short)
        If Not PartDataFile(calcType, index) Then
            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            Exit Sub
        End If
        Dim doc As PartDocument = objApp.Documents.Add("SolidEdge.PartDocument")
        Select Case calcType
            Case "Shaft"
                BuildShaft(doc)
            Case "HSJoint"
                BuildJoint(doc, index)
            Case "BevelGearPair"
                BuildBevelgear(doc)
            Case "Hirth"
                BuildHirth(doc)
            Case Else
                BuildGear(doc, calcType = "GearRack" And index = 1)
        End Select
        Dim calculation = doc.AttributeSets.Add("galbedor")
        calculation("calcType") = calcType
        calculation("index") = CStr(index)
        calculation("data") = System.IO.File.ReadAllText(calcfile)
    End Sub

    ''' <summary>Which of the calculations with gears 1 to 4 the calculation file holds.</summary>
    Public Function GearCalculationType() As String
        For Each calcType In {"GearPair", "GearTrain3", "GearTrain4", "PlanetaryGearTrain"}
            If XML.LoadXML(calcfile, calcType) IsNot Nothing Then Return calcType
        Next
        Return "GearPair"
    End Function

    Private Function NewProfile(ByVal doc As PartDocument, ByVal plane As Integer) As Profile
        Return doc.ProfileSets.Add().Profiles.Add(doc.RefPlanes(plane))
    End Function

    ''' <summary>A closed polygon through the points (x, y pairs, in m).</summary>
    Private Sub Polygon(ByVal profile As Profile, ByVal points As Double())
        Dim n As Integer = points.Length \ 2
        For i As Integer = 0 To n - 1
            Dim j As Integer = (i + 1) Mod n
            profile.Lines2d.AddBy2Points(points(2 * i), points(2 * i + 1), points(2 * j), points(2 * j + 1))
        Next
    End Sub

    ''' <summary>
    ''' Gears, racks and splines: a blank over the face width, one tooth gap cut with the profile of
    ''' profilErzeugenFraeser at both faces, with its run-outs where the calculation gives a cutter
    ''' radius and run-out, patterned round the axis (along the rack).
    ''' </summary>
    Private Sub BuildGear(ByVal doc As PartDocument, ByVal rack As Boolean)
        Dim b As Double = gear.b / 1000
        Dim tipRadius As Double = Math.Abs(gear.d_a) / 2000
        Dim blank As Profile = NewProfile(doc, 1)
        If rack Then
            Dim p As Double = gear.p / 1000
            Polygon(blank, {-p / 2, 0, (gear.z - 0.5) * p, 0, (gear.z - 0.5) * p, tipRadius, -p / 2, tipRadius})
        Else
            blank.Circles2d.AddByCenterRadius(0, 0, tipRadius * If(gear.z < 0, RingFactor, 1))
            If gear.z < 0 Then blank.Circles2d.AddByCenterRadius(0, 0, tipRadius)
        End If
        Dim model As Model = doc.Models.AddFiniteExtrudedProtrusion(blank, b)

        SE.fraeserRadius = If(gear.fraeserRadius > 0, gear.fraeserRadius, Math.Abs(gear.d_a) / 2) / 1000
        Dim helPitch As Double = If(gear.helPitch <> 0, gear.helPitch / 1000, StraightPitch)
        Dim gap As New List(Of Feature)
        gap.Add(model.AddLoftedCutout({DrawGap(doc, helPitch, 0, 1, 0), DrawGap(doc, helPitch, b, 1, 0)}, {}))
        If gear.fraeserRadius > 0 And gear.auslauf > 0 Then
            gap.Add(RunOut(doc, model, helPitch, gear.auslauf / 1000, -1))
            gap.Add(RunOut(doc, model, helPitch, b, 1))
        End If
        If rack Then
            model.AddLinearPattern(gap.ToArray(), gear.z, gear.p / 1000)
        Else
            model.AddCircularPattern(gap.ToArray(), Math.Abs(gear.z))
        End If
    End Sub

    Private Function DrawGap(ByVal doc As PartDocument, ByVal helPitch As Double, ByVal auslauf As Double, ByVal richtung As Double, ByVal prozent As Double) As Profile
        Return profilErzeugenFraeser(doc, axisZ, helPitch, auslauf, richtung, prozent, {0, 0, 0}, 0, 0)
    End Function

    ''' <summary>
    ''' The gap's run-out: before the front face (richtung -1) after a straight run of auslauf, or
    ''' behind the back face (richtung 1) after the face width; root and tip follow the spiral paths
    ''' (the root over the cutter radius, the tip until it leaves the cutter), and the profile is
    ''' drawn at steps of the cutter's way.
    ''' </summary>
    Private Function RunOut(ByVal doc As PartDocument, ByVal model As Model, ByVal helPitch As Double, ByVal straight As Double, ByVal richtung As Double) As Feature
        Dim rootPoint As Point3D = gear.FUarray(gear.FUlength \ 2)
        Dim rootRadius As Double = Math.Sqrt(rootPoint.X ^ 2 + rootPoint.Y ^ 2) / 1000
        Dim tipRadius As Double = Math.Abs(gear.d_a) / 2000
        ' The tip leaves the cutter's circle where it has risen by the tooth height.
        Dim tipWay As Double = Math.Sqrt(SE.fraeserRadius ^ 2 - (SE.fraeserRadius - (tipRadius - rootRadius)) ^ 2)
        Dim rootPath(,) As Double = Nothing
        Dim tipPath(,) As Double = Nothing
        If richtung = 1 Then
            SpiralberechnungEndeFuss(rootRadius, helPitch, SE.fraeserRadius, gear.schraegungsrichtung, rootPath, straight, richtung, axisZ)
            SpiralberechnungEndeKopf(tipRadius, helPitch, tipWay, gear.schraegungsrichtung, tipPath, straight, richtung, axisZ)
        Else
            SpiralberechnungAnfangFuss(rootRadius, helPitch, SE.fraeserRadius, gear.schraegungsrichtung, rootPath, straight, richtung, axisZ)
            SpiralberechnungAnfangKopf(tipRadius, helPitch, tipWay, gear.schraegungsrichtung, tipPath, straight, richtung, axisZ)
        End If
        Dim profiles As New List(Of Profile)
        For Each prozent As Double In runoutSteps
            profiles.Add(DrawGap(doc, helPitch, straight, richtung, prozent))
        Next
        Return model.AddLoftedCutout(profiles.ToArray(), {PathCurve(doc, rootPath), PathCurve(doc, tipPath)})
    End Function

    ''' <summary>A construction curve through every tenth row of a spiral path and its last row.</summary>
    Private Function PathCurve(ByVal doc As PartDocument, ByVal path(,) As Double) As KeyPointCurve
        Dim points As New List(Of Double)
        Dim last As Integer = path.GetUpperBound(0)
        For i As Integer = 0 To last
            If i Mod 10 = 0 Or i = last Then points.AddRange({path(i, 0), path(i, 1), path(i, 2)})
        Next
        Dim n As Integer = points.Count \ 3
        Dim curve As KeyPointCurve = doc.Constructions.KeyPointCurves.AddEx(n, New SolidEdgeConstants.PointTypeConstants(n - 1) {}, New Object(n - 1) {},
            New SolidEdgeConstants.KeyPointType(n - 1) {}, points.ToArray(), KeypointEndConditionConstants.igRounded, KeypointEndConditionConstants.igRounded)
        curve.Visible = False
        Return curve
    End Function

    ''' <summary>One revolved protrusion of the sections, on the xz plane: x the radius, y the axis.</summary>
    Private Sub BuildShaft(ByVal doc As PartDocument)
        Dim points As New List(Of Double)({0, 0})
        Dim y As Double = 0
        For i As Integer = 0 To shaft.diameter.Length - 1
            points.AddRange({shaft.diameter(i) / 2000, y})
            y = y + shaft.length(i) / 1000
            points.AddRange({shaft.diameter(i) / 2000, y})
        Next
        points.AddRange({0, y})
        Dim profile As Profile = NewProfile(doc, 3)
        Polygon(profile, points.ToArray())
        doc.Models.AddFiniteRevolvedProtrusion(profile, 360)
    End Sub

    ''' <summary>
    ''' Shaft-hub joint: the contour as ClArcs' tangent arcs and their mirror image, extruded over the
    ''' joint's length (the shaft, part 1) or cut from a hub blank (the hub, part 2).
    ''' </summary>
    Private Sub BuildJoint(ByVal doc As PartDocument, ByVal index As Short)
        Dim b As Double = profil.b / 1000
        Dim contour As Profile = NewProfile(doc, 1)
        For Each arc As ClArc In New ClArcs(profil.contour)
            For Each half As ClArc In {arc, arc.mirrorY()}
                Dim first As ClGearPoint = If(half.ccw, half.startPoint, half.endPoint)
                Dim second As ClGearPoint = If(half.ccw, half.endPoint, half.startPoint)
                contour.Arcs2d.AddByCenterStartEnd(half.centerPoint.xCoord / 1000, half.centerPoint.yCoord / 1000,
                    first.xCoord / 1000, first.yCoord / 1000, second.xCoord / 1000, second.yCoord / 1000)
            Next
        Next
        If index = 1 Then
            doc.Models.AddFiniteExtrudedProtrusion(contour, b)
        Else
            Dim blank As Profile = NewProfile(doc, 1)
            blank.Circles2d.AddByCenterRadius(0, 0, profil.d_hub / 2000)
            doc.Models.AddFiniteExtrudedProtrusion(blank, b).AddExtrudedCutout(contour, b)
        End If
    End Sub

    ''' <summary>
    ''' Bevel gear: a blank revolved from the cone (tip radius at the back, face width along the cone),
    ''' its tooth gap (half a pitch wide at the tip, the tooth height deep) patterned z times.
    ''' </summary>
    Private Sub BuildBevelgear(ByVal doc As PartDocument)
        Dim tipRadius As Double = bevelgear.d_ae / 2000
        Dim b As Double = bevelgear.b / 1000
        Dim delta As Double = bevelgear.delta * Math.PI / 180
        Dim cone As Profile = NewProfile(doc, 3)
        Polygon(cone, {0, 0, tipRadius, 0, tipRadius - b * Math.Sin(delta), b * Math.Cos(delta), 0, b * Math.Cos(delta)})
        Dim model As Model = doc.Models.AddFiniteRevolvedProtrusion(cone, 360)
        Dim width As Double = Math.PI * bevelgear.d_ae / (2000 * bevelgear.z)
        Dim gap As Profile = NewProfile(doc, 1)
        Polygon(gap, {-width / 2, tipRadius, width / 2, tipRadius, 0, tipRadius - bevelgear.h / 1000})
        model.AddCircularPattern({model.AddExtrudedCutout(gap, b * Math.Cos(delta))}, bevelgear.z)
    End Sub

    ''' <summary>
    ''' Hirth ring: a ring of the ring width, its tooth gap (half a pitch wide at the outer diameter,
    ''' the tooth height deep) cut radially through the front face and patterned z times.
    ''' </summary>
    Private Sub BuildHirth(ByVal doc As PartDocument)
        Dim b As Double = hirth.b / 1000
        Dim ring As Profile = NewProfile(doc, 1)
        ring.Circles2d.AddByCenterRadius(0, 0, hirth.d_a / 2000)
        ring.Circles2d.AddByCenterRadius(0, 0, hirth.d_i / 2000)
        Dim model As Model = doc.Models.AddFiniteExtrudedProtrusion(ring, b)
        Dim width As Double = Math.PI * hirth.d_a / (2000 * hirth.z)
        Dim gap As Profile = NewProfile(doc, 2)
        Polygon(gap, {-width / 2, b, width / 2, b, 0, b - hirth.h / 1000})
        model.AddCircularPattern({model.AddExtrudedCutout(gap, (hirth.d_a - hirth.d_i) / 2000)}, hirth.z)
    End Sub

End Module
