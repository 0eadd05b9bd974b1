' Stand-in for the CAD host's type libraries SolidEdgeFramework, SolidEdgePart, SolidEdgeConstants
' and SolidEdgeGeometry. It holds only the members the add-in calls; its objects keep what the
' add-in made (menus, documents, curves, profiles, relations) so the host stand-in can print it.

Namespace SolidEdgeFramework

    Public Enum SeConnectMode
        seConnectAtStartup = 0
        seConnectByUser = 1
        seConnectExternally = 2
    End Enum

    Public Enum SeDisconnectMode
        seDisconnectAtShutdown = 0
        seDisconnectByUser = 1
        seDisconnectExternally = 2
    End Enum

    Public Interface ISolidEdgeAddIn
        Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As SeConnectMode, ByVal AddInInstance As AddIn)
        Sub OnConnectToEnvironment(ByVal EnvCatID As String, ByVal pEnvironmentDispatch As Object, ByVal bFirstTime As Boolean)
        Sub OnDisconnection(ByVal DisconnectMode As SeDisconnectMode)
    End Interface

    Public Delegate Sub DISEAddInEvents_OnCommandEventHandler(ByVal nCmdID As Integer)
    Public Delegate Sub DISEAddInEvents_OnCommandHelpEventHandler(ByVal hFrameWnd As Integer, ByVal uHelpCommand As Integer, ByVal nCmdID As Integer)
    Public Delegate Sub DISEAddInEvents_OnCommandUpdateUIEventHandler(ByVal nCmdID As Integer, ByRef lCmdFlags As Integer, ByRef MenuItemText As String, ByRef nIDBitmap As Integer)

    Public Interface DISEAddInEvents_Event
        Event OnCommand As DISEAddInEvents_OnCommandEventHandler
        Event OnCommandHelp As DISEAddInEvents_OnCommandHelpEventHandler
        Event OnCommandUpdateUI As DISEAddInEvents_OnCommandUpdateUIEventHandler
    End Interface

    ''' <summary>
    ''' The events of one add-in; the host raises them when a command is chosen or its menu entry drawn.
    ''' </summary>
    Public Class AddInEvents
        Implements DISEAddInEvents_Event
        Public Event OnCommand As DISEAddInEvents_OnCommandEventHandler Implements DISEAddInEvents_Event.OnCommand
        Public Event OnCommandHelp As DISEAddInEvents_OnCommandHelpEventHandler Implements DISEAddInEvents_Event.OnCommandHelp
        Public Event OnCommandUpdateUI As DISEAddInEvents_OnCommandUpdateUIEventHandler Implements DISEAddInEvents_Event.OnCommandUpdateUI

        Public Sub RaiseCommand(ByVal nCmdID As Integer)
            RaiseEvent OnCommand(nCmdID)
        End Sub

        ''' <summary>Returns the command flags the add-in sets for the entry.</summary>
        Public Function RaiseCommandUpdateUI(ByVal nCmdID As Integer) As Integer
            Dim flags As Integer = 0
            Dim text As String = ""
            Dim bitmap As Integer = 0
            RaiseEvent OnCommandUpdateUI(nCmdID, flags, text, bitmap)
            Return flags
        End Function
    End Class

    Public Class AddIn
        Public Property Description As String
        Public Property GuiVersion As Integer
        Public Property Visible As Boolean
        Public ReadOnly Property AddInEvents As New AddInEvents
        ''' <summary>Menu title and command strings given for each environment, by CATID.</summary>
        Public ReadOnly Property Menus As New Dictionary(Of String, KeyValuePair(Of String, String()))(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Keeps only the category name and a copy of the first NumberOfCommands command strings
        ''' for each CATID. hModule, the four bitmap IDs and CommandIDs are ignored, whereas the
        ''' host loads the command bitmaps from the module's resources. A CommandNames array shorter
        ''' than NumberOfCommands makes Array.Copy throw.
        ''' </summary>
        Public Sub SetAddInInfo(ByVal hModule As Integer, ByVal EnvCatID As String, ByVal CategoryName As String,
                                ByVal IDColorBitmapMedium As Integer, ByVal IDColorBitmapLarge As Integer,
                                ByVal IDMonochromeBitmapMedium As Integer, ByVal IDMonochromeBitmapLarge As Integer,
                                ByVal NumberOfCommands As Integer, ByRef CommandNames As String(), ByRef CommandIDs As Integer())
            Dim names(NumberOfCommands - 1) As String
            Array.Copy(CommandNames, names, NumberOfCommands)
            Menus(EnvCatID) = New KeyValuePair(Of String, String())(CategoryName, names)
        End Sub
    End Class

    Public Class Application
        Public Property Version As String
        Public Property ActiveDocument As Object
        Public ReadOnly Property Documents As New Documents(Me)
    End Class

    Public Class Documents
        Inherits SolidEdgePart.HostCollection(Of Object)
        Private ReadOnly app As Application
        Public Sub New(ByVal app As Application)
            Me.app = app
        End Sub
        ''' <summary>A new document of the kind the ProgId names; it becomes the active one.</summary>
        Public Function Add(ByVal progId As String) As Object
            ' Only the part and draft ProgIds are known here. Any other, such as
            ' "SolidEdge.AssemblyDocument", which the host can create, throws ArgumentException.
            Select Case progId
                Case "SolidEdge.PartDocument"
                    app.ActiveDocument = Keep(New SolidEdgePart.PartDocument("Part" & (Count + 1)))
                Case "SolidEdge.DraftDocument"
                    app.ActiveDocument = Keep(New SolidEdgeDraft.DraftDocument("Draft" & (Count + 1)))
                Case Else
                    Throw New ArgumentException("no document kind " + progId)
            End Select
            Return app.ActiveDocument
        End Function
    End Class

