''' <summary>
''' Builds the geometry for a helical path in a SolidWorks part. getPoint maps one 2D profile point
''' (X and Y divided by 1000, Z ignored) to a 3D position at fraction prozent along a helix.
''' profilErzeugenFraeser sends the points of gear's profile lists through getPoint, draws them as
''' splines in a 3D sketch and copies them into a 2D sketch on a plane through three of their
''' points. SpiralberechnungAnfangFuss and SpiralberechnungEndeFuss fill a table of path rows, one
''' per thousandth of length, on a helix with one full turn per helPitch plus a sag across the width
''' breite. All of them read richtungsArray the same way: entry 0 names the output slot of the axial
''' coordinate and entries 1 and 2 the transverse slots, so they must be distinct values from 0 to
''' 2; richtung, isFace and anfang pick the same mirrorings in getPoint as in the matching path
''' routine, so profile and path only line up when called with the same values.
''' </summary>
Module OffsetSplines

    'Hilfsfunktion zur Berechnung eines Punktes
    Function getPoint(ByRef richtungsArray() As Integer, ByRef point As Object, ByRef auslauf As Double, ByRef helPitch As Double, ByRef richtung As Integer, ByRef prozent As Double, ByRef anfang As Boolean, ByRef isFace As Boolean, ByRef ursprung() As Double, ByRef rootX As Double, ByRef rootY As Double) As Double()
        ' Returns a three-element array, with the steps in a fixed order. The point is first
        ' placed on a circle of radius radiusB and turned by the helix angle, then turned back to
        ' its own angle winkel. A quarter turn chosen by the flags follows, then a shift along the
        ' axis by seitenS and a push by a sag. Last come the offsets from ursprung, rootX and
        ' rootY. Each step reads the transverse pair left by the one before, so reordering them
        ' changes the result.
        Dim winkel As Double
        Dim radiusB As Double

        'enthält koordinaten
        Dim position(2) As Double

        Dim newR As Double
        Dim schraeg As Boolean

        ' schraeg equals gear.schraegungsrichtung when richtung is 1 and its negation for any
        ' other value, the same rule SpiralberechnungAnfangFuss uses, so point and path wind in
        ' the same sense.
        If richtung = 1 Then
            schraeg = gear.schraegungsrichtung
        Else
            schraeg = Not gear.schraegungsrichtung
        End If

        'radius berechnen 
        radiusB = Math.Sqrt(point.X / 1000 * point.X / 1000 + point.Y / 1000 * point.Y / 1000)

        'winkel berechnen zum ziel radialen abstand zu berechnen
        If radiusB = 0 Then
            winkel = 0
        Else
            winkel = Math.Asin(point.X / 1000 / radiusB)
        End If

        Dim radius As Double


        ' newR is fraeserRadius reduced by how far the point lies beyond a reference radius. For
        ' tool_index 2 that reference is the y of gear.StartKonstruierteEvolvente, otherwise the y
        ' of the middle entry of FUarray, both divided by 1000. When gear.z is not positive the
        ' difference is taken as |reference| minus radiusB instead. Example: fraeserRadius 0.005,
        ' reference 20 and radiusB 0.022 give newR 0.005 - 0.002 = 0.003.
        If gear.z > 0 Then
            If gear.tool_index = 2 Then
                radius = fraeserRadius - (radiusB - gear.StartKonstruierteEvolvente.y / 1000)
            Else
                radius = fraeserRadius - (radiusB - gear.FUarray(gear.FUlength / 2).y / 1000)
            End If
        Else
            If gear.tool_index = 2 Then
                radius = fraeserRadius - (Math.Abs(gear.StartKonstruierteEvolvente.y / 1000) - radiusB)
            Else
                radius = fraeserRadius - (Math.Abs(gear.FUarray(gear.FUlength / 2).y / 1000) - radiusB)
            End If
        End If

        newR = radius

        ' From here on radius is the full fraeserRadius; only the sag further down uses the
        ' depth-adjusted newR.
        radius = fraeserRadius

        'Spiralenfläche
        Dim U As Double
        Dim alpha As Double
        Dim gesamtU As Double
        Dim berechneteU As Double

        'Berechnung des U
        gesamtU = (radius + auslauf) / helPitch
        U = 0
        alpha = 2 * gesamtU
        ' berechneteU always reduces to helPitch / 2 because radius + auslauf cancels, and it is
        ' NaN when that sum is 0. U is then (auslauf + fraeserRadius·prozent) / (helPitch / 2),
        ' and the axial coordinate is (auslauf + fraeserRadius·prozent)·richtung. The turn U·π
        ' therefore makes one full turn per helPitch of axial travel. Example: helPitch 0.1,
        ' auslauf 0.01, fraeserRadius 0.005 and prozent 0.5 give distance 0.0125, U 0.25, a turn
        ' of 45° and axial value 0.0125·richtung.
        berechneteU = (radius + auslauf) / alpha

        'U des Punktes berechnen
        U = 1 / (berechneteU) * (auslauf + radius * prozent)
        'spiraldrehung der Funktion bei U
        position(richtungsArray(0)) = (berechneteU) * U * richtung

        'Shear der Evolventen mit einbeziehen
        If schraeg = True Then
            ' The pair (radiusB·sin, radiusB·cos) of the turn starts on the second transverse
            ' slot; negating the sine when schraeg is false winds the point the other way round.
            position(richtungsArray(1)) = radiusB * Math.Sin(U * Math.PI)
        Else
            position(richtungsArray(1)) = radiusB * Math.Sin(U * Math.PI) * -1
        End If

        position(richtungsArray(2)) = radiusB * Math.Cos(U * Math.PI)

        'Über die Polynmtransformation wird die R-Position bestimmt
        Dim t_x As Double
        Dim t_y As Double

        ' Turning by winkel with this formula puts the point back at its own angle. With no helix
        ' turn, (0, radiusB) becomes (X, |Y|) / 1000; for the point (3, 4), (0, 0.005) becomes
        ' (0.003, 0.004). A helix turn is carried on top of that.
        t_x = position(richtungsArray(1))
        t_y = position(richtungsArray(2))

        position(richtungsArray(1)) = t_x * Math.Cos(winkel) + t_y * Math.Sin(winkel)
        position(richtungsArray(2)) = t_y * Math.Cos(winkel) - t_x * Math.Sin(winkel)

        t_x = position(richtungsArray(1))
        t_y = position(richtungsArray(2))

        ' Quarter turn of the transverse pair: the π/2 formulas give (t_y, -t_x) and the 3π/2
        ' formulas give (-t_y, t_x), up to the tiny cosine residue. Axial slot 0 always takes π/2
        ' and slot 2 takes none. Slot 1 takes π/2 only with isFace and richtung -1 at anfang, or
        ' with isFace and richtung 1 otherwise. These are the tests SpiralberechnungAnfangFuss and
        ' SpiralberechnungEndeFuss apply to their rows.
        If richtungsArray(0) = 0 Then
            position(richtungsArray(1)) = t_x * Math.Cos(Math.PI / 2) + t_y * Math.Sin(Math.PI / 2)
            position(richtungsArray(2)) = t_y * Math.Cos(Math.PI / 2) - t_x * Math.Sin(Math.PI / 2)
        ElseIf richtungsArray(0) = 1 Then
            If anfang = True Then
                If isFace = True And richtung = -1 Then
                    position(richtungsArray(1)) = t_x * Math.Cos(Math.PI / 2) + t_y * Math.Sin(Math.PI / 2)
                    position(richtungsArray(2)) = t_y * Math.Cos(Math.PI / 2) - t_x * Math.Sin(Math.PI / 2)
                Else
                    position(richtungsArray(1)) = t_x * Math.Cos(3 * Math.PI / 2) + t_y * Math.Sin(3 * Math.PI / 2)
                    position(richtungsArray(2)) = t_y * Math.Cos(3 * Math.PI / 2) - t_x * Math.Sin(3 * Math.PI / 2)
                End If
            Else
                If isFace = True And richtung = 1 Then
                    position(richtungsArray(1)) = t_x * Math.Cos(Math.PI / 2) + t_y * Math.Sin(Math.PI / 2)
                    position(richtungsArray(2)) = t_y * Math.Cos(Math.PI / 2) - t_x * Math.Sin(Math.PI / 2)
                Else
                    position(richtungsArray(1)) = t_x * Math.Cos(3 * Math.PI / 2) + t_y * Math.Sin(3 * Math.PI / 2)
                    position(richtungsArray(2)) = t_y * Math.Cos(3 * Math.PI / 2) - t_x * Math.Sin(3 * Math.PI / 2)
                End If
            End If
        End If

        Dim seitenS As Double
        ' seitenS is the axial shift, growing with prozent. For positive gear.z, fraeserRadius -
        ' newR equals radiusB minus the reference radius, so in the example above seitenS is
        ' 0.002·prozent, or 0.001 at prozent 0.5.
        seitenS = (fraeserRadius - newR) * prozent

        Dim radiusVerhaeltnis As Double
        Dim halbeSehne As Double
        Dim seiteAgegenWinkel As Double

        ' radiusVerhaeltnis only rescales, so halbeSehne ends up as newR * prozent. With newR = 0
        ' and a positive fraeserRadius, radiusVerhaeltnis is infinite and halbeSehne is 0, so the
        ' sag below is 0.
        radiusVerhaeltnis = fraeserRadius / newR
        halbeSehne = fraeserRadius * prozent
        halbeSehne = halbeSehne / radiusVerhaeltnis

        ' The cap acts only for prozent above 1 or a negative newR and keeps the square root
        ' argument from going negative. Example: newR 0.004 and prozent 1.2 give 0.0048, capped to
        ' 0.004, which yields a sag of the full 0.004.
        If halbeSehne > newR Then
            halbeSehne = newR
        End If

        seiteAgegenWinkel = Math.Sqrt(newR * newR - halbeSehne * halbeSehne)
        ' This is the sag of a circle of radius newR at chord half-length halbeSehne: 0 at prozent
        ' 0 and newR at prozent 1. Example: newR 0.004 and prozent 0.6 give halbeSehne 0.0024, root
        ' 0.0032 and sag 0.0008.
        seiteAgegenWinkel = newR - seiteAgegenWinkel

        ' Snapshot of the transverse pair after the quarter turn; the sag push below is added to
        ' these values.
        t_x = position(richtungsArray(1))
        t_y = position(richtungsArray(2))

        'gleichung der ersten strecke
        Dim seite As Integer
        Dim auslaufNew As Double

        ' auslaufNew is the same axial distance that produced U, and seite holds it as a whole
        ' number of thousandths. 360 / (helPitch·1000)·seite degrees is then, within that
        ' rounding, the helix turn U·π, so the sag pushes along the direction the helix has turned
        ' to. Example: helPitch 0.1 and auslaufNew 0.025 give seite 25 and 3.6°·25 = 90°.
        auslaufNew = auslauf + prozent * radius
        seite = auslaufNew * 1000
        seite = Math.Floor(seite)

        ' Because schraeg equals gear.schraegungsrichtung exactly when richtung is 1, the four
        ' branches reduce to subtracting seitenS for richtung 1 and adding it for any other
        ' richtung.
        If schraeg = True Then
            If gear.schraegungsrichtung = True Then
                position(richtungsArray(0)) = position(richtungsArray(0)) - seitenS
            Else
                position(richtungsArray(0)) = position(richtungsArray(0)) + seitenS
            End If
        Else
            If gear.schraegungsrichtung Then
                position(richtungsArray(0)) = position(richtungsArray(0)) + seitenS
            Else
                position(richtungsArray(0)) = position(richtungsArray(0)) - seitenS
            End If
        End If

        ' Direction of the sag push: the axial slot and the quarter-turn flags pick which
        ' transverse value takes cosine or sine and with which sign. Take the same richtung, with
        ' gear.schraegungsrichtung passed to the path routines. Each branch then uses the same
        ' signs and angle direction as the matching sag update in SpiralberechnungAnfangFuss
        ' (anfang) or SpiralberechnungEndeFuss (not anfang), so the point moves with the path
        ' rows.
        If richtungsArray(0) = 0 Then
            If schraeg = True Then
                position(richtungsArray(1)) = t_x + seiteAgegenWinkel * Math.Cos((360 / (helPitch * 1000) * seite) * Math.PI / 180)
                position(richtungsArray(2)) = t_y - seiteAgegenWinkel * Math.Sin((360 / (helPitch * 1000) * seite) * Math.PI / 180)
            Else
                position(richtungsArray(1)) = t_x + seiteAgegenWinkel * Math.Cos((-1 * (360 / (helPitch * 1000) * seite)) * Math.PI / 180)
                position(richtungsArray(2)) = t_y - seiteAgegenWinkel * Math.Sin((-1 * (360 / (helPitch * 1000) * seite)) * Math.PI / 180)
            End If
        ElseIf richtungsArray(0) = 1 Then
            If anfang = True Then
                If isFace = True And richtung = -1 Then
                    If schraeg = True Then
                        position(richtungsArray(1)) = t_x + seiteAgegenWinkel * Math.Cos((360 / (helPitch * 1000) * seite) * Math.PI / 180)
                        position(richtungsArray(2)) = t_y - seiteAgegenWinkel * Math.Sin((360 / (helPitch * 1000) * seite) * Math.PI / 180)
                    Else
                        position(richtungsArray(1)) = t_x + seiteAgegenWinkel * Math.Cos((-1 * (360 / (helPitch * 1000) * seite)) * Math.PI / 180)
                        position(richtungsArray(2)) = t_y - seiteAgegenWinkel * Math.Sin((-1 * (360 / (helPitch * 1000) * seite)) * Math.PI / 180)
                    End If
                Else
                    If schraeg = True Then
                        position(richtungsArray(1)) = t_x - seiteAgegenWinkel * Math.Cos((360 / (helPitch * 1000) * seite) * Math.PI / 180)
                        position(richtungsArray(2)) = t_y + seiteAgegenWinkel * Math.Sin((360 / (helPitch * 1000) * seite) * Math.PI / 180)
                    Else
                        position(richtungsArray(1)) = t_x - seiteAgegenWinkel * Math.Cos((-1 * (360 / (helPitch * 1000) * seite)) * Math.PI / 180)
                        position(richtungsArray(2)) = t_y + seiteAgegenWinkel * Math.Sin((-1 * (360 / (helPitch * 1000) * seite)) * Math.PI / 180)
                    End If
                End If
            Else
                If isFace = True And richtung = 1 Then
                    If schraeg = False Then
                        position(richtungsArray(1)) = t_x + seiteAgegenWinkel * Math.Cos((-1 * (360 / (helPitch * 1000) * seite)) * Math.PI / 180)
                        position(richtungsArray(2)) = t_y - seiteAgegenWinkel * Math.Sin((-1 * (360 / (helPitch * 1000) * seite)) * Math.PI / 180)
                    Else
                        position(richtungsArray(1)) = t_x + seiteAgegenWinkel * Math.Cos((360 / (helPitch * 1000) * seite) * Math.PI / 180)
                        position(richtungsArray(2)) = t_y - seiteAgegenWinkel * Math.Sin((360 / (helPitch * 1000) * seite) * Math.PI / 180)
                    End If
                Else
                    If schraeg = False Then
                        position(richtungsArray(1)) = t_x - seiteAgegenWinkel * Math.Cos((-1 * (360 / (helPitch * 1000) * seite)) * Math.PI / 180)
                        position(richtungsArray(2)) = t_y + seiteAgegenWinkel * Math.Sin((-1 * (360 / (helPitch * 1000) * seite)) * Math.PI / 180)
                    Else
                        position(richtungsArray(1)) = t_x - seiteAgegenWinkel * Math.Cos((360 / (helPitch * 1000) * seite) * Math.PI / 180)
                        position(richtungsArray(2)) = t_y + seiteAgegenWinkel * Math.Sin((360 / (helPitch * 1000) * seite) * Math.PI / 180)
                    End If
                End If
            End If
        ElseIf richtungsArray(0) = 2 Then
            If schraeg = True Then
                position(richtungsArray(1)) = t_x + seiteAgegenWinkel * Math.Sin((360 / (helPitch * 1000) * seite) * Math.PI / 180)
                position(richtungsArray(2)) = t_y + seiteAgegenWinkel * Math.Cos((360 / (helPitch * 1000) * seite) * Math.PI / 180)
            Else
                position(richtungsArray(1)) = t_x + seiteAgegenWinkel * Math.Sin((-1 * (360 / (helPitch * 1000) * seite)) * Math.PI / 180)
                position(richtungsArray(2)) = t_y + seiteAgegenWinkel * Math.Cos((-1 * (360 / (helPitch * 1000) * seite)) * Math.PI / 180)
            End If
        End If

        ' Translation into place, chosen by which slot holds index 0. Axial slot 0: ursprung(0)
        ' goes to 0, rootY to 1, and rootX·richtung to 2, negated at anfang. First transverse slot
        ' 0: rootY goes to 1, ursprung(2) to 2, and rootX·richtung to 0, negated when not anfang.
        ' Second transverse slot 0: a face adds rootX and ursprung(1) and puts rootY·richtung into
        ' 2, negated at anfang. A non-face subtracts rootX and ursprung(1) and negates
        ' rootY·richtung when not anfang.
        If richtungsArray(0) = 0 Then
            If anfang = True Then
                position(0) = position(0) + ursprung(0)
                position(1) = position(1) + rootY
                position(2) = position(2) + rootX * richtung * -1
            Else
                position(0) = position(0) + ursprung(0)
                position(1) = position(1) + rootY
                position(2) = position(2) + rootX * richtung
            End If
        ElseIf richtungsArray(1) = 0 Then
            position(1) = position(1) + rootY
            position(2) = position(2) + ursprung(2)
            If anfang = True Then
                position(0) = position(0) + rootX * richtung
            Else
                position(0) = position(0) + rootX * richtung * -1
            End If
        ElseIf richtungsArray(2) = 0 Then
            If isFace = True Then
                If anfang = True Then
                    position(0) = position(0) + rootX
                    position(1) = position(1) + ursprung(1)
                    position(2) = position(2) + rootY * richtung * -1
                Else
                    position(0) = position(0) + rootX
                    position(1) = position(1) + ursprung(1)
                    position(2) = position(2) + rootY * richtung
                End If
            Else
                If anfang = True Then
                    position(0) = position(0) - rootX
                    position(1) = position(1) - ursprung(1)
                    position(2) = position(2) + rootY * richtung
                Else
                    position(0) = position(0) - rootX
                    position(1) = position(1) - ursprung(1)
                    position(2) = position(2) + rootY * richtung * -1
                End If
            End If
        End If

        ' position is allocated anew on each call, so a caller may keep the returned array while
        ' calling again.
        Return position

    End Function

    'die Funktion profilErzeugenFraeser() wird zum erzeugen der pfade einer Kugelfräskontur verwendet
    'das heißt es wird ausgehend von der bezeichnung des aktuellen Teils part, der Richtungsanganbe
    'des aktuellen Tools richtungsArray, der radiuses, pitchdifference und der Höhe eine Kurve erzeugt,
    'die die Kontur des Tools bestimmt
    Function profilErzeugenFraeser(ByRef part As SldWorks.ModelDoc2, ByRef richtungsArray() As Integer, ByRef helPitch As Double, ByRef auslauf As Double, ByRef richtung As Double, ByRef prozent As Double, ByRef anfang As Boolean, ByRef isFace As Boolean, ByRef ursprung() As Double, ByRef rootX As Double, ByRef rootY As Double) As SldWorks.Sketch
        ' Order of work: open a 3D sketch, build up to six splines from getPoint results, close
        ' it, lay a plane through three spline points, open a 2D sketch on it, copy the splines
        ' in, close it and suppress the 3D sketch. Every getPoint call receives the same path
        ' arguments, so all splines sit at the same place along the helix. The 2D sketch is
        ' returned; the suppressed 3D sketch stays in the part.
        Dim Selection As SldWorks.SelectData
        Dim sketch1 As SldWorks.Sketch 'nutzung als Skizze
        Dim profilSkizze As SldWorks.Sketch
        Dim point As Object 'punkt
        Dim i As Integer
        Dim callout As SldWorks.Callout 'callout spline
        Dim ebenenName As String
        ' Slots 0 and 4 hold the KK1array and KK2array splines and stay Nothing unless gear.KK is
        ' set. Slots 1 to 3 hold the FL1array, FUarray and FL2array splines. Slot 5 holds the
        ' closing spline, which every branch creates and the plane selection relies on.
        Dim Spl(5) As SldWorks.SketchSpline
        Dim newArray() As Double
        Dim array() As Double

        ebenenName = "" 'Namen der Ebene initialisieren
        callout = Nothing
        '----------------------------------------------------------------------  

        part.SketchManager.Insert3DSketch(True)
        ' Insert3DSketch(True) toggles 3D sketch mode, so this call opens the sketch and the
        ' matching call after the splines closes it; sketch1 is kept so the 3D sketch can be found
        ' by name and suppressed at the end.
        sketch1 = part.SketchManager.ActiveSketch 'Skizze auf Aktuelles Skizzen Dokument setzen
        ' With gear.KK set, a two-point spline runs from KK1array(0) to KK1array(1); each getPoint
        ' result is copied into a flat x, y, z buffer for CreateSpline.
        If gear.KK = True Then
            ReDim newArray(5)
            'Berechnung der Kopfkantenverrundung KK1 und punkte in newArray kopieren
            array = getPoint(richtungsArray, gear.KK1array(0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
            newArray(0) = array(0)
            newArray(1) = array(1)
            newArray(2) = array(2)
            'Berechnung des zweiten punktes
            array = getPoint(richtungsArray, gear.KK1array(1), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
            newArray(3) = array(0)
            newArray(4) = array(1)
            newArray(5) = array(2)
            Spl(0) = part.CreateSpline(newArray)
        End If

        'Berechnung der Flanke
        Dim q As Integer
        q = 0
        ' Flat buffer of x, y, z triples sized from FL1length, so FL1length has to equal the
        ' number of points in FL1array: each point fills three entries and q advances by three.
        Dim flankenArray(gear.FL1length * 3 - 1) As Double


        'Evolventen-Flanke
        For Each point In gear.FL1array
            array = getPoint(richtungsArray, point, auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
            flankenArray(q) = array(0)
            flankenArray(q + 1) = array(1)
            flankenArray(q + 2) = array(2)
            q = q + 3
        Next

        ' CreateSpline returns the new spline, and it is kept in Spl so it can be selected again
        ' for the copy into the 2D sketch.
        Spl(1) = part.CreateSpline(flankenArray)
        'Fuss-Flanke
        q = 0
        ' ReDim without Preserve replaces the buffer with a new zeroed one sized for FUarray; the
        ' FL1array spline has already taken its values.
        ReDim flankenArray(gear.FUlength * 3 - 1)
        For Each point In gear.FUarray
            array = getPoint(richtungsArray, point, auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
            flankenArray(q) = array(0)
            flankenArray(q + 1) = array(1)
            flankenArray(q + 2) = array(2)
            q = q + 3
        Next

        Spl(2) = part.CreateSpline(flankenArray)

        'Berechnung der Fußkantenverrundung FL2
        q = 0

        ReDim flankenArray(gear.FL2length * 3 - 1)
        For Each point In gear.FL2array
            array = getPoint(richtungsArray, point, auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
            flankenArray(q) = array(0)
            flankenArray(q + 1) = array(1)
            flankenArray(q + 2) = array(2)
            q = q + 3
        Next
        Spl(3) = part.CreateSpline(flankenArray)


        'Es kann entweder die Kopfkantenverrundung oder die Kopfkante selbst erstellt werden
        'Kopfkantenverrundung
        If gear.KK = True Then
            ReDim newArray(5)

            Dim array2() As Double
            ' Spl(4) runs from KK2array(1) to KK2array(0), the reverse of the KK1array order;
            ' KK2array(1) is also an end point of the closing spline Spl(5).
            array2 = getPoint(richtungsArray, gear.KK2array(1), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
            newArray(0) = array2(0)
            newArray(1) = array2(1)
            newArray(2) = array2(2)

            array2 = getPoint(richtungsArray, gear.KK2array(0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
            newArray(3) = array2(0)
            newArray(4) = array2(1)
            newArray(5) = array2(2)
            Spl(4) = part.CreateSpline(newArray)

            ' Closing spline for positive gear.z: it passes through a third point on the Y axis at
            ' 0.55·gear.d_a in profile units, before getPoint divides by 1000. Otherwise it is a
            ' two-point spline, and newArray still has the six entries sized above for that case.
            If gear.z > 0 Then
                ReDim newArray(8)
                array = getPoint(richtungsArray, gear.KK1array(0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                newArray(0) = array(0)
                newArray(1) = array(1)
                newArray(2) = array(2)
                array = getPoint(richtungsArray, New Point3D(0, gear.d_a * 0.55, 0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                newArray(3) = array(0)
                newArray(4) = array(1)
                newArray(5) = array(2)
                array = getPoint(richtungsArray, gear.KK2array(1), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                newArray(6) = array(0)
                newArray(7) = array(1)
                newArray(8) = array(2)
                Spl(5) = part.CreateSpline(newArray)
            Else
                array = getPoint(richtungsArray, gear.KK2array(1), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                newArray(0) = array(0)
                newArray(1) = array(1)
                newArray(2) = array(2)

                array = getPoint(richtungsArray, gear.KK1array(0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                newArray(3) = array(0)
                newArray(4) = array(1)
                newArray(5) = array(2)
                Spl(5) = part.CreateSpline(newArray)
            End If

        Else
            ' Without gear.KK the closing spline joins FL1array(0) and the last FL2array point.
            ' For positive gear.z it also passes through a point on the Y axis at 1.1 times the y
            ' of FL1array(0).
            If gear.z > 0 Then
                ReDim newArray(8)
                array = getPoint(richtungsArray, gear.FL1array(0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                newArray(0) = array(0)
                newArray(1) = array(1)
                newArray(2) = array(2)
                array = getPoint(richtungsArray, New Point3D(0, gear.FL1array(0).y * 1.1, 0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                newArray(3) = array(0)
                newArray(4) = array(1)
                newArray(5) = array(2)
                array = getPoint(richtungsArray, gear.FL2array(gear.FL2length - 1), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                newArray(6) = array(0)
                newArray(7) = array(1)
                newArray(8) = array(2)
                Spl(5) = part.CreateSpline(newArray)
            Else
                ReDim newArray(5)
                array = getPoint(richtungsArray, gear.FL2array(gear.FL2length - 1), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                newArray(0) = array(0)
                newArray(1) = array(1)
                newArray(2) = array(2)

                array = getPoint(richtungsArray, gear.FL1array(0), auslauf, helPitch, richtung, prozent, anfang, isFace, ursprung, rootX, rootY)
                newArray(3) = array(0)
                newArray(4) = array(1)
                newArray(5) = array(2)
                Spl(5) = part.CreateSpline(newArray)
            End If
        End If


        ' Second toggle of 3D sketch mode, closing the sketch opened at the start.
        part.SketchManager.Insert3DSketch(True) ' skizzenmodus beenden
        part.ClearSelection2(True)             ' alle selektionen aufheben
        part.ClearSelection2(True)
        ' One SelectData object serves both the point selection for the plane and the later spline
        ' selection; Select4 with True appends to the current selection.
        Selection = part.SelectionManager.CreateSelectData()

        'Drei Punkte für die Ebene selektieren
        Spl(5).GetPoints2(Spl(5).GetPointCount - 1).Select4(True, Selection)
        Spl(5).GetPoints2(0).Select4(True, Selection)
        Spl(2).GetPoints2(Spl(2).GetPointCount / 2).Select4(True, Selection)

        ' The plane passes through both ends of Spl(5) and the middle point of Spl(2);
        ' GetPointCount / 2 becomes a whole index, so 10 points give index 5. The three points
        ' must not lie on one line for a plane to exist. The plane's name is kept so it can be
        ' selected again by name.
        ebenenName = part.CreatePlaneThru3Points3(True).name

        ' AddToDB stays True only while the 2D sketch on the new plane is filled and goes back to
        ' False right after that sketch is closed.
        part.SketchManager.AddToDB = True
        part.Extension.SelectByID2(ebenenName, "PLANE", 0, 0, 0, False, 0, callout, 0)  'select objekt in this case plane
        ' With the plane selected, InsertSketch(True) opens a new sketch on it; GetActiveSketch2
        ' is read while that sketch is still open, because it is the return value.
        part.SketchManager.InsertSketch(True)

        profilSkizze = part.GetActiveSketch2()
        part.ClearSelection2(True)

        'Übernahme der erstellten Splines in die neue Skizze
        For i = 0 To 5
            If Not Spl(i) Is Nothing Then
                Spl(i).Select4(True, Selection)
            End If
        Next

        part.SketchManager.SketchUseEdge2(False)

        part.SketchManager.InsertSketch(True)

        part.SketchManager.AddToDB = False
        part.ClearSelection2(True)

        'Selektieren der Alten Skizze und löschen
        part.Extension.SelectByID2(sketch1.name, "SKETCH", 0, 0, 0, False, 0, Nothing, 0)
        part.EditSuppress2()
        part.ClearSelection2(True)

        Return profilSkizze
    End Function

    'Funktion der Fräskontur, zum Spirale erzeugen, gibt pfadArray aus
    Sub SpiralberechnungAnfangFuss(ByRef radius As Double, ByRef helPitch As Double, ByRef breite As Double, ByRef schraegungsrichtung As Boolean, ByRef pfadArray(,) As Double, ByRef auslauf As Double, ByRef richtung As Double, ByRef richtungsArray() As Integer, ByRef isFace As Boolean)

        ' Fills pfadArray, whose old contents the ReDim below discards, with rows of x, y, z. Rows
        ' sit one thousandth apart (skalaF) along richtungsArray(0), scaled by richtung, and the
        ' transverse pair lies on a circle of the given radius turning once per helPitch. With
        ' auslauf above 0, the first auslauf of length is plain helix and the following breite
        ' also gets a sag. With auslauf 0 or below, only breite is covered and the sag starts at
        ' row 0. Quarter turns and signs follow getPoint's rules for anfang True.
        Dim anzahlSchritte As Integer = 0
        Dim schritt As Double = 0
        Dim f0 As Double
        Dim f1 As Double
        Dim halbeSteigung As Double
        Dim linkeZahnkanten As Double
        Dim stepx As Double
        Dim index As Integer
        Dim index2 As Integer
        Dim skalaF As Double = 1000
        Dim schraeg As Boolean

        ' Same rule as getPoint: schraeg equals schraegungsrichtung for richtung 1 and its
        ' negation for any other value.
        If richtung = 1 Then
            schraeg = schraegungsrichtung
        Else
            schraeg = Not schraegungsrichtung
        End If

        'Auslauf > 0, d.h. es existiert eine Spirale
        If auslauf > 0 Then

            ' f0 and f1 only feed halbeSteigung, where they cancel.
            f0 = (breite + auslauf) / helPitch
            schritt = 0
            f1 = 2 * f0
            ' halbeSteigung reduces to helPitch / 2, so schritt * PI is a full turn per helPitch and
            ' the axial value is index / skalaF * richtung. A helPitch of 0 makes every row NaN.
            halbeSteigung = (breite + auslauf) / f1

            ' Row count is the total length in thousandths plus one, so both ends get a row.
            ' Example: breite 0.02 and auslauf 0.005 give 25, then 26 rows, and index2 below
            ' becomes 5.
            anzahlSchritte = (breite + auslauf) * skalaF
            anzahlSchritte = Convert.ToInt32(Math.Floor(CType(anzahlSchritte, Decimal)) + 1)

            ReDim pfadArray(anzahlSchritte - 1, 2)

            ' index2 is the row where the run-out ends and the sag across breite begins.
            index2 = Convert.ToInt32(Math.Floor(auslauf * skalaF)) 'Ganzzahliger Wert der Spirale

            ' Grid rows take index / 1000 as axial value, while row index2 and the last row use
            ' the exact auslauf and auslauf + breite, so both ends are right even when those
            ' lengths are not whole thousandths. With schraeg the pair is (radius·sin, radius·cos)
            ' of the turn; otherwise the sine is negated and the helix winds the other way.
            If schraeg = True Then
                For index = 0 To index2 - 1
                    schritt = 1 / halbeSteigung * index / skalaF
                    pfadArray(index, richtungsArray(0)) = halbeSteigung * schritt * richtung
                    pfadArray(index, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI)
                    pfadArray(index, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)
                Next

                schritt = 1 / halbeSteigung * auslauf
                pfadArray(index2, richtungsArray(0)) = halbeSteigung * schritt * richtung
                pfadArray(index2, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI)
                pfadArray(index2, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)

                For index = index2 + 1 To anzahlSchritte - 2
                    schritt = 1 / halbeSteigung * index / skalaF
                    pfadArray(index, richtungsArray(0)) = halbeSteigung * schritt * richtung
                    pfadArray(index, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI)
                    pfadArray(index, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)
                Next

                schritt = 1 / halbeSteigung * (auslauf + breite)
                pfadArray(anzahlSchritte - 1, richtungsArray(0)) = halbeSteigung * schritt * richtung
                pfadArray(anzahlSchritte - 1, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI)
                pfadArray(anzahlSchritte - 1, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)

            Else
                For index = 0 To index2 - 1
                    schritt = 1 / halbeSteigung * index / skalaF
                    pfadArray(index, richtungsArray(0)) = halbeSteigung * schritt * richtung
                    pfadArray(index, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI) * -1
                    pfadArray(index, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)
                Next

                schritt = 1 / halbeSteigung * auslauf
                pfadArray(index2, richtungsArray(0)) = halbeSteigung * schritt * richtung
                pfadArray(index2, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI) * -1
                pfadArray(index2, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)

                For index = index2 + 1 To anzahlSchritte - 2
                    schritt = 1 / halbeSteigung * index / skalaF
                    pfadArray(index, richtungsArray(0)) = halbeSteigung * schritt * richtung
                    pfadArray(index, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI) * -1
                    pfadArray(index, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)
                Next

                schritt = 1 / halbeSteigung * (auslauf + breite)
                pfadArray(anzahlSchritte - 1, richtungsArray(0)) = halbeSteigung * schritt * richtung
                pfadArray(anzahlSchritte - 1, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI) * -1
                pfadArray(anzahlSchritte - 1, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)
            End If

            ' Quarter turn of each row as in getPoint, with stepx and linkeZahnkanten used only as
            ' scratch copies of the two transverse values. Axial slot 0 always turns by π/2. Slot
            ' 1 turns by π/2 only with isFace and richtung -1, and by 3π/2 otherwise. Slot 2 is
            ' left as is.
            If richtungsArray(0) = 0 Then
                For index = 0 To anzahlSchritte - 1
                    stepx = pfadArray(index, richtungsArray(1))
                    linkeZahnkanten = pfadArray(index, richtungsArray(2))
                    pfadArray(index, richtungsArray(1)) = stepx * Math.Cos(Math.PI / 2) + linkeZahnkanten * Math.Sin(Math.PI / 2)
                    pfadArray(index, richtungsArray(2)) = linkeZahnkanten * Math.Cos(Math.PI / 2) - stepx * Math.Sin(Math.PI / 2)
                Next

            ElseIf richtungsArray(0) = 1 Then
                If isFace = True And richtung = -1 Then
                    For index = 0 To anzahlSchritte - 1

                        stepx = pfadArray(index, richtungsArray(1))
                        linkeZahnkanten = pfadArray(index, richtungsArray(2))
                        pfadArray(index, richtungsArray(1)) = stepx * Math.Cos(Math.PI / 2) + linkeZahnkanten * Math.Sin(Math.PI / 2)
                        pfadArray(index, richtungsArray(2)) = linkeZahnkanten * Math.Cos(Math.PI / 2) - stepx * Math.Sin(Math.PI / 2)
                    Next

                Else

                    For index = 0 To anzahlSchritte - 1
                        stepx = pfadArray(index, richtungsArray(1))
                        linkeZahnkanten = pfadArray(index, richtungsArray(2))
                        pfadArray(index, richtungsArray(1)) = stepx * Math.Cos(3 * Math.PI / 2) + linkeZahnkanten * Math.Sin(3 * Math.PI / 2)
                        pfadArray(index, richtungsArray(2)) = linkeZahnkanten * Math.Cos(3 * Math.PI / 2) - stepx * Math.Sin(3 * Math.PI / 2)
                    Next

                End If

            End If

            ' Sag across the width for rows from index2 on. stepx is the distance into the width,
            ' capped at breite, and breite - sqrt(breite² - stepx²) grows from 0 to breite.
            ' Example: breite 0.02 and 12 rows in give stepx 0.012, root 0.016 and sag 0.004.
            For index = index2 To anzahlSchritte - 1
                stepx = (index - index2) / skalaF
                If stepx > breite Then
                    stepx = breite
                End If
                linkeZahnkanten = Math.Sqrt(breite * breite - stepx * stepx)
                linkeZahnkanten = breite - linkeZahnkanten

                ' The push direction is the helix turn of the row, 360 / (helPitch·1000)·index
                ' degrees, which is 2π·(index / 1000) / helPitch; helPitch 0.1 and row 25 give
                ' 90°. Signs follow schraeg and the same slot and face tests as the quarter turn.
                If richtungsArray(0) = 0 Then
                    If schraeg Then
                        pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Cos(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                        pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) - linkeZahnkanten * Math.Sin(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                    Else
                        pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Cos((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                        pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) - linkeZahnkanten * Math.Sin((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                    End If


                ElseIf richtungsArray(0) = 1 Then
                    If isFace = True And richtung = -1 Then
                        If schraeg Then
                            pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Cos(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                            pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) - linkeZahnkanten * Math.Sin(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                        Else
                            pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Cos((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                            pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) - linkeZahnkanten * Math.Sin((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                        End If


                    Else
                        If schraeg Then
                            pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) - linkeZahnkanten * Math.Cos(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                            pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) + linkeZahnkanten * Math.Sin(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                        Else
                            pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) - linkeZahnkanten * Math.Cos((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                            pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) + linkeZahnkanten * Math.Sin((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                        End If


                    End If

                ElseIf richtungsArray(0) = 2 Then
                    If schraeg Then
                        pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Sin(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                        pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) + linkeZahnkanten * Math.Cos(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                    Else
                        pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Sin(-1 * (360 / (helPitch * skalaF) * index * Math.PI / 180))
                        pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) + linkeZahnkanten * Math.Cos(-1 * (360 / (helPitch * skalaF) * index * Math.PI / 180))
                    End If


                End If

            Next


        Else
            'Auslauf gleich Null, d.h., es existiert keine Spirale

            f0 = breite / helPitch
            ' Without run-out the path covers breite only: the same helix and quarter turns apply,
            ' index2 plays no part, and the sag starts at row 0.
            schritt = 0
            f1 = 2 * f0
            ' With breite 0, halbeSteigung is 0/0 and all rows become NaN.
            halbeSteigung = breite / f1

            ' Example: breite 0.02 gives 21 rows; rows 0 to 19 sit at index / 1000, and the last
            ' row is set from the exact breite.
            anzahlSchritte = Convert.ToInt32(Math.Floor(breite * skalaF) + 1)

            ReDim pfadArray(anzahlSchritte - 1, 2)

            ' Same winding rule as the run-out branch: schraeg keeps the sine, otherwise it is
            ' negated.
            If schraeg = True Then

                For index = 0 To anzahlSchritte - 2
                    schritt = 1 / halbeSteigung * index / skalaF
                    pfadArray(index, richtungsArray(0)) = halbeSteigung * schritt * richtung
                    pfadArray(index, richtungsArray(1)) = radius * Math.Sin((schritt) * Math.PI)
                    pfadArray(index, richtungsArray(2)) = radius * Math.Cos((schritt) * Math.PI)
                Next

                schritt = 1 / halbeSteigung * breite
                pfadArray(anzahlSchritte - 1, richtungsArray(0)) = halbeSteigung * schritt * richtung
                pfadArray(anzahlSchritte - 1, richtungsArray(1)) = radius * Math.Sin((schritt) * Math.PI)
                pfadArray(anzahlSchritte - 1, richtungsArray(2)) = radius * Math.Cos((schritt) * Math.PI)

            Else

                For index = 0 To anzahlSchritte - 2
                    schritt = 1 / halbeSteigung * index / skalaF
                    pfadArray(index, richtungsArray(0)) = halbeSteigung * schritt * richtung
                    pfadArray(index, richtungsArray(1)) = radius * Math.Sin((schritt) * Math.PI) * -1
                    pfadArray(index, richtungsArray(2)) = radius * Math.Cos((schritt) * Math.PI)
                Next

                schritt = 1 / halbeSteigung * breite
                pfadArray(anzahlSchritte - 1, richtungsArray(0)) = halbeSteigung * schritt * richtung
                pfadArray(anzahlSchritte - 1, richtungsArray(1)) = radius * Math.Sin((schritt) * Math.PI) * -1
                pfadArray(anzahlSchritte - 1, richtungsArray(2)) = radius * Math.Cos((schritt) * Math.PI)


            End If

            If richtungsArray(0) = 0 Then

                For index = 0 To anzahlSchritte - 1
                    stepx = pfadArray(index, richtungsArray(1))
                    linkeZahnkanten = pfadArray(index, richtungsArray(2))
                    pfadArray(index, richtungsArray(1)) = stepx * Math.Cos(Math.PI / 2) + linkeZahnkanten * Math.Sin(Math.PI / 2)
                    pfadArray(index, richtungsArray(2)) = linkeZahnkanten * Math.Cos(Math.PI / 2) - stepx * Math.Sin(Math.PI / 2)
                Next

            ElseIf richtungsArray(0) = 1 Then
                If isFace = True And richtung = -1 Then
                    For index = 0 To anzahlSchritte - 1

                        stepx = pfadArray(index, richtungsArray(1))
                        linkeZahnkanten = pfadArray(index, richtungsArray(2))
                        pfadArray(index, richtungsArray(1)) = stepx * Math.Cos(Math.PI / 2) + linkeZahnkanten * Math.Sin(Math.PI / 2)
                        pfadArray(index, richtungsArray(2)) = linkeZahnkanten * Math.Cos(Math.PI / 2) - stepx * Math.Sin(Math.PI / 2)

                    Next
                Else

                    For index = 0 To anzahlSchritte - 1

                        stepx = pfadArray(index, richtungsArray(1))
                        linkeZahnkanten = pfadArray(index, richtungsArray(2))
                        pfadArray(index, richtungsArray(1)) = stepx * Math.Cos(3 * Math.PI / 2) + linkeZahnkanten * Math.Sin(3 * Math.PI / 2)
                        pfadArray(index, richtungsArray(2)) = linkeZahnkanten * Math.Cos(3 * Math.PI / 2) - stepx * Math.Sin(3 * Math.PI / 2)

                    Next
                End If


            End If

            ' Here the distance into the width is index / 1000, so row 0 has no sag and the row at
            ' breite has a sag of breite; the push angle again equals the helix turn of the row.
            For index = 0 To anzahlSchritte - 1
                stepx = index / skalaF
                If stepx > breite Then
                    stepx = breite
                End If

                linkeZahnkanten = Math.Sqrt(breite * breite - stepx * stepx)
                linkeZahnkanten = breite - linkeZahnkanten
                'Berechnung der linken Zahnkanten'
                If richtungsArray(0) = 0 Then
                    If schraeg Then
                        pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Cos(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                        pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) - linkeZahnkanten * Math.Sin(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                    Else
                        pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Cos((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                        pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) - linkeZahnkanten * Math.Sin((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                    End If

                ElseIf richtungsArray(0) = 1 Then

                    If isFace = True And richtung = -1 Then
                        If schraeg Then
                            pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Cos(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                            pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) - linkeZahnkanten * Math.Sin(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                        Else
                            pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Cos((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                            pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) - linkeZahnkanten * Math.Sin((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                        End If


                    Else
                        If schraeg Then
                            pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) - linkeZahnkanten * Math.Cos(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                            pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) + linkeZahnkanten * Math.Sin(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                        Else
                            pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) - linkeZahnkanten * Math.Cos((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                            pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) + linkeZahnkanten * Math.Sin((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                        End If
                    End If

                ElseIf richtungsArray(0) = 2 Then
                    If schraegungsrichtung = True Then
                        If schraeg Then
                            pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Sin(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                            pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) + linkeZahnkanten * Math.Cos(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                        Else
                            pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Sin(-1 * (360 / (helPitch * skalaF) * index * Math.PI / 180))
                            pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) + linkeZahnkanten * Math.Cos(-1 * (360 / (helPitch * skalaF) * index * Math.PI / 180))
                        End If

                    Else
                        If schraeg Then
                            pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Sin(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                            pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) + linkeZahnkanten * Math.Cos(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                        Else
                            pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Sin(-1 * (360 / (helPitch * skalaF) * index * Math.PI / 180))
                            pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) + linkeZahnkanten * Math.Cos(-1 * (360 / (helPitch * skalaF) * index * Math.PI / 180))
                        End If

                    End If
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Counterpart for getPoint with anfang False. It uses the same row grid and helix as the
    ''' run-out branch of SpiralberechnungAnfangFuss, with ZahnBreite in place of auslauf and a
    ''' total length of breite + ZahnBreite. The sag across breite starts at row index2. There is no
    ''' separate branch for ZahnBreite 0: index2 is then 0 and row 0 is set from the exact value 0.
    ''' </summary>
    Sub SpiralberechnungEndeFuss(ByRef radius As Double, ByRef helPitch As Double, ByRef breite As Double, ByRef schraegungsrichtung As Boolean, ByRef pfadArray(,) As Double, ByRef ZahnBreite As Double, ByRef richtung As Double, ByRef richtungsArray() As Integer, ByRef isFace As Boolean)
        Dim anzahlSchritte As Integer = 0
        Dim schritt As Double = 0
        Dim f0 As Double
        Dim f1 As Double
        Dim halbeSteigung As Double
        Dim linkeZahnkanten As Double
        Dim stepx As Double
        Dim index As Integer
        Dim index2 As Integer
        Dim skalaF As Double = 1000
        Dim schraeg As Boolean

        ' schraeg is inverted compared with SpiralberechnungAnfangFuss, and each sign choice below
        ' is swapped as well. For the same richtung and schraegungsrichtung, the helix and the sag
        ' therefore turn the same way as there.
        If richtung = 1 Then
            schraeg = Not schraegungsrichtung
        Else
            schraeg = schraegungsrichtung
        End If

        ' f0 and f1 only feed halbeSteigung, where they cancel.
        f0 = (breite + ZahnBreite) / helPitch
        schritt = 0
        f1 = 2 * f0
        ' halbeSteigung again equals helPitch / 2; breite + ZahnBreite = 0 gives NaN.
        halbeSteigung = (breite + ZahnBreite) / f1

        ' Example: breite 0.02 and ZahnBreite 0.01 give 30, then 31 rows, and index2 becomes 10.
        anzahlSchritte = (breite + ZahnBreite) * skalaF
        anzahlSchritte = Convert.ToInt32(Math.Floor(CType(anzahlSchritte, Decimal)) + 1)

        ReDim pfadArray(anzahlSchritte - 1, 2)

        index2 = Convert.ToInt32(Math.Floor(ZahnBreite * skalaF)) 'Ganzzahliger Wert der Spirale

        ' Grid rows take index / 1000; row index2 and the last row use the exact ZahnBreite and
        ' ZahnBreite + breite.
        If schraeg = True Then
            For index = 0 To index2 - 1
                schritt = 1 / halbeSteigung * index / skalaF
                pfadArray(index, richtungsArray(0)) = halbeSteigung * schritt * richtung
                pfadArray(index, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI) * -1
                pfadArray(index, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)
            Next

            schritt = 1 / halbeSteigung * ZahnBreite
            pfadArray(index2, richtungsArray(0)) = halbeSteigung * schritt * richtung
            pfadArray(index2, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI) * -1
            pfadArray(index2, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)

            For index = index2 + 1 To anzahlSchritte - 2
                schritt = 1 / halbeSteigung * index / skalaF
                pfadArray(index, richtungsArray(0)) = halbeSteigung * schritt * richtung
                pfadArray(index, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI) * -1
                pfadArray(index, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)
            Next

            schritt = 1 / halbeSteigung * (ZahnBreite + breite)
            pfadArray(anzahlSchritte - 1, richtungsArray(0)) = halbeSteigung * schritt * richtung
            pfadArray(anzahlSchritte - 1, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI) * -1
            pfadArray(anzahlSchritte - 1, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)

        Else
            For index = 0 To index2 - 1
                schritt = 1 / halbeSteigung * index / skalaF
                pfadArray(index, richtungsArray(0)) = halbeSteigung * schritt * richtung
                pfadArray(index, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI)
                pfadArray(index, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)
            Next

            schritt = 1 / halbeSteigung * ZahnBreite
            pfadArray(index2, richtungsArray(0)) = halbeSteigung * schritt * richtung
            pfadArray(index2, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI)
            pfadArray(index2, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)

            For index = index2 + 1 To anzahlSchritte - 2
                schritt = 1 / halbeSteigung * index / skalaF
                pfadArray(index, richtungsArray(0)) = halbeSteigung * schritt * richtung
                pfadArray(index, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI)
                pfadArray(index, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)
            Next

            schritt = 1 / halbeSteigung * (ZahnBreite + breite)
            pfadArray(anzahlSchritte - 1, richtungsArray(0)) = halbeSteigung * schritt * richtung
            pfadArray(anzahlSchritte - 1, richtungsArray(1)) = radius * Math.Sin(schritt * Math.PI)
            pfadArray(anzahlSchritte - 1, richtungsArray(2)) = radius * Math.Cos(schritt * Math.PI)


        End If

        ' Quarter turn: slot 1 takes π/2 only with isFace and richtung 1, the test getPoint uses
        ' when anfang is False. Slot 0 always takes π/2 and slot 2 none.
        If richtungsArray(0) = 0 Then

            For index = 0 To anzahlSchritte - 1
                stepx = pfadArray(index, richtungsArray(1))
                linkeZahnkanten = pfadArray(index, richtungsArray(2))
                pfadArray(index, richtungsArray(1)) = stepx * Math.Cos(Math.PI / 2) + linkeZahnkanten * Math.Sin(Math.PI / 2)
                pfadArray(index, richtungsArray(2)) = linkeZahnkanten * Math.Cos(Math.PI / 2) - stepx * Math.Sin(Math.PI / 2)
            Next

        ElseIf richtungsArray(0) = 1 Then
            If isFace = True And richtung = 1 Then
                For index = 0 To anzahlSchritte - 1

                    stepx = pfadArray(index, richtungsArray(1))
                    linkeZahnkanten = pfadArray(index, richtungsArray(2))
                    pfadArray(index, richtungsArray(1)) = stepx * Math.Cos(Math.PI / 2) + linkeZahnkanten * Math.Sin(Math.PI / 2)
                    pfadArray(index, richtungsArray(2)) = linkeZahnkanten * Math.Cos(Math.PI / 2) - stepx * Math.Sin(Math.PI / 2)
                Next

            Else

                For index = 0 To anzahlSchritte - 1
                    stepx = pfadArray(index, richtungsArray(1))
                    linkeZahnkanten = pfadArray(index, richtungsArray(2))
                    pfadArray(index, richtungsArray(1)) = stepx * Math.Cos(3 * Math.PI / 2) + linkeZahnkanten * Math.Sin(3 * Math.PI / 2)
                    pfadArray(index, richtungsArray(2)) = linkeZahnkanten * Math.Cos(3 * Math.PI / 2) - stepx * Math.Sin(3 * Math.PI / 2)
                Next

            End If

        End If

        ' Sag across breite from index2 on, as in SpiralberechnungAnfangFuss; rows before index2
        ' keep the plain helix.
        For index = index2 To anzahlSchritte - 1
            stepx = (index - index2) / skalaF

            If stepx > breite Then
                stepx = breite
            End If
            linkeZahnkanten = Math.Sqrt(breite * breite - stepx * stepx)
            linkeZahnkanten = breite - linkeZahnkanten

            ' Angles are negated when schraeg is set, the reverse of SpiralberechnungAnfangFuss,
            ' which together with the inverted schraeg keeps the same direction of push.
            If richtungsArray(0) = 0 Then
                If schraeg Then
                    pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Cos((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                    pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) - linkeZahnkanten * Math.Sin((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                Else
                    pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Cos(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                    pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) - linkeZahnkanten * Math.Sin(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                End If

            ElseIf richtungsArray(0) = 1 Then
                If isFace = True And richtung = 1 Then
                    If schraeg = True Then
                        pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Cos((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                        pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) - linkeZahnkanten * Math.Sin((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                    Else
                        pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Cos(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                        pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) - linkeZahnkanten * Math.Sin(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                    End If
                Else
                    If schraeg = True Then
                        pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) - linkeZahnkanten * Math.Cos((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                        pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) + linkeZahnkanten * Math.Sin((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                    Else
                        pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) - linkeZahnkanten * Math.Cos(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                        pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) + linkeZahnkanten * Math.Sin(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                    End If
                End If
            ElseIf richtungsArray(0) = 2 Then
                If schraeg = True Then
                    pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Sin((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                    pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) + linkeZahnkanten * Math.Cos((-1 * (360 / (helPitch * skalaF) * index)) * Math.PI / 180)
                Else
                    pfadArray(index, richtungsArray(1)) = pfadArray(index, richtungsArray(1)) + linkeZahnkanten * Math.Sin(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                    pfadArray(index, richtungsArray(2)) = pfadArray(index, richtungsArray(2)) + linkeZahnkanten * Math.Cos(((360 / (helPitch * skalaF)) * index) * Math.PI / 180)
                End If
            End If

        Next

    End Sub
End Module
