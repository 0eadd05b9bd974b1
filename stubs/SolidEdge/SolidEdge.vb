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
        Public ReadOnly Property Constructions As New Constructions
        Public ReadOnly Property RefPlanes As New RefPlanes
        Public ReadOnly Property ProfileSets As New ProfileSets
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
            Return {New SolidEdgeGeometry.Edge(Points)}
        End Function
    End Class

    Public Class RefPlanes
        Inherits HostCollection(Of RefPlane)
        Public Function AddBy3Points(ByVal NumPoints As Integer, ByVal Entities As Array, ByVal KeyPointTypes As Array, ByVal Flip As Boolean) As RefPlane
            Return Keep(New RefPlane)
        End Function
    End Class

    Public Class RefPlane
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
        Public ReadOnly Property Lines2d As New HostCollection(Of Curve2d)
        Public ReadOnly Property BSplineCurves2d As New HostCollection(Of Curve2d)
        Public ReadOnly Property Relations2d As New Relations2d
        Public Sub New(ByVal plane As RefPlane)
            Me.Plane = plane
        End Sub
        Public Sub IncludeEdge(ByVal edge As SolidEdgeGeometry.Edge)
            If edge.Points.Length = 6 Then
                Lines2d.Keep(New Curve2d(edge.Points))
            Else
                BSplineCurves2d.Keep(New Curve2d(edge.Points))
            End If
        End Sub
    End Class

    Public Class Curve2d
        Public ReadOnly Property Points As Double()
        Public Sub New(ByVal points As Double())
            Me.Points = points
        End Sub
        Public ReadOnly Property NodeCount As Integer
            Get
                Return Points.Length \ 3
            End Get
        End Property
    End Class

    ''' <summary>Keypoint relations: which node of one element is joined to which node of another.</summary>
    Public Class Relations2d
        Inherits HostCollection(Of Object())
        Public Sub AddKeypoint(ByVal Object1 As Object, ByVal Index1 As Integer, ByVal Object2 As Object, ByVal Index2 As Integer)
            Keep({Object1, Index1, Object2, Index2})
        End Sub
    End Class

End Namespace