End Namespace

Namespace SolidEdgeDraft

    ''' <summary>A drawing: one sheet, and what the user has selected on it.</summary>
    Public Class DraftDocument
        Public ReadOnly Property Name As String
        Public ReadOnly Property ActiveSheet As New Sheet
        Public ReadOnly Property SelectSet As New SolidEdgePart.HostCollection(Of Object)
        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class Sheet
        Public ReadOnly Property DrawingViews As New DrawingViews
        Public ReadOnly Property Tables As New Tables
    End Class

    Public Class DrawingViews
        Inherits SolidEdgePart.HostCollection(Of DrawingView)
        Public Function AddPartView(ByVal part As SolidEdgePart.PartDocument) As DrawingView
            Return Keep(New DrawingView With {.ModelLink = part})
        End Function
    End Class

    ''' <summary>A view of a part on the sheet; ModelLink is the part it shows.</summary>
    Public Class DrawingView
        Public Property ModelLink As SolidEdgePart.PartDocument
    End Class

    Public Class Tables
        Inherits SolidEdgePart.HostCollection(Of Table)
        Public Function Add(ByVal rows As Integer, ByVal columns As Integer) As Table
            Return Keep(New Table(rows, columns))
        End Function
    End Class

    ''' <summary>A table of text cells, counted from 1.</summary>
    Public Class Table
        Private ReadOnly cells As String(,)
        Public Sub New(ByVal rows As Integer, ByVal columns As Integer)
            ReDim cells(rows - 1, columns - 1)
        End Sub
        Public ReadOnly Property Rows As Integer
            Get
                Return cells.GetLength(0)
            End Get
        End Property
        Public ReadOnly Property Columns As Integer
            Get
                Return cells.GetLength(1)
            End Get
        End Property
        Public Property Cell(ByVal row As Integer, ByVal column As Integer) As String
            Get
                Return cells(row - 1, column - 1)
            End Get
            Set(ByVal value As String)
                cells(row - 1, column - 1) = value
            End Set
        End Property
    End Class

End Namespace

Namespace SolidEdgeConstants

    Public Enum PointTypeConstants
        igPointTypeNone = 0
    End Enum

    Public Enum KeyPointType
        igKeyPointNone = 0
        igKeyPointBeg = 1
        igKeyPointEnd = 2
        igKeyPointClosestPointOn = 3
    End Enum

    Public Enum KeypointIndexConstants
        igKeypointBeg = 0
        igKeypointEnd = 1
    End Enum

End Namespace

Namespace SolidEdgeGeometry

    Public Enum FeatureTopologyQueryTypeConstants
        igQueryAll = 1
    End Enum

    ''' <summary>An edge of a construction curve: it refers to the curve's points.</summary>
    Public Class Edge
        Public ReadOnly Property Points As Double()
        Public Sub New(ByVal points As Double())
            Me.Points = points
        End Sub
    End Class

