Imports SldWorks

Partial Module SW

    ''' <summary>
    ''' Draws the tooth gap of gear into the 2D sketch that is open in part and leaves it open:
    ''' chamfer KK1 (when KK) or tip rounding KR1 (when hasKopfkantenrundung), flank FL1, root FU,
    ''' flank FL2, chamfer KK2 or the mirrored KR1, and a closing curve outside the tip as
    ''' OffsetSplines.profilErzeugenFraeser closes it: for z &gt; 0 a spline over a point on the gap's
    ''' axis (0.55 * d_a with KK, else 10 % of the tip end's y beyond it), for z &lt;= 0 a line
    ''' between the tip ends. With tool_index = 2 the root is drawn as arcs of radius rho_ao * m
    ''' through the start and end of the constructed involute and their mirror images (joined by a
    ''' line when the start lies off the axis), centred as getMittelpunkt gives.
    ''' Points are in mm and drawn in metres, shifted by (offX, offY) in sketch coordinates; the
    ''' gap's axis lies on the sketch's +y direction, where OffsetSplines.getPoint puts the run-out
    ''' profiles for every axisOrder and partfaktor, so the gap needs no turn or mirror (it is
    ''' symmetric) and axisOrder, partfaktor and orient change nothing; the offsets are always
    ''' added as given. None of the arguments is written.
    ''' </summary>
    Public Sub profilerzeugen(ByRef part As SldWorks.ModelDoc2, ByRef axisOrder() As Integer, ByRef partfaktor As Double, ByRef orient As Boolean, ByRef offX As Double, ByRef offY As Double)
        Dim tipLinks As Point3D
        Dim tipRechts As Point3D
        Dim mitte As Point3D
        Dim mittelpunkt(1) As Double
        Dim spiegel As Point3D()

        'Kopfkantenbruch bzw. Kopfkantenrundung an Flanke 1
        If gear.KK Then
            profilLinie(part, gear.KK1array(0), gear.KK1array(1), offX, offY)
            tipLinks = gear.KK1array(0)
            tipRechts = gear.KK2array(1)
        ElseIf gear.hasKopfkantenrundung Then
            profilSpline(part, New Point3D() {gear.KR1array(0), gear.KR1array(1), gear.KR1array(2)}, offX, offY)
            tipLinks = gear.KR1array(0)
            tipRechts = New Point3D(-gear.KR1array(0).x, gear.KR1array(0).y, 0)
        Else
            tipLinks = gear.FL1array(0)
            tipRechts = gear.FL2array(gear.FL2length - 1)
        End If

        'Flanke 1
        profilSpline(part, gear.FL1array, offX, offY)

        'Fuß
        If gear.tool_index = 2 Then
            ' getMittelpunkt gives the centre for the mirrored (x > 0) side; the stored points lie
            ' on the FL1 side, whose centre is the mirror image.
            getMittelpunkt(mittelpunkt)
            profilBogen(part, New Point3D(-mittelpunkt(0), mittelpunkt(1), 0), gear.EndeKonstruierteEvolvente, gear.StartKonstruierteEvolvente, offX, offY)
            If gear.StartKonstruierteEvolvente.x <> 0 Then
                profilLinie(part, gear.StartKonstruierteEvolvente, New Point3D(-gear.StartKonstruierteEvolvente.x, gear.StartKonstruierteEvolvente.y, 0), offX, offY)
            End If
            profilBogen(part, New Point3D(mittelpunkt(0), mittelpunkt(1), 0), New Point3D(-gear.StartKonstruierteEvolvente.x, gear.StartKonstruierteEvolvente.y, 0), New Point3D(-gear.EndeKonstruierteEvolvente.x, gear.EndeKonstruierteEvolvente.y, 0), offX, offY)
        Else
            profilSpline(part, gear.FUarray, offX, offY)
        End If

        'Flanke 2
        profilSpline(part, gear.FL2array, offX, offY)

        'Kopfkantenbruch bzw. gespiegelte Kopfkantenrundung an Flanke 2
        If gear.KK Then
            profilLinie(part, gear.KK2array(0), gear.KK2array(1), offX, offY)
        ElseIf gear.hasKopfkantenrundung Then
            ReDim spiegel(2)
            For i As Integer = 0 To 2
                spiegel(i) = New Point3D(-gear.KR1array(2 - i).x, gear.KR1array(2 - i).y, 0)
            Next
            profilSpline(part, spiegel, offX, offY)
        End If

        'Schließen außerhalb des Kopfes
        If gear.z > 0 Then
            If gear.KK Then
                mitte = New Point3D(0, gear.d_a * 0.55, 0)
            Else
                mitte = New Point3D(0, tipLinks.y + 0.1 * Math.Abs(tipLinks.y), 0)
            End If
            profilSpline(part, New Point3D() {tipLinks, mitte, tipRechts}, offX, offY)
        Else
            profilLinie(part, tipRechts, tipLinks, offX, offY)
        End If
    End Sub

    ''' <summary>
    ''' A spline through the points (mm), in metres shifted by (offX, offY).
    ''' </summary>
    Private Sub profilSpline(ByRef part As SldWorks.ModelDoc2, ByRef punkte As Point3D(), ByRef offX As Double, ByRef offY As Double)
        Dim splinePoints(punkte.Length * 3 - 1) As Double
        For i As Integer = 0 To punkte.Length - 1
            splinePoints(i * 3) = punkte(i).x / 1000 + offX
            splinePoints(i * 3 + 1) = punkte(i).y / 1000 + offY
            splinePoints(i * 3 + 2) = 0
        Next
        part.CreateSpline(splinePoints)
    End Sub

    Private Sub profilLinie(ByRef part As SldWorks.ModelDoc2, ByRef p1 As Point3D, ByRef p2 As Point3D, ByRef offX As Double, ByRef offY As Double)
        part.SketchManager.CreateLine(p1.x / 1000 + offX, p1.y / 1000 + offY, 0, p2.x / 1000 + offX, p2.y / 1000 + offY, 0)
    End Sub

    ''' <summary>
    ''' The shorter arc around centre from p1 to p2 (all in mm); its direction follows from the turn
    ''' p1 - centre to p2 - centre (1 counter-clockwise, -1 clockwise).
    ''' </summary>
    Private Sub profilBogen(ByRef part As SldWorks.ModelDoc2, ByRef centre As Point3D, ByRef p1 As Point3D, ByRef p2 As Point3D, ByRef offX As Double, ByRef offY As Double)
        Dim richtung As Short = 1
        If (p1.x - centre.x) * (p2.y - centre.y) - (p1.y - centre.y) * (p2.x - centre.x) < 0 Then
            richtung = -1
        End If
        part.SketchManager.CreateArc(centre.x / 1000 + offX, centre.y / 1000 + offY, 0, p1.x / 1000 + offX, p1.y / 1000 + offY, 0, p2.x / 1000 + offX, p2.y / 1000 + offY, 0, richtung)
    End Sub

End Module
