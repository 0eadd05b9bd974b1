Imports galbedor
Imports SolidEdgePart

''' <summary>
''' The new-part commands as the host raises them: each builds its part from the calculation file.
''' </summary>
Public Class NewPartTests

    ''' <summary>
    ''' The number of decimal places Assert.Equal uses for doubles, so values must agree to 9
    ''' places.
    ''' </summary>
    Private Const Tolerance As Integer = 9

    ''' <summary>
    ''' A gear part with flanks FL1 and FL2, root FU and tip roundings KK1 and KK2. extra goes right
    ''' after the face width, so a test can add helix or rack values.
    ''' </summary>
    Private Shared Function Gear(ByVal index As Integer, ByVal z As Integer, ByVal d_a As Double, Optional ByVal extra As String = "") As String
        Return "<Part index=""" & index & """><z>" & z & "</z><d_a>" & d_a & "</d_a><b>20</b>" & extra &
               "<FL1><P x=""-2.6"" y=""21.8""/><P x=""-2.3"" y=""20""/><P x=""-1.9"" y=""18.3""/></FL1>" &
               "<FU><P x=""-1.4"" y=""17.6""/><P x=""0"" y=""17.4""/><P x=""1.4"" y=""17.6""/></FU>" &
               "<FL2><P x=""1.9"" y=""18.3""/><P x=""2.3"" y=""20""/><P x=""2.6"" y=""21.8""/></FL2>" &
               "<KK1><P x=""-2.7"" y=""22""/><P x=""-2.6"" y=""21.8""/></KK1><KK2><P x=""2.6"" y=""21.8""/><P x=""2.7"" y=""22""/></KK2></Part>"
    End Function

    ''' <summary>Runs the command on a host whose settings name the calculation; gives the new document, or Nothing.</summary>
    Private Shared Function Build(ByVal calculation As String, ByVal command As Integer, Optional ByRef dialogs As List(Of String) = Nothing) As PartDocument
        Dim file As String = Path.Combine(Path.GetTempPath(), "calc-" + Guid.NewGuid().ToString("N") + ".xml")
        IO.File.WriteAllText(file, calculation)
        WriteSettings("isJavaCheckDisabled", "true", "calcfile", file)
        Dim host As SEHost.Host = ConnectedHost()
        ' The dialogs go back to the caller. The active document is whatever the command left, so
        ' it is Nothing when the command built none.
        dialogs = WithDialogs(Sub() host.RunCommand(command))
        Return host.Application.ActiveDocument
    End Function

    ''' <summary>The profile point (m) that getPoint makes of a calculation point (mm), turned by angle theta.</summary>
    Private Shared Sub AssertMapped(ByVal x As Double, ByVal y As Double, ByVal theta As Double, ByVal axial As Double, ByVal points As Double(), ByVal at As Integer)
        ' The point is converted from mm to m, and its angle is Asin(x/y) plus theta. For (-2.6,
        ' 21.8) with theta 0, the radius is about 0.0219545 and the angle about -0.11955 rad,
        ' giving about (-0.0026184, 0.021798).
        Dim radius As Double = Math.Sqrt(x * x + y * y) / 1000
        Dim angle As Double = Math.Asin(x / y) + theta
        ' Points are stored three values to a point, x then y then the axial position, so at is
        ' the index of an x.
        Assert.Equal(radius * Math.Sin(angle), points(at), Tolerance)
        Assert.Equal(radius * Math.Cos(angle), points(at + 1), Tolerance)
        Assert.Equal(axial, points(at + 2), Tolerance)
    End Sub

    <Fact>
    Public Sub GearOfAGearTrainIsCutWithItsProfilePatternedAndRunOut()
        Dim runOut As String = "<schraegungsrichtung>1</schraegungsrichtung><helPitch>400</helPitch><fraeserRadius>40</fraeserRadius><auslauf>2</auslauf>"
        ' Command 72 builds the fourth gear, the one carrying helix direction, helix pitch, cutter
        ' radius and run-out.
        Dim doc As PartDocument = Build("<GearTrain4>" + Gear(1, 30, 64) + Gear(2, 20, 44) + Gear(3, 25, 54) + Gear(4, 20, 44, runOut) + "</GearTrain4>", 72)

        ' The part keeps the calculation type, its index and the whole calculation in the galbedor
        ' attribute set.
        Assert.Equal("GearTrain4", doc.AttributeSets("galbedor")("calcType"))
        Assert.Equal("4", doc.AttributeSets("galbedor")("index"))
        Assert.Contains("<GearTrain4>", doc.AttributeSets("galbedor")("data"))
        Dim features = doc.Models(1).Features
        Assert.Equal({"ExtrudedProtrusion", "LoftedCutout", "LoftedCutout", "LoftedCutout", "CircularPattern"}, features.Select(Function(f) f.Kind))
        ' The blank's circle radius is d_a 44 mm / 2 = 0.022 m, and it is extruded by b 20 mm =
        ' 0.02 m.
        Assert.Equal(0.022, features(1).Profiles(0).Circles2d(1)(2), Tolerance)
        Assert.Equal(0.02, features(1).Value, Tolerance)

        ' The gap at both faces: FL1 as getPoint maps it, turned by the helix over the face width.
        Dim gap As Feature = features(2)
        AssertMapped(-2.6, 21.8, 0, 0, gap.Profiles(0).BSplineCurves2d(1).Points, 0)
        ' At the second face the profile is turned by 2π·b/helPitch = 2π·0.02/0.4 ≈ 0.314 rad and
        ' sits at 0.02 m. Index 6 is the third point, FL1's (-1.9, 18.3).
        AssertMapped(-1.9, 18.3, 2 * Math.PI * 0.02 / 0.4, 0.02, gap.Profiles(1).BSplineCurves2d(1).Points, 6)
        Assert.Equal(2, gap.Profiles(0).Lines2d.Count)

        ' The run-outs: five profiles each, root and tip along the spiral paths before and behind the faces.
        Dim before As Feature = features(3)
        Dim behind As Feature = features(4)
        Assert.Equal(5, before.Profiles.Length)
        ' The guides end auslauf plus cutter radius ahead of the first face, -(0.002 + 0.04) =
        ' -0.042 m, and cutter radius past the second face, 0.02 + 0.04 = 0.06 m. The last profile
        ' is checked to 3 places only.
        Assert.Equal(-(0.002 + 0.04), before.Guides(0).Points.Last(), Tolerance)
        Assert.Equal(0.02 + 0.04, behind.Guides(0).Points.Last(), Tolerance)
        Assert.Equal(0.02 + 0.04, behind.Profiles(4).BSplineCurves2d(2).Points(5), 3)
        ' The pattern repeats the gap and both run-outs z = 20 times.
        Assert.Equal(20, features(5).Count)
        Assert.Equal({gap, before, behind}, features(5).Patterned)
    End Sub

    <Fact>
    Public Sub InternalGearIsARingWithItsGapPatternedRoundIt()
        ' A negative z and d_a mark the internal gear. The ring's circles are 0.039 m, half of 78
        ' mm, and 0.04875 m, 1.25 times that.
        Dim doc As PartDocument = Build("<InternalGear>" + Gear(1, -41, -78) + "</InternalGear>", 61)
        Dim features = doc.Models(1).Features
        Assert.Equal({0.04875, 0.039}, features(1).Profiles(0).Circles2d.Select(Function(c) c(2)))
        ' The second point of the third spline is (2.3, 20) mapped with no turn. The pattern count
        ' is the tooth count 41 without its sign.
        AssertMapped(2.3, 20, 0, 0, features(2).Profiles(0).BSplineCurves2d(3).Points, 3)
        Assert.Equal(41, features(3).Count)
    End Sub

    <Fact>
    Public Sub RackIsABarWithItsGapPatternedAlongIt()
        ' p = 6.25 mm is the pitch. The bar runs from -p/2 = -0.003125 m to 12·p - p/2 = 0.071875
        ' m, and its height is d_a/2 = 0.022 m.
        Dim doc As PartDocument = Build("<GearRack>" + Gear(1, 12, 44, "<p>6.25</p>") + Gear(2, 20, 44) + "</GearRack>", 32)
        Dim features = doc.Models(1).Features
        Dim bar = features(1).Profiles(0).Lines2d
        Assert.Equal({-0.003125, 0, 0, 0.071875, 0, 0}, bar(1).Points.Select(Function(v) Math.Round(v, 9)))
        Assert.Equal({0.071875, 0.022}, bar(3).Points.Take(2).Select(Function(v) Math.Round(v, 9)))
        ' The gap is repeated along the bar 12 times, once per tooth, at the pitch 0.00625 m.
        Assert.Equal("LinearPattern", features(3).Kind)
        Assert.Equal(12, features(3).Count)
        Assert.Equal(0.00625, features(3).Value, Tolerance)
    End Sub

    <Fact>
    Public Sub ShaftIsRevolvedFromItsSections()
        ' Sections d 30/l 40 and d 45/l 60 give the corners below. The radius is 0.015 up to 0.04
        ' m and 0.0225 up to 0.04 + 0.06 = 0.1 m, then the profile returns to the axis.
        Dim doc As PartDocument = Build("<Shaft><Part index=""1""><Section><d>30</d><l>40</l></Section><Section><d>45</d><l>60</l></Section></Part></Shaft>", 15)
        Dim shaftFeature As Feature = doc.Models(1).Features(1)
        Assert.Equal("RevolvedProtrusion", shaftFeature.Kind)
        Dim corners = shaftFeature.Profiles(0).Lines2d.Select(Function(l) Tuple.Create(Math.Round(l.Points(0), 6), Math.Round(l.Points(1), 6)))
        Assert.Equal({Tuple.Create(0.0, 0.0), Tuple.Create(0.015, 0.0), Tuple.Create(0.015, 0.04), Tuple.Create(0.0225, 0.04),
                      Tuple.Create(0.0225, 0.1), Tuple.Create(0.0, 0.1)}, corners)
    End Sub

    <Fact>
    Public Sub JointShaftAndHubCarryTheContourAsTangentArcs()
        Dim contour As String = "<Contour><P x=""0"" y=""20""/><P x=""11"" y=""16""/><P x=""17"" y=""0""/><P x=""11"" y=""-16""/><P x=""0"" y=""-20""/></Contour>"
        Dim calculation As String = "<HSJoint><Part index=""1""><b>30</b>" + contour + "</Part><Part index=""2""><b>30</b><d_hub>70</d_hub>" + contour + "</Part></HSJoint>"
        ' Command 43 builds the shaft. Five contour points make six arcs: the first is centred
        ' where ClArcs puts it and the second at the mirrored x, and the extrusion is b = 0.03 m.
        Dim shaftPart As PartDocument = Build(calculation, 43)
        Dim arcs = shaftPart.Models(1).Features(1).Profiles(0).Arcs2d
        Assert.Equal(6, arcs.Count)
        Dim chain As New ClArcs(New Double(,) {{0, 20}, {11, 16}, {17, 0}, {11, -16}, {0, -20}})
        Assert.Equal(chain(0).centerPoint.xCoord / 1000, arcs(1)(0), Tolerance)
        Assert.Equal(-arcs(1)(0), arcs(2)(0), Tolerance)
        Assert.Equal(0.03, shaftPart.Models(1).Features(1).Value, Tolerance)

        ' Command 44 builds the hub, a disc of radius d_hub 70/2 = 0.035 m with the same six-arc
        ' contour cut out.
        Dim hub As PartDocument = Build(calculation, 44)
        Assert.Equal({"ExtrudedProtrusion", "ExtrudedCutout"}, hub.Models(1).Features.Select(Function(f) f.Kind))
        Assert.Equal(0.035, hub.Models(1).Features(1).Profiles(0).Circles2d(1)(2), Tolerance)
        Assert.Equal(6, hub.Models(1).Features(2).Profiles(0).Arcs2d.Count)
    End Sub

    <Fact>
    Public Sub BevelGearAndHirthRingHaveTheirGapPatternedZTimes()
        ' Command 55 builds the second bevel gear, with z 34, d_ae 110 and delta 60; its gap is
        ' patterned 34 times.
        Dim bevel As PartDocument = Build("<BevelGearPair><Part index=""1""><z>17</z><d_ae>60</d_ae><delta>30</delta><b>12</b><h>4.4</h></Part>" +
                                          "<Part index=""2""><z>34</z><d_ae>110</d_ae><delta>60</delta><b>12</b><h>4.4</h></Part></BevelGearPair>", 55)
        Dim features = bevel.Models(1).Features
        Assert.Equal("RevolvedProtrusion", features(1).Kind)
        ' The blank corner lies b·sin(delta) below d_ae/2, that is 0.055 - 0.012·sin 60°.
        Assert.Equal(0.055 - 0.012 * Math.Sin(Math.PI / 3), features(1).Profiles(0).Lines2d(3).Points(0), Tolerance)
        ' The gap profile reaches h = 0.0044 m below d_ae/2.
        Assert.Equal(0.055 - 0.0044, features(2).Profiles(0).Lines2d(3).Points(1), Tolerance)
        Assert.Equal(34, features(3).Count)

        ' Command 76 builds a ring with circles of d_a/2 = 0.04 m and d_i/2 = 0.03 m, and its gap
        ' is patterned 24 times, once per tooth.
        Dim ring As PartDocument = Build("<Hirth><Part index=""1""><z>24</z><d_a>80</d_a><d_i>60</d_i><h>3</h><b>15</b></Part></Hirth>", 76)
        features = ring.Models(1).Features
        Assert.Equal({0.04, 0.03}, features(1).Profiles(0).Circles2d.Select(Function(c) c(2)))
        Assert.Equal(0.01, features(2).Value, Tolerance)
        Assert.Equal(24, features(3).Count)
    End Sub

    <Fact>
    Public Sub AFileWithoutThePartGivesTheReadErrorAndNoDocument()
        Dim dialogs As List(Of String) = Nothing
        ' Command 18 finds no part it can read in this file, so it builds no document and shows
        ' the read error.
        Assert.Null(Build("<GearPair>" + Gear(1, 20, 44) + "</GearPair>", 18, dialogs))
        Assert.Equal({"eAssistant - Solid Edge: Die Berechnungsdatei des eAssistant konnte nicht gelesen werden. Bitte führen Sie zuerst die passende Berechnung durch."}, dialogs)
        ' <Shaft/> holds no part, so again there is one dialog and no document.
        Assert.Null(Build("<Shaft/>", 16, dialogs))
        Assert.Single(dialogs)
    End Sub

End Class
