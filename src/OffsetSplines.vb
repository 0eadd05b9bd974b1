Imports SolidEdgeGeometry

Module OffsetSplines
    ''' <summary>
    ''' Berechnung der Spirale am Zahnanfang. Teil der Fußwerte
    ''' </summary>
    ''' <param name="radius">der Radius des Rohteils</param>
    ''' <param name="helPitch">Die Steigung des zu fräsenden Zahns</param>
    ''' <param name="breite">Die zu fräsende Zahnbreite</param>
    ''' <param name="schraegungsrichtung">Die Schrägungsrichtung des Zahnverlaufs</param>
    ''' <param name="pfadArray">Das Array in das die Punkte der Spirale eingetragen werden.</param>
    ''' <param name="auslauf">Der Anteil der Geraden der vor und hinter der Spirale gefräst wird.</param>
    ''' <param name="richtung">Die Richtung in die gerechnet werden muss. 1 für volle und erste Einstiche, -1 für den letzten Einstich</param>
    ''' <param name="richtungsArray">Ein Array von 0..2 wo welche Richtung eingetragen wird. {X=0,Y=1,Z=2}</param>
    Public Sub SpiralberechnungAnfangFuss(ByRef radius As Double, ByRef helPitch As Double, ByRef breite As Double, ByRef schraegungsrichtung As Boolean, ByRef pfadArray(,) As Double, ByRef auslauf As Double, ByRef richtung As Double, ByRef richtungsArray() As Integer)
        ' Locals are shared by both branches. phiG is the current helix parameter, with an angle
        ' of phiG * PI radians. ugPhi first holds 2 * phi and later the lift of the current row.
        ' langschneider holds the axial distance from which the lift is measured.
        Dim phi As Double
        Dim phiG As Double
        Dim ugPhi As Double
        Dim stepPhi As Double
        Dim steps As Integer
        Dim i As Integer
        Dim o_schraeg As Boolean
        Dim langschneider As Double

        ' o_schraeg is the hand that is actually drawn. For richtung 1 it equals
        ' schraegungsrichtung, and for richtung -1, where the axial coordinate runs negative, it
        ' is inverted. Negating both the axial and the sine part is a half-turn, so the helix
        ' keeps its hand in space when traced the other way. True puts +sin into column
        ' richtungsArray(1), and False puts -sin there.
        If richtung = 1 Then
            o_schraeg = schraegungsrichtung
        Else
            o_schraeg = Not schraegungsrichtung
        End If

        ' A positive auslauf adds a constant-radius lead-in before the spiral part. Zero or
        ' negative takes the Else branch, which samples breite alone and lifts from row 0.
        If auslauf > 0 Then

            ' phi and ugPhi cancel out. stepPhi = L / (2L / helPitch) = helPitch / 2 for L =
            ' breite + auslauf, so phiG = 2 * i / (1000 * helPitch) and the axial value stepPhi *
            ' phiG is i / 1000. Example: helPitch 100 and row 250 give phiG 0.005, axial 0.25 and
            ' an angle of 0.005 * PI, which is 0.9 degrees, so one full turn takes helPitch of
            ' travel. A helPitch of zero yields infinite or NaN coordinates.
            phi = (breite + auslauf) / helPitch
            phiG = 0
            ugPhi = 2 * phi
            stepPhi = (breite + auslauf) / ugPhi
            ' There is one row per 0.001 of length plus one for the end point. Breite 2 and
            ' auslauf 0.5 give CInt(2500) + 1 = 2501 rows, indices 0 to 2500. CInt already returns
            ' a whole number, so Math.Floor leaves it unchanged.
            steps = CInt((breite + auslauf) * 1000)
            steps = ((Math.Floor(steps)) + 1)

            ' ReDim on the ByRef parameter hands the caller a new steps-by-3 table, so whatever
            ' array was passed in is replaced, not filled. Columns 0, 1 and 2 are X, Y and Z, and
            ' richtungsArray decides which column receives each part.
            ReDim pfadArray(steps - 1, 2)
            ' This is the index of the first spiral row, Floor(0.5 * 1000) = 500 in the example.
            ' Rows before it form the lead-in, and rows from it on also receive the lift below.
            Dim auslaufSteps As Integer = Math.Floor(auslauf * 1000)

            If o_schraeg Then
                ' Lead-in rows 0 to auslaufSteps - 1 circle at the constant radius while advancing
                ' i / 1000 along the axis. The sine part goes into column richtungsArray(1) and
                ' the cosine part into richtungsArray(2).
                For i = 0 To auslaufSteps - 1
                    phiG = (1 / stepPhi) * i / 1000
                    pfadArray(i, richtungsArray(0)) = stepPhi * phiG * richtung
                    pfadArray(i, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
                    pfadArray(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                Next
                ' This row is computed from auslauf itself, not from auslaufSteps / 1000, so the
                ' spiral starts exactly at axial auslauf even when auslauf * 1000 is not whole.
                ' With auslauf 0.5004, row 500 sits at 0.5004 instead of 0.500.
                phiG = (1 / stepPhi) * auslauf 'Erster "Zähler der Spirale"!
                pfadArray(auslaufSteps, richtungsArray(0)) = stepPhi * phiG * richtung
                pfadArray(auslaufSteps, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
                pfadArray(auslaufSteps, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                ' Interior rows are again placed on the 0.001 grid. The last row is left to the
                ' exact-end computation that follows.
                For i = auslaufSteps + 1 To steps - 2
                    phiG = (1 / stepPhi) * i / 1000
                    pfadArray(i, richtungsArray(0)) = stepPhi * phiG * richtung
                    pfadArray(i, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
                    pfadArray(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                Next
                ' The last row is pinned to exactly auslauf + breite, so the path ends at the full
                ' length even where the row grid would stop short of it.
                phiG = (1 / stepPhi) * (auslauf + breite)
                pfadArray(steps - 1, richtungsArray(0)) = stepPhi * phiG * richtung
                pfadArray(steps - 1, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
                pfadArray(steps - 1, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            Else
                ' This is the branch for the other hand. The rows are identical except that the
                ' sine part is negated, so the helix turns the opposite way around the axis.
                For i = 0 To auslaufSteps - 1
                    phiG = (1 / stepPhi) * i / 1000
                    pfadArray(i, richtungsArray(0)) = stepPhi * phiG * richtung
                    pfadArray(i, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI) * -1
                    pfadArray(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                Next
                phiG = (1 / stepPhi) * auslauf 'Erster "Zähler der Spirale"!
                pfadArray(auslaufSteps, richtungsArray(0)) = stepPhi * phiG * richtung
                pfadArray(auslaufSteps, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI) * -1
                pfadArray(auslaufSteps, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                For i = auslaufSteps + 1 To steps - 2
                    phiG = (1 / stepPhi) * i / 1000
                    pfadArray(i, richtungsArray(0)) = stepPhi * phiG * richtung
                    pfadArray(i, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI) * -1
                    pfadArray(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                Next
                phiG = (1 / stepPhi) * (auslauf + breite)
                pfadArray(steps - 1, richtungsArray(0)) = stepPhi * phiG * richtung
                pfadArray(steps - 1, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI) * -1
                pfadArray(steps - 1, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            End If

            ' When the axis is the Y column (richtungsArray(0) = 1), the circle gets a
            ' quarter-turn. Since cos(PI/2) is about 0 and sin(PI/2) = 1, the pair (a, b) in the
            ' sine and cosine columns becomes (b, -a), up to rounding near 1e-16. The lift code
            ' below is written for the turned coordinates, so this step must come first.
            If richtungsArray(0) = 1 Then
                For i = 0 To steps - 1
                    Dim ugPhiY As Double = pfadArray(i, richtungsArray(1))
                    Dim ugPhiZ As Double = pfadArray(i, richtungsArray(2))

                    pfadArray(i, richtungsArray(1)) = (ugPhiY * Math.Cos(Math.PI / 2)) + (ugPhiZ * Math.Sin(Math.PI / 2))
                    pfadArray(i, richtungsArray(2)) = (ugPhiZ * Math.Cos(Math.PI / 2)) - (ugPhiY * Math.Sin(Math.PI / 2))
                Next
            End If

            ' The lift applies to the spiral rows only. s = (i - auslaufSteps) / 1000 is the axial
            ' distance since the spiral began, clamped to breite. ugPhi = breite - Sqrt(breite^2 -
            ' s^2) then rises along a quarter circle of radius breite from 0 to breite. Example
            ' for breite 2: s = 1 gives 2 - Sqrt(3) ≈ 0.268, and s = 2 gives 2. The clamp keeps
            ' the Sqrt argument from going negative.
            For i = auslaufSteps To steps - 1
                langschneider = ((i - auslaufSteps) / 1000)
                If langschneider > breite Then langschneider = breite
                ugPhi = Math.Sqrt((breite * breite) - (langschneider * langschneider))
                ugPhi = breite - ugPhi


                ' The lift is added along the radial direction of the current point. 360 /
                ' (helPitch * 1000) * i degrees equals the helix angle phiG * PI of row i, so Y
                ' and Z grow by ugPhi * sin and ugPhi * cos and the radius becomes radius + ugPhi.
                ' The angle is negated exactly when the sine part was negated above.
                If richtungsArray(0) = 0 Then
                    If o_schraeg Then
                        pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                    Else
                        pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                    End If
                ElseIf richtungsArray(0) = 1 Then
                    If schraegungsrichtung Then
                        If o_schraeg Then
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        Else
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        End If
                    Else
                        If o_schraeg Then
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        Else
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        End If
                    End If
                ElseIf richtungsArray(0) = 2 Then
                    If o_schraeg Then
                        pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                    Else
                        pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1 * (Math.PI / 180))))
                        pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1 * (Math.PI / 180))))
                    End If
                End If

            Next
        Else
            ' Without auslauf the path covers breite only, with steps = Floor(breite * 1000) + 1,
            ' for example 2001 rows for breite 2. stepPhi is still helPitch / 2. Every row belongs
            ' to the spiral, so the lift below starts at row 0.
            phi = breite / helPitch
            phiG = 0
            ugPhi = 2 * phi
            stepPhi = breite / ugPhi
            steps = Math.Floor(breite * 1000) + 1
            ReDim pfadArray(steps - 1, 2)
            If o_schraeg Then
                For i = 0 To steps - 2
                    phiG = (1 / stepPhi) * i / 1000
                    pfadArray(i, richtungsArray(0)) = stepPhi * phiG * richtung
                    pfadArray(i, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
                    pfadArray(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                Next
                ' This row is the end of the path. It is placed at exactly breite along the axis,
                ' whatever the Floor above cut off.
                phiG = (1 / stepPhi) * breite 'Erster "Zähler der Spirale"!
                pfadArray(steps - 1, richtungsArray(0)) = stepPhi * phiG * richtung
                pfadArray(steps - 1, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
                pfadArray(steps - 1, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            Else
                For i = 0 To steps - 2
                    phiG = (1 / stepPhi) * i / 1000
                    pfadArray(i, richtungsArray(0)) = stepPhi * phiG * richtung
                    pfadArray(i, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI) * -1
                    pfadArray(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                Next
                phiG = (1 / stepPhi) * breite 'Erster "Zähler der Spirale"!
                pfadArray(steps - 1, richtungsArray(0)) = stepPhi * phiG * richtung
                pfadArray(steps - 1, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI) * -1
                pfadArray(steps - 1, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            End If

            ' This is the same quarter-turn as in the auslauf branch. It must run before the
            ' Y-axis lift formulas below.
            If richtungsArray(0) = 1 Then
                For i = 0 To steps - 1
                    Dim ugPhiY As Double = pfadArray(i, richtungsArray(1))
                    Dim ugPhiZ As Double = pfadArray(i, richtungsArray(2))

                    pfadArray(i, richtungsArray(1)) = (ugPhiY * Math.Cos(Math.PI / 2)) + (ugPhiZ * Math.Sin(Math.PI / 2))
                    pfadArray(i, richtungsArray(2)) = (ugPhiZ * Math.Cos(Math.PI / 2)) - (ugPhiY * Math.Sin(Math.PI / 2))
                Next
            End If


            ' The lift is measured from row 0 because there is no lead-in. Row i gets breite -
            ' Sqrt(breite^2 - (i/1000)^2), which reaches breite at the last row. For the Z axis
            ' this branch also tests schraegungsrichtung, but both outcomes apply the same
            ' formulas.
            For i = 0 To steps - 1
                langschneider = (i / 1000)
                If langschneider > breite Then langschneider = breite
                ugPhi = Math.Sqrt((breite * breite) - (langschneider * langschneider))
                ugPhi = breite - ugPhi

                If richtungsArray(0) = 0 Then
                    If o_schraeg Then
                        pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                    Else
                        pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                    End If
                ElseIf richtungsArray(0) = 1 Then
                    If schraegungsrichtung Then
                        If o_schraeg Then
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        Else
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        End If
                    Else
                        If o_schraeg Then
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        Else
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        End If
                    End If
                ElseIf richtungsArray(0) = 2 Then
                    If schraegungsrichtung Then
                        If o_schraeg Then
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        Else
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1 * (Math.PI / 180))))
                            pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1 * (Math.PI / 180))))
                        End If
                    Else
                        If o_schraeg Then
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        Else
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1 * (Math.PI / 180))))
                            pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1 * (Math.PI / 180))))
                        End If
                    End If
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Berechnung der Spirale am Zahnanfang. Teil der Kopfwerte
    ''' </summary>
    ''' <param name="radius">der Radius des Rohteils</param>
    ''' <param name="helPitch">Die Steigung des zu fräsenden Zahns</param>
    ''' <param name="breite">Die zu fräsende Zahnbreite</param>
    ''' <param name="schraegungsrichtung">Die Schrägungsrichtung des Zahnverlaufs</param>
    ''' <param name="pfadArray">Das Array in das die Punkte der Spirale eingetragen werden.</param>
    ''' <param name="auslauf">Der Anteil der Geraden der vor und hinter der Spirale gefräst wird.</param>
    ''' <param name="richtung">Die Richtung in die gerechnet werden muss. 1 für volle und erste Einstiche, -1 für den letzten Einstich</param>
    ''' <param name="richtungsArray">Ein Array von 0..2 wo welche Richtung eingetragen wird. {X=0,Y=1,Z=2}</param>
    Public Sub SpiralberechnungAnfangKopf(ByRef radius As Double, ByRef helPitch As Double, ByRef breite As Double, ByRef schraegungsrichtung As Boolean, ByRef pfadArray(,) As Double, ByRef auslauf As Double, ByRef richtung As Double, ByRef richtungsArray() As Integer)

        ' The locals have the same roles as in SpiralberechnungAnfangFuss. auslaufSteps is
        ' declared here at method level so that both branches can use it.
        Dim phi As Double
        Dim phiG As Double
        Dim ugPhi As Double
        Dim stepPhi As Double
        Dim steps As Integer
        Dim i As Integer
        Dim o_schraeg As Boolean
        Dim langschneider As Double
        Dim auslaufSteps As Integer

        ' The hand selection is the same as in SpiralberechnungAnfangFuss: o_schraeg is
        ' schraegungsrichtung for richtung 1 and its inverse otherwise.
        If richtung = 1 Then
            o_schraeg = schraegungsrichtung
        Else
            o_schraeg = Not schraegungsrichtung
        End If

        If auslauf > 0 Then

            ' Unlike the Fuss routine, the spiral part here is SE.fraeserRadius long instead of
            ' breite, and breite only sets how far the radius is lifted. Example: SE.fraeserRadius
            ' 5 and auslauf 0.5 give steps = 5501 and auslaufSteps = 500. stepPhi is still
            ' helPitch / 2.
            phi = (SE.fraeserRadius + auslauf) / helPitch
            phiG = 0
            ugPhi = 2 * phi
            stepPhi = (SE.fraeserRadius + auslauf) / ugPhi
            steps = CInt((SE.fraeserRadius + auslauf) * 1000)
            steps = ((Math.Floor(steps)) + 1)

            ReDim pfadArray(steps - 1, 2)

            ' In the Else branch auslaufSteps is never assigned, so it keeps the Integer default
            ' 0. The side-offset setup there uses that value.
            auslaufSteps = Math.Floor(auslauf * 1000)
            If o_schraeg Then
                ' The lead-in rows sit at the constant radius, i / 1000 along the axis, as in the
                ' Fuss routine.
                For i = 0 To auslaufSteps - 1
                    phiG = (1 / stepPhi) * i / 1000
                    pfadArray(i, richtungsArray(0)) = stepPhi * phiG * richtung
                    pfadArray(i, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
                    pfadArray(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                Next
                phiG = (1 / stepPhi) * auslauf 'Erster "Zähler der Spirale"!
                pfadArray(auslaufSteps, richtungsArray(0)) = stepPhi * phiG * richtung
                pfadArray(auslaufSteps, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
                pfadArray(auslaufSteps, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                For i = auslaufSteps + 1 To steps - 2
                    phiG = (1 / stepPhi) * i / 1000
                    pfadArray(i, richtungsArray(0)) = stepPhi * phiG * richtung
                    pfadArray(i, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
                    pfadArray(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                Next
                ' The end row is pinned to exactly auslauf + SE.fraeserRadius along the axis.
                phiG = (1 / stepPhi) * (auslauf + SE.fraeserRadius)
                pfadArray(steps - 1, richtungsArray(0)) = stepPhi * phiG * richtung
                pfadArray(steps - 1, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
                pfadArray(steps - 1, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            Else
                ' This mirrors the rows above for the other hand, with the sine part negated.
                For i = 0 To auslaufSteps - 1
                    phiG = (1 / stepPhi) * i / 1000
                    pfadArray(i, richtungsArray(0)) = stepPhi * phiG * richtung
                    pfadArray(i, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI) * -1
                    pfadArray(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                Next
                phiG = (1 / stepPhi) * auslauf 'Erster "Zähler der Spirale"!
                pfadArray(auslaufSteps, richtungsArray(0)) = stepPhi * phiG * richtung
                pfadArray(auslaufSteps, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI) * -1
                pfadArray(auslaufSteps, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                For i = auslaufSteps + 1 To steps - 2
                    phiG = (1 / stepPhi) * i / 1000
                    pfadArray(i, richtungsArray(0)) = stepPhi * phiG * richtung
                    pfadArray(i, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI) * -1
                    pfadArray(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                Next
                phiG = (1 / stepPhi) * (auslauf + SE.fraeserRadius)
                pfadArray(steps - 1, richtungsArray(0)) = stepPhi * phiG * richtung
                pfadArray(steps - 1, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI) * -1
                pfadArray(steps - 1, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            End If

            ' This is the quarter-turn of the sine and cosine columns for a Y axis. It must run
            ' before the lift and side offset are added.
            If richtungsArray(0) = 1 Then
                For i = 0 To steps - 1
                    Dim ugPhiY As Double = pfadArray(i, richtungsArray(1))
                    Dim ugPhiZ As Double = pfadArray(i, richtungsArray(2))

                    pfadArray(i, richtungsArray(1)) = (ugPhiY * Math.Cos(Math.PI / 2)) + (ugPhiZ * Math.Sin(Math.PI / 2))
                    pfadArray(i, richtungsArray(2)) = (ugPhiZ * Math.Cos(Math.PI / 2)) - (ugPhiY * Math.Sin(Math.PI / 2))
                Next
            End If

            ' fraeserLiftRadius stretches the quarter-circle lift over the whole SE.fraeserRadius.
            ' s is divided by SE.fraeserRadius / breite, so the lift reaches breite only at the
            ' end. fraeserStepsY = (SE.fraeserRadius - breite) / fraesersteps is the per-row
            ' pull-back along the axis. Example: radius 5, breite 2 and 5001 lift rows give about
            ' 0.0006 per row.
            Dim fraeserLiftRadius As Double = SE.fraeserRadius / breite
            Dim fraesersteps As Integer = steps - auslaufSteps
            Dim fraeserStepsY As Double = (SE.fraeserRadius - breite) * 1000 / fraesersteps / 1000
            Dim sideOffset As Double = 0
            ' Each row receives the side offset accumulated so far, and only then is the offset
            ' incremented. The first lifted row is therefore not shifted, and the last one is
            ' shifted by (fraesersteps - 1) * fraeserStepsY, about 2.9994 in the example. That
            ' pulls the axial end back from 5.5 to about 2.5006.
            For i = auslaufSteps To steps - 1
                langschneider = ((i - auslaufSteps) / 1000)
                langschneider /= fraeserLiftRadius
                If langschneider > breite Then langschneider = breite
                ugPhi = Math.Sqrt((breite * breite) - (langschneider * langschneider))
                ugPhi = breite - ugPhi
                ' In every branch the shift is subtracted when o_schraeg equals
                ' schraegungsrichtung, which happens for richtung 1, and added for richtung -1.
                ' Either way it pulls the point back toward the start of the path. The Y and Z
                ' parts get the same radial lift as in the Fuss routine.
                If richtungsArray(0) = 0 Then
                    If o_schraeg Then
                        If schraegungsrichtung Then
                            pfadArray(i, richtungsArray(0)) -= (sideOffset)
                        Else
                            pfadArray(i, richtungsArray(0)) += (sideOffset)
                        End If
                        sideOffset += fraeserStepsY
                        pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                    Else
                        If schraegungsrichtung Then
                            pfadArray(i, richtungsArray(0)) += (sideOffset)
                        Else
                            pfadArray(i, richtungsArray(0)) -= (sideOffset)
                        End If
                        sideOffset += fraeserStepsY
                        pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                    End If

                ElseIf richtungsArray(0) = 1 Then
                    ' For the Y axis the lift uses the quarter-turned (cos, -sin) direction. The
                    ' four combinations give the same shift signs as in the X case.
                    If schraegungsrichtung Then
                        If o_schraeg Then
                            pfadArray(i, richtungsArray(0)) -= (sideOffset)
                            sideOffset += fraeserStepsY
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        Else
                            pfadArray(i, richtungsArray(0)) += (sideOffset)
                            sideOffset += fraeserStepsY
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        End If
                    Else
                        If o_schraeg Then
                            pfadArray(i, richtungsArray(0)) += (sideOffset)
                            sideOffset += fraeserStepsY
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        Else
                            pfadArray(i, richtungsArray(0)) -= (sideOffset)
                            sideOffset += fraeserStepsY
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        End If
                    End If
                ElseIf richtungsArray(0) = 2 Then
                    ' For the Z axis the shift rule is the same, and the lift uses the X-axis
                    ' formulas.
                    If o_schraeg Then
                        If schraegungsrichtung Then
                            pfadArray(i, richtungsArray(0)) -= (sideOffset)

                        Else
                            pfadArray(i, richtungsArray(0)) += (sideOffset)
                        End If
                        sideOffset += fraeserStepsY
                        pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                    Else
                        If schraegungsrichtung Then
                            pfadArray(i, richtungsArray(0)) += (sideOffset)
                        Else
                            pfadArray(i, richtungsArray(0)) -= (sideOffset)
                        End If
                        sideOffset += fraeserStepsY
                        pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1 * (Math.PI / 180))))
                        pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1 * (Math.PI / 180))))
                    End If

                End If

            Next
        Else
            ' Without auslauf only the spiral is sampled, over SE.fraeserRadius. A radius of 5
            ' gives Floor(5 * 1000) + 1 = 5001 rows.
            phi = (SE.fraeserRadius / helPitch)
            phiG = 0
            ugPhi = 2 * phi
            stepPhi = SE.fraeserRadius / ugPhi
            steps = CInt(Math.Floor(SE.fraeserRadius * 1000) + 1)
            ReDim pfadArray(steps - 1, 2)
            ' Rows 0 to steps - 2 lie on the grid, and the last row is pinned to exactly
            ' SE.fraeserRadius along the axis. The sine part is negated in the Else branch.
            If o_schraeg Then
                For i = 0 To steps - 2
                    phiG = (1 / stepPhi) * i / 1000
                    pfadArray(i, richtungsArray(0)) = stepPhi * phiG * richtung
                    pfadArray(i, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
                    pfadArray(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                Next
                phiG = (1 / stepPhi) * SE.fraeserRadius 'Erster "Zähler der Spirale"!
                pfadArray(steps - 1, richtungsArray(0)) = stepPhi * phiG * richtung
                pfadArray(steps - 1, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
                pfadArray(steps - 1, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            Else
                For i = 0 To steps - 2
                    phiG = (1 / stepPhi) * i / 1000
                    pfadArray(i, richtungsArray(0)) = stepPhi * phiG * richtung
                    pfadArray(i, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI) * -1
                    pfadArray(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
                Next
                phiG = (1 / stepPhi) * SE.fraeserRadius 'Erster "Zähler der Spirale"!
                pfadArray(steps - 1, richtungsArray(0)) = stepPhi * phiG * richtung
                pfadArray(steps - 1, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI) * -1
                pfadArray(steps - 1, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            End If

            If richtungsArray(0) = 1 Then
                For i = 0 To steps - 1
                    Dim ugPhiY As Double = pfadArray(i, richtungsArray(1))
                    Dim ugPhiZ As Double = pfadArray(i, richtungsArray(2))

                    pfadArray(i, richtungsArray(1)) = (ugPhiY * Math.Cos(Math.PI / 2)) + (ugPhiZ * Math.Sin(Math.PI / 2))
                    pfadArray(i, richtungsArray(2)) = (ugPhiZ * Math.Cos(Math.PI / 2)) - (ugPhiY * Math.Sin(Math.PI / 2))
                Next
            End If

            ' auslaufSteps is still 0 here, so fraesersteps equals steps and the side offset and
            ' lift are spread over every row from 0.
            Dim fraeserLiftRadius As Double = SE.fraeserRadius / breite
            Dim fraesersteps As Integer = steps - auslaufSteps
            Dim fraeserStepsY As Double = (SE.fraeserRadius - breite) * 1000 / fraesersteps / 1000
            Dim sideOffset As Double = 0

            ' The lift uses i / 1000 scaled by breite / SE.fraeserRadius. With radius 5 and breite
            ' 2, row 2500 gives s = 1 and a lift of 2 - Sqrt(3) ≈ 0.268.
            For i = 0 To steps - 1
                langschneider = (i / 1000)
                langschneider /= fraeserLiftRadius
                If langschneider > breite Then langschneider = breite
                ugPhi = Math.Sqrt((breite * breite) - (langschneider * langschneider))
                ugPhi = breite - ugPhi
                If richtungsArray(0) = 0 Then
                    If o_schraeg Then
                        If schraegungsrichtung Then
                            pfadArray(i, richtungsArray(0)) -= (sideOffset)
                        Else
                            pfadArray(i, richtungsArray(0)) += (sideOffset)
                        End If
                        sideOffset += fraeserStepsY
                        pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                    Else
                        If schraegungsrichtung Then
                            pfadArray(i, richtungsArray(0)) += (sideOffset)
                        Else
                            pfadArray(i, richtungsArray(0)) -= (sideOffset)
                        End If
                        sideOffset += fraeserStepsY
                        pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                    End If

                ElseIf richtungsArray(0) = 1 Then
                    If schraegungsrichtung Then
                        If o_schraeg Then
                            pfadArray(i, richtungsArray(0)) -= (sideOffset)
                            sideOffset += fraeserStepsY
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        Else
                            pfadArray(i, richtungsArray(0)) += (sideOffset)
                            sideOffset += fraeserStepsY
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        End If
                    Else
                        If o_schraeg Then
                            pfadArray(i, richtungsArray(0)) += (sideOffset)
                            sideOffset += fraeserStepsY
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        Else
                            pfadArray(i, richtungsArray(0)) -= (sideOffset)
                            sideOffset += fraeserStepsY
                            pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                            pfadArray(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        End If
                    End If
                ElseIf richtungsArray(0) = 2 Then
                    If o_schraeg Then
                        If schraegungsrichtung Then
                            pfadArray(i, richtungsArray(0)) -= (sideOffset)

                        Else
                            pfadArray(i, richtungsArray(0)) += (sideOffset)
                        End If
                        sideOffset += fraeserStepsY
                        pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                    Else
                        If schraegungsrichtung Then
                            pfadArray(i, richtungsArray(0)) += (sideOffset)
                        Else
                            pfadArray(i, richtungsArray(0)) -= (sideOffset)
                        End If
                        sideOffset += fraeserStepsY
                        pfadArray(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1 * (Math.PI / 180))))
                        pfadArray(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1 * (Math.PI / 180))))
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Berechnung der Spirale am Zahnende. Teil der Fußwerte
    ''' </summary>
    ''' <param name="radius">der Radius des Rohteils</param>
    ''' <param name="helPitch">Die Steigung des zu fräsenden Zahns</param>
    ''' <param name="breite">Die zu fräsende Zahnbreite</param>
    ''' <param name="schraegungsrichtung">Die Schrägungsrichtung des Zahnverlaufs</param>
    ''' <param name="pfadArray">Das Array in das die Punkte der Spirale eingetragen werden.</param>
    ''' <param name="zahnBreite">Der Anteil der Geraden der vor und hinter der Spirale gefräst wird.</param>
    ''' <param name="richtung">Die Richtung in die gerechnet werden muss. 1 für volle und erste Einstiche, -1 für den letzten Einstich</param>
    ''' <param name="richtungsArray">Ein Array von 0..2 wo welche Richtung eingetragen wird. {X=0,Y=1,Z=2}</param>
    Public Sub SpiralberechnungEndeFuss(ByRef radius As Double, ByRef helPitch As Double, ByRef breite As Double, ByRef schraegungsrichtung As Boolean, ByRef pfadArray(,) As Double, ByRef zahnBreite As Double, ByRef richtung As Double, ByRef richtungsArray() As Integer)
        'as long as we deal with a fraeser for cutting, we have to mirror the out given values to get the fraeser in the right spin number...
        Dim schraeg_mirrored As Boolean
        ' schraeg_mirrored is the inverse of the o_schraeg used by the Anfang routines, and the
        ' branches below are swapped to match: True negates the sine part and the lift angle. For
        ' equal inputs the rows therefore trace the same helix as SpiralberechnungAnfangFuss.
        If richtung = 1 Then

            schraeg_mirrored = Not (schraegungsrichtung)
        Else
            schraeg_mirrored = schraegungsrichtung
        End If
        ' neuRadius plays the part that langschneider has in the Anfang routines: it is the axial
        ' distance since the spiral began.
        Dim phi As Double
        Dim phiG As Double
        Dim ugPhi As Double
        Dim stepPhi As Double
        Dim steps As Integer
        Dim i As Integer
        Dim neuRadius As Double
        ' zwischenArr holds the full path including the zahnBreite lead-in. Only its spiral rows
        ' are copied into pfadArray at the end.
        Dim zwischenArr(,) As Double

        ' zahnBreite plays the part of auslauf here. The table spans zahnBreite + breite, stepPhi
        ' again reduces to helPitch / 2, and row i lies at axial i / 1000. There is no separate
        ' branch for zahnBreite of zero. With zero, auslaufSteps is 0 and the explicit
        ' spiral-start row is row 0 at axial 0.
        phi = (breite + zahnBreite) / helPitch
        phiG = 0
        ugPhi = 2 * phi
        stepPhi = (breite + zahnBreite) / ugPhi
        steps = CInt((breite + zahnBreite) * 1000)
        steps = ((Math.Floor(steps)) + 1)
        ReDim zwischenArr(steps - 1, 2)
        Dim auslaufSteps As Integer = Math.Floor(zahnBreite * 1000)
        If schraeg_mirrored Then
            ' The lead-in rows are computed here but dropped by the copy at the end. The angle of
            ' every later row still counts from axial 0.
            For i = 0 To auslaufSteps - 1
                phiG = (1 / stepPhi) * i / 1000
                zwischenArr(i, richtungsArray(0)) = stepPhi * phiG * richtung
                zwischenArr(i, richtungsArray(1)) = (radius * Math.Sin(phiG * Math.PI)) * -1
                zwischenArr(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            Next
            ' Row auslaufSteps is placed at exactly zahnBreite, so the copied result starts at
            ' that axial position.
            phiG = (1 / stepPhi) * zahnBreite 'Erster "Zähler der Spirale"!
            zwischenArr(auslaufSteps, richtungsArray(0)) = stepPhi * phiG * richtung
            zwischenArr(auslaufSteps, richtungsArray(1)) = (radius * Math.Sin(phiG * Math.PI)) * -1
            zwischenArr(auslaufSteps, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            For i = auslaufSteps + 1 To steps - 2
                phiG = (1 / stepPhi) * i / 1000
                zwischenArr(i, richtungsArray(0)) = stepPhi * phiG * richtung
                zwischenArr(i, richtungsArray(1)) = (radius * Math.Sin(phiG * Math.PI)) * -1
                zwischenArr(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            Next
            ' The last row is pinned to exactly zahnBreite + breite.
            phiG = (1 / stepPhi) * (zahnBreite + breite)
            zwischenArr(steps - 1, richtungsArray(0)) = stepPhi * phiG * richtung
            zwischenArr(steps - 1, richtungsArray(1)) = (radius * Math.Sin(phiG * Math.PI)) * -1
            zwischenArr(steps - 1, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
        Else
            ' This is the other hand, with the sine part positive. It matches the o_schraeg = True
            ' case of the Anfang routines.
            For i = 0 To auslaufSteps - 1
                phiG = (1 / stepPhi) * i / 1000
                zwischenArr(i, richtungsArray(0)) = stepPhi * phiG * richtung
                zwischenArr(i, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
                zwischenArr(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            Next
            phiG = (1 / stepPhi) * zahnBreite 'Erster "Zähler der Spirale"!
            zwischenArr(auslaufSteps, richtungsArray(0)) = stepPhi * phiG * richtung
            zwischenArr(auslaufSteps, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
            zwischenArr(auslaufSteps, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            For i = auslaufSteps + 1 To steps - 2
                phiG = (1 / stepPhi) * i / 1000
                zwischenArr(i, richtungsArray(0)) = stepPhi * phiG * richtung
                zwischenArr(i, richtungsArray(1)) = (radius * Math.Sin(phiG * Math.PI))
                zwischenArr(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            Next
            phiG = (1 / stepPhi) * (zahnBreite + breite)
            zwischenArr(steps - 1, richtungsArray(0)) = stepPhi * phiG * richtung
            zwischenArr(steps - 1, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
            zwischenArr(steps - 1, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
        End If

        ' This is the quarter-turn for a Y-axis path. It runs before the lift, as in the other
        ' routines.
        If richtungsArray(0) = 1 Then
            For i = 0 To steps - 1
                Dim ugPhiY As Double = zwischenArr(i, richtungsArray(1))
                Dim ugPhiZ As Double = zwischenArr(i, richtungsArray(2))

                zwischenArr(i, richtungsArray(1)) = (ugPhiY * Math.Cos(Math.PI / 2)) + (ugPhiZ * Math.Sin(Math.PI / 2))
                zwischenArr(i, richtungsArray(2)) = (ugPhiZ * Math.Cos(Math.PI / 2)) - (ugPhiY * Math.Sin(Math.PI / 2))
            Next
        End If

        ' The quarter-circle lift of radius breite applies to the spiral rows only. It uses the
        ' same formula as SpiralberechnungAnfangFuss, with neuRadius as the axial distance since
        ' row auslaufSteps.
        For i = auslaufSteps To steps - 1
            neuRadius = (i - auslaufSteps) / 1000
            If neuRadius > breite Then neuRadius = breite
            ugPhi = Math.Sqrt((breite * breite) - (neuRadius * neuRadius))
            ugPhi = breite - ugPhi

            ' The lift follows the point's own angle, with the sign matching the sine part written
            ' above. For the Y axis both values of schraegungsrichtung apply the same formulas.
            If richtungsArray(0) = 0 Then
                If schraeg_mirrored Then
                    zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                    zwischenArr(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                Else
                    zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                    zwischenArr(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                End If
            ElseIf richtungsArray(0) = 1 Then
                If schraegungsrichtung Then
                    If schraeg_mirrored Then
                        zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        zwischenArr(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                    Else
                        zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        zwischenArr(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                    End If
                Else
                    If schraeg_mirrored Then
                        zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        zwischenArr(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                    Else
                        zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        zwischenArr(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                    End If
                End If
            ElseIf richtungsArray(0) = 2 Then
                If schraeg_mirrored Then
                    zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                    zwischenArr(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                Else
                    zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                    zwischenArr(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                End If
            End If
        Next

        ' The result keeps CInt(breite * 1000) + 1 rows, for example 2001 for breite 2, copied
        ' from row auslaufSteps on. The coordinates are not shifted, so the first returned point
        ' lies at axial zahnBreite * richtung, not at 0.
        steps = CInt(breite * 1000)
        steps = ((Math.Floor(steps)) + 1)
        ReDim pfadArray(steps - 1, 2)

        For i = 0 To steps - 1
            ' Columns are copied by fixed index 0 to 2, so the placement chosen through
            ' richtungsArray above is kept.
            pfadArray(i, 0) = zwischenArr(auslaufSteps + i, 0)
            pfadArray(i, 1) = zwischenArr(auslaufSteps + i, 1)
            pfadArray(i, 2) = zwischenArr(auslaufSteps + i, 2)
        Next

    End Sub

    ''' <summary>
    ''' Berechnung der Spirale am Zahnende. Teil der Kopfwerte
    ''' </summary>
    ''' <param name="radius">der Radius des Rohteils</param>
    ''' <param name="helPitch">Die Steigung des zu fräsenden Zahns</param>
    ''' <param name="breite">Die zu fräsende Zahnbreite</param>
    ''' <param name="schraegungsrichtung">Die Schrägungsrichtung des Zahnverlaufs</param>
    ''' <param name="pfadArray">Das Array in das die Punkte der Spirale eingetragen werden.</param>
    ''' <param name="zahnBreite">Der Anteil der Geraden der vor und hinter der Spirale gefräst wird.</param>
    ''' <param name="richtung">Die Richtung in die gerechnet werden muss. 1 für volle und erste Einstiche, -1 für den letzten Einstich</param>
    ''' <param name="richtungsArray">Ein Array von 0..2 wo welche Richtung eingetragen wird. {X=0,Y=1,Z=2}</param>
    Public Sub SpiralberechnungEndeKopf(ByRef radius As Double, ByRef helPitch As Double, ByRef breite As Double, ByRef schraegungsrichtung As Boolean, ByRef pfadArray(,) As Double, ByRef zahnBreite As Double, ByRef richtung As Double, ByRef richtungsArray() As Integer)

        Dim schraeg_mirrored As Boolean
        ' This is the same inverted hand flag as in SpiralberechnungEndeFuss. For equal inputs it
        ' gives the same helix as SpiralberechnungAnfangKopf.
        If richtung = 1 Then
            schraeg_mirrored = Not (schraegungsrichtung)
        Else
            schraeg_mirrored = schraegungsrichtung
        End If
        Dim phi As Double
        Dim phiG As Double
        Dim ugPhi As Double
        Dim stepPhi As Double
        Dim steps As Integer
        Dim i As Integer
        Dim neuRadius As Double
        Dim zwischenArr(,) As Double

        ' The full table spans zahnBreite + SE.fraeserRadius, for example 5501 rows for 0.5 and 5,
        ' with row i at axial i / 1000. stepPhi again reduces to helPitch / 2.
        phi = (SE.fraeserRadius + zahnBreite) / helPitch
        ugPhi = 2 * phi
        stepPhi = (SE.fraeserRadius + zahnBreite) / ugPhi
        steps = CInt((SE.fraeserRadius + zahnBreite) * 1000)
        steps = ((Math.Floor(steps)) + 1)
        ReDim zwischenArr(steps - 1, 2)

        Dim auslaufSteps As Integer = Math.Floor(zahnBreite * 1000)
        If schraeg_mirrored Then
            ' These are the lead-in rows of the Kopf end path. The final copy drops them again.
            For i = 0 To auslaufSteps - 1
                phiG = (1 / stepPhi) * i / 1000
                zwischenArr(i, richtungsArray(0)) = stepPhi * phiG * richtung
                zwischenArr(i, richtungsArray(1)) = (radius * Math.Sin(phiG * Math.PI)) * -1
                zwischenArr(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            Next
            phiG = (1 / stepPhi) * zahnBreite 'Erster "Zähler der Spirale"!
            zwischenArr(auslaufSteps, richtungsArray(0)) = stepPhi * phiG * richtung
            zwischenArr(auslaufSteps, richtungsArray(1)) = (radius * Math.Sin(phiG * Math.PI)) * -1
            zwischenArr(auslaufSteps, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            For i = auslaufSteps + 1 To steps - 2
                phiG = (1 / stepPhi) * i / 1000
                zwischenArr(i, richtungsArray(0)) = stepPhi * phiG * richtung
                zwischenArr(i, richtungsArray(1)) = (radius * Math.Sin(phiG * Math.PI)) * -1
                zwischenArr(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            Next
            ' The last row is pinned to exactly zahnBreite + SE.fraeserRadius.
            phiG = (1 / stepPhi) * (zahnBreite + SE.fraeserRadius)
            zwischenArr(steps - 1, richtungsArray(0)) = stepPhi * phiG * richtung
            zwischenArr(steps - 1, richtungsArray(1)) = (radius * Math.Sin(phiG * Math.PI)) * -1
            zwischenArr(steps - 1, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
        Else
            For i = 0 To auslaufSteps - 1
                phiG = (1 / stepPhi) * i / 1000
                zwischenArr(i, richtungsArray(0)) = stepPhi * phiG * richtung
                zwischenArr(i, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
                zwischenArr(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            Next
            phiG = (1 / stepPhi) * zahnBreite 'Erster "Zähler der Spirale"!
            zwischenArr(auslaufSteps, richtungsArray(0)) = stepPhi * phiG * richtung
            zwischenArr(auslaufSteps, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
            zwischenArr(auslaufSteps, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            For i = auslaufSteps + 1 To steps - 2
                phiG = (1 / stepPhi) * i / 1000
                zwischenArr(i, richtungsArray(0)) = stepPhi * phiG * richtung
                zwischenArr(i, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
                zwischenArr(i, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
            Next
            phiG = (1 / stepPhi) * (zahnBreite + SE.fraeserRadius)
            zwischenArr(steps - 1, richtungsArray(0)) = stepPhi * phiG * richtung
            zwischenArr(steps - 1, richtungsArray(1)) = radius * Math.Sin(phiG * Math.PI)
            zwischenArr(steps - 1, richtungsArray(2)) = radius * Math.Cos(phiG * Math.PI)
        End If

        ' This is the quarter-turn for the Y axis. It runs before the lift and shift, as in
        ' SpiralberechnungAnfangKopf.
        If richtungsArray(0) = 1 Then
            For i = 0 To steps - 1
                Dim ugPhiY As Double = zwischenArr(i, richtungsArray(1))
                Dim ugPhiZ As Double = zwischenArr(i, richtungsArray(2))

                zwischenArr(i, richtungsArray(1)) = (ugPhiY * Math.Cos(Math.PI / 2)) + (ugPhiZ * Math.Sin(Math.PI / 2))
                zwischenArr(i, richtungsArray(2)) = (ugPhiZ * Math.Cos(Math.PI / 2)) - (ugPhiY * Math.Sin(Math.PI / 2))
            Next
        End If

        ' The lift is stretched and the axis pulled back the same way as in
        ' SpiralberechnungAnfangKopf. The lift reaches breite after SE.fraeserRadius of travel,
        ' and each lifted row is pulled back by the shift accumulated before it.
        Dim fraeserLiftRadius As Double = SE.fraeserRadius / breite
        Dim fraesersteps As Integer = steps - auslaufSteps
        Dim fraeserStepsY As Double = (SE.fraeserRadius - breite) * 1000 / fraesersteps / 1000
        Dim sideOffset As Double = 0
        For i = auslaufSteps To steps - 1
            neuRadius = (i - auslaufSteps) / 1000
            neuRadius /= fraeserLiftRadius
            If neuRadius > breite Then neuRadius = breite
            ugPhi = Math.Sqrt((breite * breite) - (neuRadius * neuRadius))
            ugPhi = breite - ugPhi

            ' In every branch the shift is added when schraeg_mirrored equals schraegungsrichtung,
            ' which is the case for richtung -1, and subtracted for richtung 1. So it points back
            ' toward the start of the path, as in the Anfang routines.
            If richtungsArray(0) = 0 Then
                If schraeg_mirrored Then
                    If schraegungsrichtung Then
                        zwischenArr(i, richtungsArray(0)) += (sideOffset)
                    Else
                        zwischenArr(i, richtungsArray(0)) -= (sideOffset)
                    End If
                    sideOffset += fraeserStepsY
                    zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                    zwischenArr(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                Else
                    If schraegungsrichtung Then
                        zwischenArr(i, richtungsArray(0)) -= (sideOffset)
                    Else
                        zwischenArr(i, richtungsArray(0)) += (sideOffset)
                    End If
                    sideOffset += fraeserStepsY
                    zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                    zwischenArr(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                End If
            ElseIf richtungsArray(0) = 1 Then
                ' In the Y-axis case the lift runs along the quarter-turned direction, and the
                ' shift signs follow the rule above.
                If schraegungsrichtung Then
                    If schraeg_mirrored Then
                        zwischenArr(i, richtungsArray(0)) += (sideOffset)
                        sideOffset += fraeserStepsY
                        zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        zwischenArr(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                    Else
                        zwischenArr(i, richtungsArray(0)) -= (sideOffset)
                        sideOffset += fraeserStepsY
                        zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * Math.PI / 180)))
                        zwischenArr(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * Math.PI / 180)))
                    End If
                Else
                    If schraeg_mirrored Then
                        zwischenArr(i, richtungsArray(0)) -= (sideOffset)
                        sideOffset += fraeserStepsY
                        zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                        zwischenArr(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                    Else
                        zwischenArr(i, richtungsArray(0)) += (sideOffset)
                        sideOffset += fraeserStepsY
                        zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                        zwischenArr(i, richtungsArray(2)) -= (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                    End If
                End If
            ElseIf richtungsArray(0) = 2 Then
                If schraeg_mirrored Then
                    If schraegungsrichtung Then
                        zwischenArr(i, richtungsArray(0)) += (sideOffset)

                    Else
                        zwischenArr(i, richtungsArray(0)) -= (sideOffset)
                    End If
                    sideOffset += fraeserStepsY
                    zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                    zwischenArr(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i) * -1) * Math.PI / 180))
                Else
                    If schraegungsrichtung Then
                        zwischenArr(i, richtungsArray(0)) -= (sideOffset)

                    Else
                        zwischenArr(i, richtungsArray(0)) += (sideOffset)
                    End If
                    sideOffset += fraeserStepsY
                    zwischenArr(i, richtungsArray(1)) += (ugPhi * Math.Sin(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                    zwischenArr(i, richtungsArray(2)) += (ugPhi * Math.Cos(((360 / (helPitch * 1000) * i)) * Math.PI / 180))
                End If

            End If


        Next
        ' Only CInt(SE.fraeserRadius * 1000) + 1 rows from auslaufSteps on are returned, for
        ' example 5001 for a radius of 5. The first of them lies at axial zahnBreite * richtung
        ' and carries no shift.
        steps = CInt(SE.fraeserRadius * 1000)
        steps = ((Math.Floor(steps)) + 1)
        ReDim pfadArray(steps - 1, 2)

        ' Whole rows are copied by fixed column index, so the column placement chosen through
        ' richtungsArray is preserved.
        For i = 0 To steps - 1
            pfadArray(i, 0) = zwischenArr(auslaufSteps + i, 0)
            pfadArray(i, 1) = zwischenArr(auslaufSteps + i, 1)
            pfadArray(i, 2) = zwischenArr(auslaufSteps + i, 2)
        Next

    End Sub


    'getPoint erledigt das von den vier Segmenten als Vorbereitung fuer getPartPoint
    'ueber das richtungsArray kann festgelegt werden welcher Punkt konvertiert wird. ist 0 < x, 0 < y und 0 < z
    'point ist ein 3D Points welcher aus dem Konstruieren der Verzahnung stammt
    'auslauf ist der Zahnfuß bzw Kopfauslauf
    'helPitch ist das maß das den Spiralwinkel angibt

    ''' <summary>
    ''' Erzeugt die Punkte für die Konvertierung. Muss für jedes Segment einzelnd aufgerufen werden. 
    ''' </summary>
    ''' <param name="richtungsArray">Ein Array von 0..2 wo welche Richtung eingetragen wird. {X=0,Y=1,Z=2}</param>
    ''' <param name="point">Der Punkt der Konvertiert werden soll. Einer der nach der Konstrukion der Verzahnung entstand</param>
    ''' <param name="auslauf">Der Anteil der Geraden der vor und hinter der Spirale gefräst wird.</param>
    ''' <param name="helPitch">Die Steigung des zu fräsenden Zahns</param>
    ''' <param name="richtung">Die Richtung in die gerechnet werden muss. 1 für volle und erste Einstiche, -1 für den letzten Einstich</param>
    ''' <param name="prozent">Prozentualen Stand der gefraesten Spirale</param>
    ''' <param name="ursprung">Das .pos das vom Benutzer selbst gesetzt wird</param>
    ''' <param name="rootX">Der x-Wert der Berechung der den Punkt um den für das Ankoppeln in Loft-Mode über einen punkt legt und ihn somit nach x-Negativ verschiebt. </param>
    ''' <param name="rootY">Der y-Wert des Wirkabstandes.</param>
    ''' <returns>Ein Point als Array von X=0..Y=1..Z=2</returns>
    Public Function getPoint(ByRef richtungsArray() As Integer, ByRef point As Object, ByRef auslauf As Double, ByRef helPitch As Double, ByRef richtung As Integer, ByRef prozent As Double, ByRef ursprung() As Double, ByRef rootX As Double, ByRef rootY As Double) As Double()
        ' For this single point, phiK, ugR and fortschritt take the roles that breite, the lift
        ' and langschneider have in the spline routines.
        Dim phiGea As Double
        Dim fradius As Double
        Dim fortschritt As Double
        Dim returnPoint(2) As Double
        Dim phiU As Double
        Dim phiK As Double
        Dim ugR As Double
        Dim o_schraeg As Boolean
        Dim ugY As Double
        Dim ugZ As Double

        ' This is the same hand flag as in the Anfang routines, taken from
        ' gear.schraegungsrichtung instead of a parameter.
        If richtung = 1 Then
            o_schraeg = gear.schraegungsrichtung
        Else
            o_schraeg = Not (gear.schraegungsrichtung)
        End If

        ' phiGea is the point's distance from the origin in its XY plane, scaled by 1/1000 to the
        ' units of the path. A point at (3000, 4000) gives 5.
        phiGea = Math.Sqrt((point.X / 1000 * point.X / 1000) + (point.Y / 1000 * point.Y / 1000))

        ' The guard covers a point at the origin, where X / Y would be 0 / 0. Otherwise phiU =
        ' Asin(X / Y), which is 0 for a point on the Y axis and is later added to the helix angle.
        If phiGea = 0 Then
            phiU = 0
        Else
            phiU = Math.Asin(point.X / point.y)

        End If

        ' phiK is SE.fraeserRadius minus how far the point lies beyond a reference radius. The
        ' reference is the y of gear.StartKonstruierteEvolvente when gear.tool_index is 2,
        ' otherwise the y of the middle entry of gear.FUarray, both scaled by 1/1000. For gear.z
        ' of zero or less the difference is taken the other way, from the absolute reference value
        ' down to phiGea. Example: radius 5, reference y 40000 and phiGea 41 give phiK = 5 - (41 -
        ' 40) = 4.
        If gear.z > 0 Then
            If gear.tool_index = 2 Then
                fradius = SE.fraeserRadius - (((phiGea) - (gear.StartKonstruierteEvolvente.y) / 1000))
            Else
                ' gear.FUlength / 2 is a Double that is rounded to a whole number when used as an
                ' index. A length of 7 therefore selects entry 4 (3.5 rounded).
                fradius = SE.fraeserRadius - (phiGea - (gear.FUarray((gear.FUlength / 2)).y / 1000))
            End If
        Else
            If gear.tool_index = 2 Then
                fradius = SE.fraeserRadius - (Math.Abs(gear.StartKonstruierteEvolvente.y / 1000) - phiGea)
            Else
                fradius = SE.fraeserRadius - (Math.Abs((gear.FUarray((gear.FUlength / 2)).y / 1000)) - phiGea)
            End If
        End If

        ' phiK takes the place that breite has in SpiralberechnungAnfangKopf. fradius is then
        ' reset so the helix itself always spans SE.fraeserRadius.
        phiK = fradius

        fradius = SE.fraeserRadius

        Dim phi As Double
        Dim phiG As Double
        Dim ugPhi As Double
        Dim stepPhi As Double

        ' As in the spline routines, stepPhi works out to helPitch / 2, so stepPhi * phiG is the
        ' axial position auslauf + SE.fraeserRadius * prozent. Example: helPitch 100, auslauf 0.5,
        ' radius 5 and prozent 0.5 give axial 3 and phiG 0.06, an angle of 10.8 degrees.
        phi = (fradius + auslauf) / helPitch
        phiG = 0
        ugPhi = 2 * phi
        stepPhi = (fradius + auslauf) / ugPhi

        'Bestimmung der letzten Prozent der Spirale
        phiG = (1 / stepPhi) * ((auslauf) + (fradius * prozent))


        ' The point is placed on a circle of radius phiGea at the helix angle, with the sine part
        ' negated for the other hand, the same way as a row of the spline tables.
        returnPoint(richtungsArray(0)) = stepPhi * phiG * richtung
        If o_schraeg Then
            returnPoint(richtungsArray(1)) = (phiGea * Math.Sin(phiG * Math.PI))
        Else
            returnPoint(richtungsArray(1)) = (phiGea * Math.Sin(phiG * Math.PI) * -1)
        End If
        returnPoint(richtungsArray(2)) = phiGea * Math.Cos(phiG * Math.PI)

        ugY = returnPoint(richtungsArray(1))
        ugZ = returnPoint(richtungsArray(2))

        ' This turn by phiU adds the point's own angle to the helix angle. With Y = ρ sin θ and Z
        ' = ρ cos θ, it yields ρ sin(θ + phiU) and ρ cos(θ + phiU). The Y-axis quarter-turn that
        ' follows reads the turned values, so it must come after this step.
        returnPoint(richtungsArray(1)) = (ugY * Math.Cos(phiU)) + (ugZ * Math.Sin(phiU))
        returnPoint(richtungsArray(2)) = (ugZ * Math.Cos(phiU)) - (ugY * Math.Sin(phiU))

        ugY = returnPoint(richtungsArray(1))
        ugZ = returnPoint(richtungsArray(2))

        If richtungsArray(0) = 1 Then
            returnPoint(richtungsArray(1)) = (ugY * Math.Cos(Math.PI / 2)) + (ugZ * Math.Sin(Math.PI / 2))
            returnPoint(richtungsArray(2)) = (ugZ * Math.Cos(Math.PI / 2)) - (ugY * Math.Sin(Math.PI / 2))
        End If


        'Langschneiderkalkulation
        Dim fraeserLiftRadius As Double = (SE.fraeserRadius - phiK) * prozent
        ' Together with fraeserLiftRadius above, this has the same form as the Kopf spline lift,
        ' with phiK in place of breite. fortschritt = SE.fraeserRadius * prozent /
        ' (SE.fraeserRadius / phiK) = prozent * phiK. Example: phiK 4, prozent 0.5 and radius 5
        ' give fortschritt 2, ugR = 4 - Sqrt(12) ≈ 0.536 and a pull-back of 0.5.
        Dim fraeserKompletLift As Double = SE.fraeserRadius / phiK
        fortschritt = (SE.fraeserRadius * prozent)
        fortschritt /= fraeserKompletLift
        ' For a positive phiK the clamp acts only once prozent exceeds 1, and it holds ugR at the
        ' full lift phiK.
        If fortschritt > phiK Then fortschritt = phiK
        ugR = Math.Sqrt((phiK * phiK) - (fortschritt * fortschritt))
        ugR = phiK - ugR

        'Versatz durch vorlaufende Gerade
        ugY = returnPoint(richtungsArray(1))
        ugZ = returnPoint(richtungsArray(2))
        ' The lift direction uses the step count of the axial position, CInt(3 * 1000) = 3000 in
        ' the example. The angle 360 / (helPitch * 1000) * 3000 = 10.8 degrees is the helix angle
        ' rounded to 0.001 of travel. Math.Floor on the already whole number changes nothing.
        Dim auslaufSteps As Integer = CInt(((auslauf) + (prozent * fradius)) * 1000)
        auslaufSteps = Math.Floor(auslaufSteps)

        ' The pull-back is subtracted for richtung 1 and added for richtung -1, as in the Kopf
        ' spline routines. Either way it points back toward the start of the path.
        If o_schraeg Then
            If gear.schraegungsrichtung Then
                returnPoint(richtungsArray(0)) -= (fraeserLiftRadius)
            Else
                returnPoint(richtungsArray(0)) += (fraeserLiftRadius)
            End If
        Else
            If gear.schraegungsrichtung Then
                returnPoint(richtungsArray(0)) += (fraeserLiftRadius)
            Else
                returnPoint(richtungsArray(0)) -= (fraeserLiftRadius)
            End If
        End If
        ' ugR is added to the Y and Z values saved just above. For X and Z axes it runs along
        ' (sin, cos) of the step angle, and for a Y axis along the quarter-turned (cos, -sin). The
        ' angle is negated for the other hand.
        If richtungsArray(0) = 0 Then
            If o_schraeg Then
                returnPoint(richtungsArray(1)) = (ugY + (ugR * Math.Sin(((360 / (helPitch * 1000) * auslaufSteps)) * Math.PI / 180)))
                returnPoint(richtungsArray(2)) = ugZ + (ugR * Math.Cos(((360 / (helPitch * 1000) * auslaufSteps)) * Math.PI / 180))
            Else
                returnPoint(richtungsArray(1)) = (ugY + (ugR * Math.Sin(((360 / (helPitch * 1000) * auslaufSteps) * -1) * Math.PI / 180)))
                returnPoint(richtungsArray(2)) = (ugZ + ugR * Math.Cos(((360 / (helPitch * 1000) * auslaufSteps) * -1) * Math.PI / 180))
            End If

        ElseIf richtungsArray(0) = 1 Then
            If o_schraeg Then
                returnPoint(richtungsArray(1)) = (ugY + (ugR * Math.Cos(((360 / (helPitch * 1000) * auslaufSteps)) * Math.PI / 180)))
                returnPoint(richtungsArray(2)) = (ugZ - (ugR * Math.Sin(((360 / (helPitch * 1000) * auslaufSteps)) * Math.PI / 180)))
            Else
                returnPoint(richtungsArray(1)) = (ugY + (ugR * Math.Cos(((360 / (helPitch * 1000) * auslaufSteps) * -1) * Math.PI / 180)))
                returnPoint(richtungsArray(2)) = (ugZ - (ugR * Math.Sin(((360 / (helPitch * 1000) * auslaufSteps) * -1) * Math.PI / 180)))
            End If
        ElseIf richtungsArray(0) = 2 Then
            If o_schraeg Then
                returnPoint(richtungsArray(1)) = (ugY + (ugR * Math.Sin(((360 / (helPitch * 1000) * auslaufSteps)) * Math.PI / 180)))
                returnPoint(richtungsArray(2)) = (ugZ + (ugR * Math.Cos(((360 / (helPitch * 1000) * auslaufSteps)) * Math.PI / 180)))
            Else
                returnPoint(richtungsArray(1)) = (ugY + (ugR * Math.Sin(((360 / (helPitch * 1000) * auslaufSteps) * -1) * (Math.PI / 180))))
                returnPoint(richtungsArray(2)) = (ugZ + (ugR * Math.Cos(((360 / (helPitch * 1000) * auslaufSteps) * -1) * (Math.PI / 180))))
            End If
        End If
        'Offset für Loft-Spiralmode hinzufügen
        If richtungsArray(0) = 0 Then
            ' With the axis in column 0, the point moves by ursprung(0) along the axis, by rootY
            ' in Y and by -rootX * richtung in Z. Each branch uses just one entry of ursprung.
            returnPoint(0) += ursprung(0)
            returnPoint(1) += rootY
            returnPoint(2) += (rootX * richtung * -1)
        ElseIf richtungsArray(1) = 0 Then
            ' When the sine part sits in column 0, the axis is Y or Z. The point then moves by
            ' rootY in Y, ursprung(2) in Z and rootX * richtung in X. For a permutation of 0..2,
            ' exactly one of the three tests is true.
            returnPoint(1) += rootY
            returnPoint(2) += ursprung(2)
            returnPoint(0) += (rootX * richtung)
        ElseIf richtungsArray(2) = 0 Then
            ' When the cosine part sits in column 0, X moves by -rootX regardless of richtung, Y
            ' by ursprung(1) and Z by rootY * richtung.
            returnPoint(0) -= (rootX)
            returnPoint(1) += ursprung(1)
            returnPoint(2) += rootY * richtung
        End If


        Return returnPoint
    End Function

    ''' <summary>
    ''' Berechnung des neuen Punktes auf der Bahn der Spirale. Errechnen von allen Punkten die der Fraeser fräsen muss
    ''' </summary>
    ''' <param name="objdoc">Das Objekt in welches die neue Verzahnung eingefügt wird</param>
    ''' <param name="richtungsArray">Ein Array von 0..2 wo welche Richtung eingetragen wird. {X=0,Y=1,Z=2}</param>
    ''' <param name="helPitch">Die Steigung des zu fräsenden Zahns</param>
    ''' <param name="auslauf">Der Anteil der Geraden der vor und hinter der Spirale gefräst wird.</param>
    ''' <param name="richtung">Die Richtung in die gerechnet werden muss. 1 für volle und erste Einstiche, -1 für den letzten Einstich</param>
    ''' <param name="prozent">Prozentualen Stand der gefraesten Spirale</param>
    ''' <param name="ursprung">Das .pos das vom Benutzer selbst gesetzt wird</param>
    ''' <param name="rootX">Der x-Wert der Berechung der den Punkt um den für das Ankoppeln in Loft-Mode über einen punkt legt und ihn somit nach x-Negativ verschiebt. </param>
    ''' <param name="rootY">Der y-Wert des Wirkabstandes.</param>
    ''' <returns>Profile Als Objekt—im PartDocument</returns>
    Public Function profilErzeugenFraeser(ByRef objdoc As SolidEdgePart.PartDocument, ByRef richtungsArray() As Integer, ByRef helPitch As Double, ByRef auslauf As Double, ByRef richtung As Double, ByRef prozent As Double, ByRef ursprung() As Double, ByRef rootX As Double, ByRef rootY As Double) As SolidEdgePart.Profile
        ' There are up to six curves. Slots 0 and 4 are filled only when gear.KK is set, slots 1
        ' to 3 always, and slot 5 holds the closing piece. Unused slots stay Nothing and are
        ' skipped when edges are collected.
        Dim pointPartsArray(5) As SolidEdgePart.KeyPointCurve
        Dim mappedPoint() As Double
        Dim p As Integer
        Dim gearProArray(5) As Double
        Dim types() As SolidEdgeConstants.PointTypeConstants
        Dim anchors() As Object
        Dim keytypes() As SolidEdgeConstants.KeyPointType
        Dim profFeature As SolidEdgePart.ProfileSet
        Dim pro As SolidEdgePart.Profile
        Dim refFeature As SolidEdgePart.RefPlane

        ' The first KK segment is a two-point curve from gear.KK1array(0) to KK1array(1). Each
        ' point is mapped by getPoint with the same parameters as every other point, so all curves
        ' lie at the same prozent along the path.
        If gear.KK Then
            ReDim gearProArray(5)
            mappedPoint = getPoint(richtungsArray, gear.KK1array(0), auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)

            gearProArray(0) = mappedPoint(0)
            gearProArray(1) = mappedPoint(1)
            gearProArray(2) = mappedPoint(2)

            ' This is the second point of the segment. The six-entry buffer holds both mapped
            ' points one after the other.
            mappedPoint = getPoint(richtungsArray, gear.KK1array(1), auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)

            gearProArray(3) = mappedPoint(0)
            gearProArray(4) = mappedPoint(1)
            gearProArray(5) = mappedPoint(2)

            ' The count handed to AddEx is the flat coordinate length divided by 3, so six entries
            ' give two points. types, anchors and keytypes are sized to match but left at their
            ' default values.
            ReDim anchors(gearProArray.Length / 3 - 1)
            ReDim types(gearProArray.Length / 3 - 1)
            ReDim keytypes(gearProArray.Length / 3 - 1)
            ' Slot 0 is set only when gear.KK is true. The edge-collecting loop at the end tests
            ' each slot for Nothing.
            pointPartsArray(0) = objdoc.Constructions.KeyPointCurves.AddEx(gearProArray.Length / 3, types, anchors, keytypes, gearProArray, SolidEdgePart.KeypointEndConditionConstants.igRounded, SolidEdgePart.KeypointEndConditionConstants.igRounded)
        End If
        'die Fußrundung wird gezeichnet.
        p = (0)
        ' gearProArray is resized to three entries per point of gear.FL1array, and the loop writes
        ' X, Y and Z at p, p + 1 and p + 2. p is reset to 0 before each array.
        ReDim gearProArray(((gear.FL1length * 3) - 1))


        ' For Each visits every element of gear.FL1array, so gear.FL1length must equal its element
        ' count for the buffer to be filled exactly.
        For Each FL1point In gear.FL1array
            mappedPoint = getPoint(richtungsArray, FL1point, auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)
            gearProArray(p) = mappedPoint(0)
            gearProArray(p + 1) = mappedPoint(1)
            gearProArray(p + 2) = mappedPoint(2)
            p = p + 3
        Next

        ReDim anchors(gearProArray.Length / 3 - 1)
        ReDim types(gearProArray.Length / 3 - 1)
        ReDim keytypes(gearProArray.Length / 3 - 1)
        ' The FL1 curve goes into slot 1, one of the three slots the reference plane is built
        ' from.
        pointPartsArray(1) = objdoc.Constructions.KeyPointCurves.AddEx(gearProArray.Length / 3, types, anchors, keytypes, gearProArray, SolidEdgePart.KeypointEndConditionConstants.igRounded, SolidEdgePart.KeypointEndConditionConstants.igRounded)

        p = (0)
        ' This is the same mapping for gear.FUarray. That curve later supplies the closest-point
        ' key point for the reference plane.
        ReDim gearProArray(((gear.FUlength * 3) - 1))


        For Each FUpoint In gear.FUarray
            mappedPoint = getPoint(richtungsArray, FUpoint, auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)

            gearProArray(p) = mappedPoint(0)
            gearProArray(p + 1) = mappedPoint(1)
            gearProArray(p + 2) = mappedPoint(2)
            p = p + 3
        Next

        ReDim anchors(gearProArray.Length / 3 - 1)
        ReDim types(gearProArray.Length / 3 - 1)
        ReDim keytypes(gearProArray.Length / 3 - 1)
        pointPartsArray(2) = objdoc.Constructions.KeyPointCurves.AddEx(gearProArray.Length / 3, types, anchors, keytypes, gearProArray, SolidEdgePart.KeypointEndConditionConstants.igRounded, SolidEdgePart.KeypointEndConditionConstants.igRounded)

        p = (0)
        ' This is the same mapping for gear.FL2array. Its curve later gives the plane's third key
        ' point, at the curve's beginning.
        ReDim gearProArray(((gear.FL2length * 3) - 1))


        For Each FL2point In gear.FL2array
            mappedPoint = getPoint(richtungsArray, FL2point, auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)

            gearProArray(p) = mappedPoint(0)
            gearProArray(p + 1) = mappedPoint(1)
            gearProArray(p + 2) = mappedPoint(2)
            p = p + 3
        Next

        ReDim anchors(gearProArray.Length / 3 - 1)
        ReDim types(gearProArray.Length / 3 - 1)
        ReDim keytypes(gearProArray.Length / 3 - 1)
        pointPartsArray(3) = objdoc.Constructions.KeyPointCurves.AddEx(gearProArray.Length / 3, types, anchors, keytypes, gearProArray, SolidEdgePart.KeypointEndConditionConstants.igRounded, SolidEdgePart.KeypointEndConditionConstants.igRounded)

        ' The second KK segment is written from KK2array(1) to KK2array(0), the reverse of the KK1
        ' order.
        If gear.KK Then
            ReDim gearProArray(5)
            mappedPoint = getPoint(richtungsArray, gear.KK2array(1), auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)
            gearProArray(0) = mappedPoint(0)
            gearProArray(1) = mappedPoint(1)
            gearProArray(2) = mappedPoint(2)
            mappedPoint = getPoint(richtungsArray, gear.KK2array(0), auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)
            gearProArray(3) = mappedPoint(0)
            gearProArray(4) = mappedPoint(1)
            gearProArray(5) = mappedPoint(2)

            ReDim anchors(gearProArray.Length / 3 - 1)
            ReDim types(gearProArray.Length / 3 - 1)
            ReDim keytypes(gearProArray.Length / 3 - 1)
            pointPartsArray(4) = objdoc.Constructions.KeyPointCurves.AddEx(gearProArray.Length / 3, types, anchors, keytypes, gearProArray, SolidEdgePart.KeypointEndConditionConstants.igRounded, SolidEdgePart.KeypointEndConditionConstants.igRounded)


            ' With gear.KK set, the closing curve joins KK1array(0) and KK2array(1). For gear.z
            ' above zero it passes through the mapped point (0, gear.d_a * 0.55, 0) as a middle
            ' point. Otherwise it is a two-point piece from KK2array(1) to KK1array(0), written
            ' into the six-entry buffer left by the KK2 segment.
            If gear.z > 0 Then
                ReDim gearProArray(8)
                mappedPoint = getPoint(richtungsArray, gear.KK1array(0), auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)
                gearProArray(0) = mappedPoint(0)
                gearProArray(1) = mappedPoint(1)
                gearProArray(2) = mappedPoint(2)
                mappedPoint = getPoint(richtungsArray, New Point3D(0, gear.d_a * 0.55, 0), auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)
                gearProArray(3) = mappedPoint(0)
                gearProArray(4) = mappedPoint(1)
                gearProArray(5) = mappedPoint(2)
                mappedPoint = getPoint(richtungsArray, gear.KK2array(1), auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)
                gearProArray(6) = mappedPoint(0)
                gearProArray(7) = mappedPoint(1)
                gearProArray(8) = mappedPoint(2)

                ReDim anchors(gearProArray.Length / 3 - 1)
                ReDim types(gearProArray.Length / 3 - 1)
                ReDim keytypes(gearProArray.Length / 3 - 1)
                pointPartsArray(5) = objdoc.Constructions.KeyPointCurves.AddEx(gearProArray.Length / 3, types, anchors, keytypes, gearProArray, SolidEdgePart.KeypointEndConditionConstants.igRounded, SolidEdgePart.KeypointEndConditionConstants.igRounded)

            Else
                mappedPoint = getPoint(richtungsArray, gear.KK2array(1), auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)
                gearProArray(0) = mappedPoint(0)
                gearProArray(1) = mappedPoint(1)
                gearProArray(2) = mappedPoint(2)

                mappedPoint = getPoint(richtungsArray, gear.KK1array(0), auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)
                gearProArray(3) = mappedPoint(0)
                gearProArray(4) = mappedPoint(1)
                gearProArray(5) = mappedPoint(2)


                ReDim anchors(gearProArray.Length / 3 - 1)
                ReDim types(gearProArray.Length / 3 - 1)
                ReDim keytypes(gearProArray.Length / 3 - 1)
                pointPartsArray(5) = objdoc.Constructions.KeyPointCurves.AddEx(gearProArray.Length / 3, types, anchors, keytypes, gearProArray, SolidEdgePart.KeypointEndConditionConstants.igRounded, SolidEdgePart.KeypointEndConditionConstants.igRounded)

            End If

        Else
            ' Without gear.KK, the closing curve joins FL1array(0) and the last FL2array point.
            ' For gear.z above zero it passes through (0, 1.1 times the y of FL1array(0), 0).
            If gear.z > 0 Then
                ReDim gearProArray(8)
                mappedPoint = getPoint(richtungsArray, gear.FL1array(0), auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)
                gearProArray(0) = mappedPoint(0)
                gearProArray(1) = mappedPoint(1)
                gearProArray(2) = mappedPoint(2)
                mappedPoint = getPoint(richtungsArray, New Point3D(0, gear.FL1array(0).y * 1.1, 0), auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)
                gearProArray(3) = mappedPoint(0)
                gearProArray(4) = mappedPoint(1)
                gearProArray(5) = mappedPoint(2)
                mappedPoint = getPoint(richtungsArray, gear.FL2array(gear.FL2length - 1), auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)
                gearProArray(6) = mappedPoint(0)
                gearProArray(7) = mappedPoint(1)
                gearProArray(8) = mappedPoint(2)

                ReDim anchors(gearProArray.Length / 3 - 1)
                ReDim types(gearProArray.Length / 3 - 1)
                ReDim keytypes(gearProArray.Length / 3 - 1)
                pointPartsArray(5) = objdoc.Constructions.KeyPointCurves.AddEx(gearProArray.Length / 3, types, anchors, keytypes, gearProArray, SolidEdgePart.KeypointEndConditionConstants.igRounded, SolidEdgePart.KeypointEndConditionConstants.igRounded)

            Else
                mappedPoint = getPoint(richtungsArray, gear.FL2array(gear.FL2length - 1), auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)
                gearProArray(0) = mappedPoint(0)
                gearProArray(1) = mappedPoint(1)
                gearProArray(2) = mappedPoint(2)
                mappedPoint = getPoint(richtungsArray, gear.FL1array(0), auslauf, helPitch, richtung, prozent, ursprung, rootX, rootY)
                gearProArray(3) = mappedPoint(0)
                gearProArray(4) = mappedPoint(1)
                gearProArray(5) = mappedPoint(2)


                ReDim anchors(gearProArray.Length / 3 - 1)
                ReDim types(gearProArray.Length / 3 - 1)
                ReDim keytypes(gearProArray.Length / 3 - 1)
                pointPartsArray(5) = objdoc.Constructions.KeyPointCurves.AddEx(gearProArray.Length / 3, types, anchors, keytypes, gearProArray, SolidEdgePart.KeypointEndConditionConstants.igRounded, SolidEdgePart.KeypointEndConditionConstants.igRounded)

            End If
        End If

        ' The plane is defined by three key points on the mapped flank and root curves: the end of
        ' the FL1 curve, a closest point on the FU curve and the beginning of the FL2 curve. Slots
        ' 1 to 3 are always set, so this works with or without gear.KK.
        Dim anyArray(2) As Object

        anyArray(0) = pointPartsArray(1).Edges(SolidEdgeGeometry.FeatureTopologyQueryTypeConstants.igQueryAll)
        anyArray(1) = pointPartsArray(2).Edges(SolidEdgeGeometry.FeatureTopologyQueryTypeConstants.igQueryAll)
        anyArray(2) = pointPartsArray(3).Edges(SolidEdgeGeometry.FeatureTopologyQueryTypeConstants.igQueryAll)

        ' The key point types pair by position with the entries of anyArray.
        Dim refGeomArray(2) As SolidEdgeConstants.KeyPointType
        refGeomArray(0) = SolidEdgeConstants.KeyPointType.igKeyPointEnd
        refGeomArray(1) = SolidEdgeConstants.KeyPointType.igKeyPointClosestPointOn
        refGeomArray(2) = SolidEdgeConstants.KeyPointType.igKeyPointBeg

        ' The plane is hidden once created, and the profile is built on it. Each call adds one
        ' profile set and one hidden plane to the document.
        refFeature = objdoc.RefPlanes.AddBy3Points(3, anyArray, refGeomArray, False)
        refFeature.Visible = False
        profFeature = objdoc.ProfileSets.Add
        pro = profFeature.Profiles.Add(refFeature)

        ' Every curve that is not Nothing gives all its edges to the profile through IncludeEdge
        ' and is then hidden, so only the profile stays visible.
        For i = 0 To pointPartsArray.Length - 1
            If Not IsNothing(pointPartsArray(i)) Then

                For Each pointEdg As SolidEdgeGeometry.Edge In pointPartsArray(i).Edges(SolidEdgeGeometry.FeatureTopologyQueryTypeConstants.igQueryAll)
                    pro.IncludeEdge(pointEdg)
                Next
                pointPartsArray(i).Visible = False
            End If
        Next
        ' setRelations must run after all edges are included, because it reads the profile's 2D
        ' curve collections.
        setRelations(pro)
        Return pro
    End Function

    ''' <summary>
    ''' Adds keypoint relations that chain the profile's 2D curves into a closed loop. Each
    ''' B-spline's last node, passed as index NodeCount - 1, is tied to node 0 of the next spline.
    ''' The loop is then closed through Lines2d(1) and Lines2d(2) when gear.KK is set, or otherwise
    ''' by tying the last spline's end to the first spline's start. The collections are indexed from
    ''' 1.
    ''' </summary>
    Private Sub setRelations(ByRef profile As SolidEdgePart.Profile)

        Dim relat2d As Object
        ' Relations2d is held as Object, so the AddKeypoint calls below are late-bound.
        relat2d = profile.Relations2d

        If gear.KK Then
            ' With gear.KK set, the start of the first line is tied to node 0 of the first spline.
            relat2d.AddKeypoint(profile.Lines2d(1), SolidEdgeConstants.KeypointIndexConstants.igKeypointBeg, profile.BSplineCurves2d(1), 0)
        End If
        ' This joins spline p's end to spline p + 1's start for p = 1 to Count - 2. The last pair
        ' and the closing join are handled below, depending on gear.KK. With three splines only
        ' the pair 1 to 2 is joined here.
        For p = 1 To profile.BSplineCurves2d.Count - 2
            If p < profile.BSplineCurves2d.Count Then
                relat2d.AddKeypoint(profile.BSplineCurves2d(p), profile.BSplineCurves2d(p).NodeCount - 1, profile.BSplineCurves2d(p + 1), 0)
            End If
        Next
        If gear.KK Then
            ' The second line bridges splines Count - 1 and Count, running from the end of the
            ' former to the start of the latter. The first line's end is then tied to the last
            ' spline's end, which closes the loop together with the join made at its start.
            relat2d.AddKeypoint(profile.Lines2d(2), SolidEdgeConstants.KeypointIndexConstants.igKeypointBeg, profile.BSplineCurves2d(profile.BSplineCurves2d.Count - 1), profile.BSplineCurves2d(profile.BSplineCurves2d.Count - 1).NodeCount - 1)
            relat2d.AddKeypoint(profile.Lines2d(2), SolidEdgeConstants.KeypointIndexConstants.igKeypointEnd, profile.BSplineCurves2d(profile.BSplineCurves2d.Count), 0)
            relat2d.AddKeypoint(profile.Lines2d(1), SolidEdgeConstants.KeypointIndexConstants.igKeypointEnd, profile.BSplineCurves2d(profile.BSplineCurves2d.Count), profile.BSplineCurves2d(profile.BSplineCurves2d.Count).NodeCount - 1)
        Else
            ' Without gear.KK, the last pair is joined, and then the end of the last spline is
            ' tied to the start of the first, closing the loop.
            relat2d.AddKeypoint(profile.BSplineCurves2d(profile.BSplineCurves2d.Count - 1), profile.BSplineCurves2d(profile.BSplineCurves2d.Count - 1).NodeCount - 1, profile.BSplineCurves2d(profile.BSplineCurves2d.Count), 0)
            relat2d.AddKeypoint(profile.BSplineCurves2d(profile.BSplineCurves2d.Count), profile.BSplineCurves2d(profile.BSplineCurves2d.Count).NodeCount - 1, profile.BSplineCurves2d(1), 0)

        End If


    End Sub


End Module
