Imports galbedor

''' <summary>
''' data.PartDataFile: each calculation type it names, read from the calculation file of the settings.
''' </summary>
Public Class PartDataFileTests

    ''' <summary>
    ''' d_a is written as z·2 + 4 followed by .5, so z 20 gives 44.5 and z -41 gives -78.5. Besides
    ''' the point lists, the part carries tool index, helix direction and the start of the
    ''' constructed involute.
    ''' </summary>
    Private Shared Function GearPart(ByVal index As Integer, ByVal z As Integer) As String
        Return "<Part index=""" & index & """><z>" & z & "</z><d_a>" & (z * 2 + 4) & ".5</d_a><tool_index>2</tool_index><schraegungsrichtung>1</schraegungsrichtung>" &
               "<FL1><P x=""-2.5"" y=""18""/><P x=""-2.25"" y=""18.5""/></FL1><FU><P x=""-1"" y=""17.5""/><P x=""0"" y=""17.4""/><P x=""1"" y=""17.5""/></FU>" &
               "<FL2><P x=""2.25"" y=""18.5""/><P x=""2.5"" y=""18""/></FL2><KK1><P x=""-1.5"" y=""22""/><P x=""-1.4"" y=""22.2""/></KK1>" &
               "<KK2><P x=""1.4"" y=""22.2""/><P x=""1.5"" y=""22""/></KK2><StartKonstruierteEvolvente><P x=""-2.6"" y=""18.2""/></StartKonstruierteEvolvente></Part>"
    End Function

    ''' <summary>Writes the calculation file the settings name.</summary>
    Friend Shared Sub WriteCalculation(ByVal xml As String)
        ' calcfile is the shared setting that PartDataFile reads, so this points it at a fresh
        ' file.
        calcfile = Path.Combine(Path.GetTempPath(), "calc-" + Guid.NewGuid().ToString("N") + ".xml")
        File.WriteAllText(calcfile, xml)
    End Sub

    <Theory>
    <InlineData("GearPair")>
    <InlineData("PlanetaryGearTrain")>
    <InlineData("Zahnwelle")>
    <InlineData("GearRack")>
    <InlineData("ExternalGear")>
    <InlineData("InternalGear")>
    <InlineData("GearTrain3")>
    <InlineData("GearTrain4")>
    Public Sub GearCalculationsLoadTheGearOfTheIndex(ByVal calcType As String)
        ' Part 2 is the one read, with z -41. FUarray is 0-based, so index 1 is the middle root
        ' point at 17.4, and the last FL2 point has x 2.5. KK is True with KK1 and KK2 present,
        ' and helix direction 1 reads as True.
        WriteCalculation("<" + calcType + ">" + GearPart(1, 20) + GearPart(2, -41) + "</" + calcType + ">")
        Assert.True(PartDataFile(calcType, 2))
        Assert.Equal(-41, gear.z)
        Assert.Equal(-78.5, gear.d_a)
        Assert.Equal(3, gear.FUlength)
        Assert.Equal(17.4, gear.FUarray(1).Y)
        Assert.Equal(2.5, gear.FL2array(gear.FL2length - 1).X)
        Assert.True(gear.KK)
        Assert.True(gear.schraegungsrichtung)
        Assert.Equal(2, gear.tool_index)
        Assert.Equal(-2.6, gear.StartKonstruierteEvolvente.X)
    End Sub

    <Fact>
    Public Sub ShaftJointBevelAndHirthCalculationsLoadTheirValues()
        ' The file holds only part 1, yet index 7 still reads it. Diameters and lengths come back
        ' in section order.
        WriteCalculation("<Shaft><Part index=""1""><Section><d>40</d><l>30.5</l></Section><Section><d>55</d><l>12</l></Section></Part></Shaft>")
        Assert.True(PartDataFile("Shaft", 7))
        Assert.Equal({40.0, 55.0}, shaft.diameter)
        Assert.Equal({30.5, 12.0}, shaft.length)

        WriteCalculation("<HSJoint><Part index=""2""><b>25</b><d_hub>60</d_hub><Contour><P x=""0"" y=""20""/><P x=""2"" y=""19.9""/><P x=""4"" y=""19.6""/></Contour></Part></HSJoint>")
        Assert.True(PartDataFile("HSJoint", 2))
        ' contour is indexed by point, then 0 for x and 1 for y, so row 2 is the third point (4,
        ' 19.6).
        Assert.Equal(4.0, profil.contour(2, 0))
        Assert.Equal(19.6, profil.contour(2, 1))
        Assert.Equal(25.0, profil.b)

        WriteCalculation("<BevelGearPair><Part index=""1""><z>17</z><d_ae>60.2</d_ae><delta>26.5</delta><b>12</b><h>4.4</h></Part></BevelGearPair>")
        Assert.True(PartDataFile("BevelGearPair", 1))
        Assert.Equal(17, bevelgear.z)
        Assert.Equal(26.5, bevelgear.delta)

        WriteCalculation("<Hirth><Part index=""2""><z>24</z><d_a>80</d_a><d_i>60</d_i><h>3.2</h><b>15</b></Part></Hirth>")
        Assert.True(PartDataFile("Hirth", 2))
        Assert.Equal(24, hirth.z)
        Assert.Equal(3.2, hirth.h)
    End Sub

    <Fact>
    Public Sub UnreadableDataGivesFalse()
        WriteCalculation("<GearPair>" + GearPart(1, 20) + "</GearPair>")
        ' An unknown type, data text that is not XML, a type that differs from the root element,
        ' and an index with no part each give False. The file's own text passed as the third
        ' argument reads as it would from the file.
        Assert.False(PartDataFile("Worm", 1))
        Assert.False(PartDataFile("GearPair", 1, "---"))
        Assert.False(PartDataFile("GearTrain3", 1))
        Assert.False(PartDataFile("GearPair", 2))
        Assert.True(PartDataFile("GearPair", 1, File.ReadAllText(calcfile)))

        ' An empty FU, a truncated file and a deleted file also give False rather than throwing.
        WriteCalculation("<GearPair><Part index=""1""><z>20</z><FU/></Part></GearPair>")
        Assert.False(PartDataFile("GearPair", 1))
        WriteCalculation("<GearPair><Part index=""1"">")
        Assert.False(PartDataFile("GearPair", 1))
        File.Delete(calcfile)
        Assert.False(PartDataFile("GearPair", 1))
    End Sub

End Class