End Namespace

Namespace SolidEdgePart

    Public Enum KeypointEndConditionConstants
        igNatural = 0
        igRounded = 1
    End Enum

    ''' <summary>A host collection: items are counted from 1, as the host counts them.</summary>
    Public Class HostCollection(Of T)
        Implements IEnumerable(Of T)
        Protected ReadOnly items As New List(Of T)
        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return items(index - 1)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property
        Public Function Keep(ByVal value As T) As T
            items.Add(value)
            Return value
        End Function
        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return items.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function
    End Class

    Public Class PartDocument
        Public ReadOnly Property Name As String
        Public ReadOnly Property Constructions As New Constructions
        Public ReadOnly Property RefPlanes As New RefPlanes
        Public ReadOnly Property ProfileSets As New ProfileSets
        Public ReadOnly Property Models As New Models
        Public ReadOnly Property AttributeSets As New AttributeSets
        ''' <summary>A new part holds the three base planes: xy (the axis of round parts is z), yz and xz.</summary>
        Public Sub New(ByVal name As String)
            Me.Name = name
            For Each plane In {"xy", "yz", "xz"}
                RefPlanes.Keep(New RefPlane With {.Name = plane})
            Next
        End Sub
    End Class

    ''' <summary>Named sets of named values that a document keeps for an add-in.</summary>
    Public Class AttributeSets
        Private ReadOnly sets As New Dictionary(Of String, AttributeSet)
        Public Function Add(ByVal name As String) As AttributeSet
            sets(name) = New AttributeSet
            Return sets(name)
        End Function
        ''' <summary>Nothing where the document has no set of that name.</summary>
        Default Public ReadOnly Property Item(ByVal name As String) As AttributeSet
            Get
                Dim found As AttributeSet = Nothing
                sets.TryGetValue(name, found)
                Return found
            End Get
        End Property
    End Class

    Public Class AttributeSet
        Inherits Dictionary(Of String, String)
    End Class

    Public Class Models
        Inherits HostCollection(Of Model)
        ''' <summary>
        ''' The stub takes a single profile and a distance, and records them only. The host's method
        ''' is given a profile count, a profile array and the side to extrude to, and builds the
        ''' solid.
        ''' </summary>
        Public Function AddFiniteExtrudedProtrusion(ByVal profile As Profile, ByVal distance As Double) As Model
            Return Keep(New Model(New Feature With {.Kind = "ExtrudedProtrusion", .Profiles = {profile}, .Value = distance}))
        End Function
        ''' <summary>Revolves the profile about its plane's vertical axis.</summary>
        Public Function AddFiniteRevolvedProtrusion(ByVal profile As Profile, ByVal angle As Double) As Model
            ' No axis is stored, only the angle. The host's method is given the reference axis to
            ' revolve about.
            Return Keep(New Model(New Feature With {.Kind = "RevolvedProtrusion", .Profiles = {profile}, .Value = angle}))
        End Function
    End Class

    ''' <summary>A solid: its base feature, then the cutouts and patterns made on it, in order.</summary>
    Public Class Model
        Public ReadOnly Property Features As New HostCollection(Of Feature)
        Public Sub New(ByVal base As Feature)
            Features.Keep(base)
        End Sub
        Public Function AddExtrudedCutout(ByVal profile As Profile, ByVal distance As Double) As Feature
            Return Features.Keep(New Feature With {.Kind = "ExtrudedCutout", .Profiles = {profile}, .Value = distance})
        End Function
        ''' <summary>A cutout lofted through the profiles in order, along the guide curves.</summary>
        Public Function AddLoftedCutout(ByVal profiles As Profile(), ByVal guides As KeyPointCurve()) As Feature
            Return Features.Keep(New Feature With {.Kind = "LoftedCutout", .Profiles = profiles, .Guides = guides})
        End Function
        ''' <summary>count copies of the features round the z axis, evenly over 360 degrees.</summary>
        Public Function AddCircularPattern(ByVal patterned As Feature(), ByVal count As Integer) As Feature
            Return Features.Keep(New Feature With {.Kind = "CircularPattern", .Patterned = patterned, .Count = count, .Value = 360})
        End Function
        ''' <summary>count copies of the features along x, spacing apart.</summary>
        Public Function AddLinearPattern(ByVal patterned As Feature(), ByVal count As Integer, ByVal spacing As Double) As Feature
            Return Features.Keep(New Feature With {.Kind = "LinearPattern", .Patterned = patterned, .Count = count, .Value = spacing})
        End Function
    End Class

    Public Class Feature
        Public Property Kind As String
        Public Property Profiles As Profile() = {}
        Public Property Guides As KeyPointCurve() = {}
        Public Property Patterned As Feature() = {}
        Public Property Count As Integer
        ''' <summary>Distance (m) of an extrusion, angle (degrees) of a revolution or pattern, spacing (m) of a linear pattern.</summary>
        Public Property Value As Double
    End Class

    Public Class Constructions
        Public ReadOnly Property KeyPointCurves As New KeyPointCurves
    End Class

    Public Class KeyPointCurves
        Inherits HostCollection(Of KeyPointCurve)
        ''' <summary>A 3D curve through NumPoints points given as x, y, z triples.</summary>
        Public Function AddEx(ByVal NumPoints As Integer, ByVal PointTypes As Array, ByVal Anchors As Array, ByVal KeyPointTypes As Array,
                              ByVal Points As Double(), ByVal StartCondition As KeypointEndConditionConstants,
                              ByVal EndCondition As KeypointEndConditionConstants) As KeyPointCurve
            ' Throws unless Points holds exactly three coordinates per point; for example,
            ' NumPoints 4 needs 12 values. PointTypes, Anchors, KeyPointTypes and both end
            ' conditions are ignored, whereas the host uses the end conditions to shape the curve.
            If Points.Length <> NumPoints * 3 Then Throw New ArgumentException("Points must hold NumPoints x, y, z triples")
            Return Keep(New KeyPointCurve(CType(Points.Clone(), Double())))
        End Function
    End Class

    Public Class KeyPointCurve
        Public Property Visible As Boolean = True
        Public ReadOnly Property Points As Double()
        Public Sub New(ByVal points As Double())
            Me.Points = points
        End Sub
        Public Function Edges(ByVal QueryType As SolidEdgeGeometry.FeatureTopologyQueryTypeConstants) As SolidEdgeGeometry.Edge()
            ' Whatever QueryType asks for, the stub returns exactly one edge. That edge holds the
            ' curve's own point array rather than edges the host derives from the curve's
            ' topology.
            Return {New SolidEdgeGeometry.Edge(Points)}
        End Function
    End Class

    Public Class RefPlanes
        Inherits HostCollection(Of RefPlane)
        Public Function AddBy3Points(ByVal NumPoints As Integer, ByVal Entities As Array, ByVal KeyPointTypes As Array, ByVal Flip As Boolean) As RefPlane
            ' Ignores all its arguments. The plane it keeps has no position, only the default name
            ' "plane", whereas the host builds the plane through the three given points.
            Return Keep(New RefPlane)
        End Function
    End Class

    Public Class RefPlane
        Public Property Name As String = "plane"
        Public Property Visible As Boolean = True
    End Class

    Public Class ProfileSets
        Inherits HostCollection(Of ProfileSet)
        Public Function Add() As ProfileSet
            Return Keep(New ProfileSet)
        End Function
    End Class

    Public Class ProfileSet
        Public ReadOnly Property Profiles As New Profiles
    End Class

    Public Class Profiles
        Inherits HostCollection(Of Profile)
        Public Function Add(ByVal plane As RefPlane) As Profile
            Return Keep(New Profile(plane))
        End Function
    End Class

    ''' <summary>
    ''' A 2D profile on a plane. An included edge of two points becomes a line, any other a B-spline.
    ''' </summary>
    Public Class Profile
        Public ReadOnly Property Plane As RefPlane
        Public ReadOnly Property Lines2d As New Lines2d
        Public ReadOnly Property BSplineCurves2d As New HostCollection(Of Curve2d)
        Public ReadOnly Property Circles2d As New Circles2d
        Public ReadOnly Property Arcs2d As New Arcs2d
        Public ReadOnly Property Relations2d As New Relations2d
        Public Sub New(ByVal plane As RefPlane)
            Me.Plane = plane
        End Sub
        Public Sub IncludeEdge(ByVal edge As SolidEdgeGeometry.Edge)
            ' The stub decides by the number of coordinates alone: six values (two x, y, z points)
            ' give a line, and any other count gives a B-spline. The coordinates are kept as
            ' given, z included, whereas the host projects the edge onto the profile's plane.
            If edge.Points.Length = 6 Then
                Lines2d.Keep(New Curve2d(edge.Points))
            Else
                BSplineCurves2d.Keep(New Curve2d(edge.Points))
            End If
        End Sub
    End Class

    Public Class Lines2d
        Inherits HostCollection(Of Curve2d)
        Public Function AddBy2Points(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Curve2d
            ' z is stored as 0 so that a line has the same x, y, z layout as an included edge, and
            ' NodeCount gives 2 for it.
            Return Keep(New Curve2d({x1, y1, 0, x2, y2, 0}))
        End Function
    End Class

    Public Class Circles2d
        Inherits HostCollection(Of Double())
        ''' <summary>Kept as x, y, radius.</summary>
        Public Function AddByCenterRadius(ByVal x As Double, ByVal y As Double, ByVal radius As Double) As Double()
            Return Keep({x, y, radius})
        End Function
    End Class

    Public Class Arcs2d
        Inherits HostCollection(Of Double())
        ''' <summary>Kept as centre, start and end point (counterclockwise from start to end).</summary>
        Public Function AddByCenterStartEnd(ByVal xCenter As Double, ByVal yCenter As Double, ByVal xStart As Double, ByVal yStart As Double,
                                           ByVal xEnd As Double, ByVal yEnd As Double) As Double()
            Return Keep({xCenter, yCenter, xStart, yStart, xEnd, yEnd})
        End Function
    End Class

    Public Class Curve2d
        Public ReadOnly Property Points As Double()
        Public Sub New(ByVal points As Double())
            Me.Points = points
        End Sub
        Public ReadOnly Property NodeCount As Integer
            Get
                ' Three values a node; for example, a curve of 12 values has 4 nodes, which
                ' Host.DescribeProfile prints for B-splines.
                Return Points.Length \ 3
            End Get
        End Property
    End Class

    ''' <summary>Keypoint relations: which node of one element is joined to which node of another.</summary>
    Public Class Relations2d
        Inherits HostCollection(Of Object())
        ''' <summary>
        ''' A Sub here, so the caller gets no relation object back, unlike the host, whose method
        ''' returns the new relation. The four arguments are only kept in order.
        ''' </summary>
        Public Sub AddKeypoint(ByVal Object1 As Object, ByVal Index1 As Integer, ByVal Object2 As Object, ByVal Index2 As Integer)
            Keep({Object1, Index1, Object2, Index2})
        End Sub
    End Class

End Namespace
