''' <summary>
''' Builds a chain of arcs from an N×2 array of x,y rows. The first three rows define the first arc
''' through three points, and each further row extends the chain from the previous arc's end with a
''' shared tangent. Fewer than three rows, or a failed first arc, leaves the list empty. A failure
''' on any later row clears every arc already added, so the list is either the full chain or empty.
''' </summary>
Class ClArcs
    Inherits System.Collections.Generic.List(Of ClArc)

    Public Sub New(pointArray(,) As Double)
        Me.Clear()
        Dim startP As ClGearPoint
        Dim midP As ClGearPoint
        Dim endP As ClGearPoint
        Dim arc As ClArc
        Dim oldArc As ClArc
        Dim ubound As Integer = pointArray.GetUpperBound(0)
        If ubound >= 2 Then
            startP = New ClGearPoint(pointArray(0, 0), pointArray(0, 1))
            midP = New ClGearPoint(pointArray(1, 0), pointArray(1, 1))
            endP = New ClGearPoint(pointArray(2, 0), pointArray(2, 1))
            arc = New ClArc(startP, midP, endP)
            If arc.isArc Then
                Me.Add(arc)
                If ubound > 2 Then
                    startP = Nothing
                    midP = Nothing
                    endP = Nothing
                    oldArc = arc
                    For i As Integer = 3 To ubound
                        endP = New ClGearPoint(pointArray(i, 0), pointArray(i, 1))
                        arc = New ClArc(oldArc, endP)
                        If arc.isArc Then
                            Me.Add(arc)
                            oldArc = arc
                        Else
                            Me.Clear()
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
    End Sub

End Class
