Imports System.Math
Imports SwConst

Partial Module SW

    ''' <summary>
    ''' Builds the serrated joint's shaft (nr 0) or hub (nr 1) from profil (typ 1) as a new part.
    ''' The gap has straight flanks through the gap width e on the reference circle d: the shaft's
    ''' gap widens outwards by flankAngle (the included angle of the hub's teeth), the hub's gap,
    ''' which takes a shaft tooth, widens inwards by flankAngle - 360/z.
    ''' </summary>
    Public Sub swprofil(ByVal typ As Integer, ByVal nr As Integer)
        Dim teil As ClProfil.ClProfilTeil = If(nr = 0, profil.welle, profil.nabe)
        Dim halbwinkel As Double
        Dim yd As Double

        If profil.typ <> typ Then
            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            Exit Sub
        End If
        ' The flank passes the point of the reference circle at half the chord e from the y axis.
        yd = Sqrt((profil.d / 2) ^ 2 - (teil.e / 2) ^ 2)
        If nr = 0 Then
            halbwinkel = profil.flankAngle / 2 * PI / 180
            hsTeilErzeugen(nr, teil.e / 2, yd, Sin(halbwinkel), Cos(halbwinkel))
        Else
            halbwinkel = (profil.flankAngle - 360 / profil.z) / 2 * PI / 180
            hsTeilErzeugen(nr, teil.e / 2, yd, -Sin(halbwinkel), Cos(halbwinkel))
        End If
    End Sub

    ''' <summary>
    ''' Builds the splined joint's shaft (nr 0) or hub (nr 1) from profil (typ 2) as a new part. The
    ''' shaft's gap lies between two splines of width width; the hub's gap is a slot of width
    ''' width with parallel sides.
    ''' </summary>
    Public Sub swprofil2(ByVal typ As Integer, ByVal nr As Integer)
        Dim teil As ClProfil.ClProfilTeil = If(nr = 0, profil.welle, profil.nabe)
        Dim keilwinkel As Double

        If profil.typ <> typ Then
            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            Exit Sub
        End If
        If nr = 0 Then
            ' The flank of the spline to the right of the gap: parallel to that spline's centre
            ' line, half a spline width towards the gap.
            keilwinkel = (90 - 180 / profil.z) * PI / 180
            hsTeilErzeugen(nr, -Sin(keilwinkel) * teil.width / 2, Cos(keilwinkel) * teil.width / 2, Cos(keilwinkel), Sin(keilwinkel))
        Else
            hsTeilErzeugen(nr, teil.width / 2, 0, 0, 1)
        End If
    End Sub

    ''' <summary>
    ''' The point where the flank q + t·v (v a unit vector pointing outwards) meets the circle of
    ''' radius r, the outer one of the two.
    ''' </summary>
    Private Function flankePunkt(ByVal qx As Double, ByVal qy As Double, ByVal vx As Double, ByVal vy As Double, ByVal r As Double) As Double()
        Dim qv As Double = qx * vx + qy * vy
        Dim t As Double = -qv + Sqrt(qv * qv - qx * qx - qy * qy + r * r)
        Return {qx + t * vx, qy + t * vy}
    End Function

    ''' <summary>
    ''' Builds one member of the joint in a new part in the manner of swgear: the blank (the shaft
    ''' on its tip circle, the hub as a ring from its tip circle to dOuter) extruded by b on the
    ''' first plane, one gap cut by b, the cut patterned about the axis of the other two planes
    ''' (z instances, or toothCount + 1 between 2 and z when the option limits it), and
    ''' profil.XML_Data stored on the cut. The gap is symmetric to the sketch's y axis; its right
    ''' flank is the line through (qx, qy) mm along the unit vector (vx, vy), its root an arc on
    ''' the root circle, and it is closed outside the blank.
    ''' </summary>
    Private Sub hsTeilErzeugen(ByVal nr As Integer, ByVal qx As Double, ByVal qy As Double, ByVal vx As Double, ByVal vy As Double)
        Dim teil As ClProfil.ClProfilTeil = If(nr = 0, profil.welle, profil.nabe)
        Dim part As SldWorks.ModelDoc2 = Nothing
        Dim feat As Object
        Dim planeName(2) As String
        Dim i As Integer
        Dim anzahl As Integer
        Dim rOffen As Double
        Dim p1() As Double
        Dim p2() As Double
        Dim myFeature As Object = Nothing
        Dim axis As Object
        Dim default_template As String

        If SWApp Is Nothing Then
            MsgBox(lang.getText("msg_swnotfound"), , msgboxHeadline)
            Exit Sub
        End If

        ' The open end lies half a tooth height beyond the tip circle: outside the shaft, inside
        ' the hub's bore.
        rOffen = teil.da / 2 + If(nr = 0, 1, -1) * Abs(teil.df - teil.da) / 4
        p1 = flankePunkt(qx, qy, vx, vy, teil.df / 2)
        p2 = flankePunkt(qx, qy, vx, vy, rOffen)
        If Double.IsNaN(p1(0) + p1(1) + p2(0) + p2(1)) Or p2(0) <= 0 Then
            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            Exit Sub
        End If

        If useToothCount Then
            anzahl = toothCount + 1
            If anzahl < 2 Then
                anzahl = 2
            ElseIf anzahl > profil.z Then
                anzahl = profil.z
            End If
        Else
            anzahl = profil.z
        End If

        default_template = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
        part = SWApp.NewDocument(default_template, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0)
        If part Is Nothing Then
            MsgBox(lang.getText("err_part") & vbCrLf & lang.getText("err_template") & " " & default_template, , msgboxHeadline)
            Exit Sub
        End If

        getpreftoggle()
        Try
            part.GridOptions(False, 1, False, False, 1, 1, False, False, 1, False)

            ' The first three reference planes after the first feature.
            feat = part.FirstFeature
            i = 0
            Do While Not feat Is Nothing And i < 3
                If feat.GetTypeName = "RefPlane" Then
                    planeName(i) = feat.Name
                    i = i + 1
                End If
                feat = feat.GetNextFeature
            Loop

            part.SketchManager.AddToDB = True

            'Rohling
            part.Extension.SelectByID2(planeName(0), "PLANE", 0, 0, 0, False, 0, Nothing, 0)
            part.SketchManager.InsertSketch(True)
            part.SketchManager.CreateCircleByRadius(0, 0, 0, teil.da / 2000)
            If nr = 1 Then
                part.SketchManager.CreateCircleByRadius(0, 0, 0, teil.dOuter / 2000)
            End If
            part.FeatureManager.FeatureExtrusion2(True, False, True, swEndConditions_e.swEndCondBlind, swEndConditions_e.swEndCondBlind, profil.b / 1000, 0, False, False, False, False, 0, 0, False, False, False, False, True, False, True, swStartConditions_e.swStartSketchPlane, 0, False)
            part.ClearSelection2(True)

            'Lücke
            part.Extension.SelectByID2(planeName(0), "PLANE", 0, 0, 0, False, 0, Nothing, 0)
            part.SketchManager.InsertSketch(True)
            With part.SketchManager
                .CreateLine(p1(0) / 1000, p1(1) / 1000, 0, p2(0) / 1000, p2(1) / 1000, 0)
                If nr = 0 Then
                    ' Closed by the tangents in p2 to the circle through it, so the closing lines
                    ' stay outside the blank; they meet on the y axis.
                    Dim yMitte As Double = rOffen * rOffen / p2(1)
                    .CreateLine(p2(0) / 1000, p2(1) / 1000, 0, 0, yMitte / 1000, 0)
                    .CreateLine(0, yMitte / 1000, 0, -p2(0) / 1000, p2(1) / 1000, 0)
                Else
                    .CreateLine(p2(0) / 1000, p2(1) / 1000, 0, -p2(0) / 1000, p2(1) / 1000, 0)
                End If
                .CreateLine(-p2(0) / 1000, p2(1) / 1000, 0, -p1(0) / 1000, p1(1) / 1000, 0)
                .CreateArc(0, 0, 0, p1(0) / 1000, p1(1) / 1000, 0, -p1(0) / 1000, p1(1) / 1000, 0, 1)
            End With
            part.SketchManager.InsertSketch(True)
            part.FeatureManager.FeatureCut(True, False, False, swEndConditions_e.swEndCondBlind, swEndConditions_e.swEndCondBlind, profil.b / 1000, 0, False, False, False, False, 0, 0, False, False, False, False, False, False, True)
            myFeature = part.SelectionManager.GetSelectedObject6(1, -1)
            part.ClearSelection2(True)

            'Kreismuster
            settgltempaxis(part)
            axis = getaxis(part, planeName(1), planeName(2))
            part.Extension.SelectByID2(myFeature.name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)
            part.Extension.SelectByID2(axis.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)
            part.ActivateSelectedFeature()
            part.FeatureManager.FeatureCircularPattern2(anzahl, 2 * Pi() / profil.z, False, "PatDir", False)
            part.ClearSelection2(True)
            setbacktgltempaxis(part)

            'Berechnungsdaten als Attribut am Feature ablegen
            savedatatoCAD(part, myFeature, profil.XML_Data)

            part.SketchManager.AddToDB = False
            setpreftoggle()
            part.ClearSelection2(True)
            part.ViewZoomtofit2()
        Catch ex As Exception
            MsgBox("Error: " & Err.Description & ", Errornummer: " & Err.Number, , msgboxHeadline)
            part.SketchManager.AddToDB = False
            setpreftoggle()
        End Try
    End Sub

End Module
