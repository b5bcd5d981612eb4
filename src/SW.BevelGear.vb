' Builds a bevel gear solid in a SolidWorks part. It revolves a gear blank from a half cross
' section, then cuts one tooth gap with a blended cut through five profile sketches guided by four
' 3D splines. It patterns that cut around the axis and optionally bores a center hole. All sizes
' come from the shared bevelgear object in millimeters and are divided by 1000, or by 2000 where a
' diameter becomes a radius, because the SolidWorks API works in meters. Preferences are switched
' by getpreftoggle at the start and restored by setpreftoggle at the end or in the error handler,
' and the held COM references are released afterward.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms

Partial Module SW

    ''' <summary>
    ''' Builds the whole gear in a reused or new part document; failures are reported by message box
    ''' rather than returned.
    ''' </summary>
    Sub swbevelgear()
        Dim swModel As SldWorks.ModelDoc2 = Nothing
        Dim swDocE As SldWorks.ModelDocExtension = Nothing
        Dim swSketchMgr As SldWorks.SketchManager = Nothing
        Dim swBodies As Object() = Nothing
        Dim swFeat As Object = Nothing
        Dim swSelMgr As SldWorks.SelectionMgr = Nothing
        Dim refPlanes(2) As SldWorks.RefPlane
        Dim SelData As SldWorks.SelectData = Nothing
        Dim swCallout As SldWorks.Callout = Nothing
        Dim boolStatus As Boolean
        Dim swLine As SldWorks.SketchLine = Nothing
        Dim swFeatMgr As SldWorks.FeatureManager = Nothing
        Dim mark As Integer
        Dim swSketches(4) As SldWorks.Sketch
        Dim punkt As Point3D = Nothing
        Dim i As Short
        Dim flValue As Double
        Dim flValue2 As Double
        Dim flLeftRadius(14) As Double
        Dim flRightRadius(14) As Double
        Dim flLeftTipRadius(14) As Double
        Dim flRightTipRadius(14) As Double
        Dim punkteArray() As Point3D
        Dim swSketchArray(3) As SldWorks.Sketch
        Dim swAxis As Object = Nothing
        Dim sName As String = ""
        Dim sName1 As String = ""
        Dim sName2 As String = ""
        Dim swSelObj As Object = Nothing
        Dim iCount As Integer
        Dim newiCount As Integer
        Dim templateName As String
        Dim sDrehbreite As Double

        ' The notice is shown modally whenever bMessageGE is False and is disposed once closed;
        ' nothing checks the dialog's result, so the build always continues.
        If bMessageGE = False Then
            Dim f As New frmMessageGE
            f.StartPosition = FormStartPosition.CenterParent
            f.setText(lang.getText("msg_keineFertigung"), lang.getText("msg_GearEngineer"))
            f.ShowDialog()
            f.Dispose()
        End If

        Try

            ' iCount is the full tooth count of the chosen member and fixes the angular pitch of
            ' the pattern, so the gaps stay 360°/iCount apart even when fewer are cut.
            If bevelgear.isRitzel = True Then
                iCount = bevelgear.teethCount_ritzel
            Else
                iCount = bevelgear.teethCount_rad
            End If
            ' With useToothCount the pattern gets toothCount + 1 instances, clamped to between 2
            ' and iCount; for example, with iCount 20, toothCount 5 gives 6, toothCount 0 gives 2
            ' and toothCount 30 gives 20.
            If useToothCount Then
                newiCount = toothCount + 1
                If newiCount < 2 Then
                    newiCount = 2
                ElseIf newiCount > iCount Then
                    newiCount = iCount
                End If
            Else
                newiCount = iCount
            End If
            ' sDrehbreite is the axial height at which the outline returns to the axis; the first
            ' and last lines of the profile meet there.
            sDrehbreite = bevelgear.tB - bevelgear.tH

            swModel = swApp.ActiveDoc
            templateName = ""
            ' Neue Datei, falls keine geöffnet ist
            If Not (swModel Is Nothing) Then
                ' An open part is reused only when GetBodies2 returns Nothing, so an empty part is
                ' drawn into. A part that already has bodies, any other document type, or no open
                ' document all lead to a new part from the user's default part template.
                If swModel.GetType = SwConst.swDocumentTypes_e.swDocPART Then

                    swSelMgr = swModel.SelectionManager
                    swBodies = swModel.GetBodies2(SwConst.swBodyType_e.swAllBodies, True)

                    If Not (swBodies Is Nothing) Then
                        templateName = swApp.GetUserPreferenceStringValue(SwConst.swUserPreferenceStringValue_e.swDefaultTemplatePart)

                        swModel = swApp.NewDocument(templateName, 0, 0, 0)
                    End If
                Else
                    templateName = swApp.GetUserPreferenceStringValue(SwConst.swUserPreferenceStringValue_e.swDefaultTemplatePart)
                    swModel = swApp.NewDocument(templateName, 0, 0, 0)
                End If
            Else
                templateName = swApp.GetUserPreferenceStringValue(SwConst.swUserPreferenceStringValue_e.swDefaultTemplatePart)
                swModel = swApp.NewDocument(templateName, 0, 0, 0)
            End If
            ' NewDocument yields Nothing when the template cannot be used, so the template path is
            ' included in the message.
            If swModel Is Nothing Then
                MsgBox(lang.getText("err_part") & vbCrLf & lang.getText("err_template") & " " & templateName, MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
                Exit Sub
            End If

            ' getpreftoggle is paired with setpreftoggle, which both the normal path and the Catch
            ' block call.
            Call getpreftoggle()

            swSketchMgr = swModel.SketchManager
            swDocE = swModel.Extension
            swModel.GridOptions(False, 1, False, False, 1, 1, False, False, 1, False)

            'Bezugsebenen bestimmen

            swFeat = swModel.FirstFeature()

            ' Each of the three loops resumes where the previous one stopped and advances at most
            ' 29 features to the next RefPlane. So sName, sName1 and sName2 are the first three
            ' reference planes after the first feature, in tree order. FirstFeature itself is
            ' never tested, because GetNextFeature runs before the type check. If no plane is
            ' found, the name stays empty.
            i = 1
            boolStatus = False
            Do Until boolStatus Or i >= 30
                If swFeat Is Nothing Then
                Else
                    swFeat = swFeat.GetNextFeature()
                    If Not swFeat Is Nothing Then
                        If swFeat.GetTypeName = "RefPlane" Then
                            boolStatus = True
                            sName = swFeat.name
                            refPlanes(0) = swFeat.GetSpecificFeature2
                        End If
                    End If
                End If
                i = i + 1
            Loop
            ' The second plane found is used later as the sketch plane for the bore.
            i = 1
            boolStatus = False
            Do Until boolStatus Or i >= 30
                If swFeat Is Nothing Then
                Else
                    swFeat = swFeat.GetNextFeature()
                    If Not swFeat Is Nothing Then
                        If swFeat.GetTypeName = "RefPlane" Then
                            boolStatus = True
                            sName1 = swFeat.name
                            refPlanes(1) = swFeat.GetSpecificFeature2
                        End If
                    End If
                End If
                i = i + 1
            Loop
            ' The third plane is passed to getaxis together with the first one to obtain the
            ' pattern axis.
            i = 1
            boolStatus = False
            Do Until boolStatus Or i >= 30
                If swFeat Is Nothing Then
                Else
                    swFeat = swFeat.GetNextFeature()
                    If Not swFeat Is Nothing Then
                        If swFeat.GetTypeName = "RefPlane" Then
                            boolStatus = True
                            sName2 = swFeat.name
                            refPlanes(2) = swFeat.GetSpecificFeature2
                        End If
                    End If
                End If
                i = i + 1
            Loop

            ' Skizze in der oberen Ebene
            swSelMgr = swModel.SelectionManager
            SelData = swSelMgr.CreateSelectData
            ' AddToDB puts sketch entities straight into the database without inference or
            ' snapping, so the chained endpoints keep their computed coordinates.
            swSketchMgr.AddToDB = True

            ' The half cross section lies on the first plane, with x as radius and y along the
            ' gear axis. Each following line starts at the end point of the previous one, so the
            ' segments form one chain.
            swDocE.SelectByID2(sName, "PLANE", 0, 0, 0, False, mark, swCallout, 0)
            swSketchMgr.InsertSketch(True)

            ' Linie von Mitte nach außen
            swLine = swSketchMgr.CreateLine(0#, (sDrehbreite) / 1000.0#, 0, 0#, bevelgear.tB / 1000.0#, 0#)
            ' Without a hub (lR or dR zero) and without a collar (lB zero), the back face runs
            ' straight out at height tB to x = outerTipCone/2 - tE/tan(pitchAngle). For example,
            ' outerTipCone 100, tE 5 and pitchAngle 45° give 50 - 5 = 45 mm.
            If ((bevelgear.lR = 0) Or (bevelgear.dR = 0)) And (bevelgear.lB = 0) Then
                ' Linie Fußkegellinie zu Außen
                flValue = bevelgear.outerTipCone / 2 - bevelgear.tE / Tan(bevelgear.pitchAngle / 180 * Math.PI)
                swLine = swSketchMgr.CreateLine(swLine.GetEndPoint2.x, swLine.GetEndPoint2.y, 0, flValue / 1000, bevelgear.tB / 1000, 0)

            Else
                ' The hub step goes out to radius dR/2 at height tB. When the collar diameter dB
                ' differs from dR, it then drops to tB - tBB + lB, where the collar begins.
                If bevelgear.lR > 0 And bevelgear.dR > 0 Then
                    swLine = swSketchMgr.CreateLine(swLine.GetEndPoint2.x, swLine.GetEndPoint2.y, 0#, bevelgear.dR / 2000, bevelgear.tB / 1000.0#, 0)
                    If bevelgear.dB <> bevelgear.dR Then
                        flValue = bevelgear.tB - bevelgear.tBB + bevelgear.lB
                        swLine = swSketchMgr.CreateLine(swLine.GetEndPoint2.x, swLine.GetEndPoint2.y, 0#, bevelgear.dR / 2000, flValue / 1000.0#, 0)
                    End If
                End If
                ' The collar goes out to radius dB/2 at the height the hub left off, or at tB
                ' without a hub, and then drops to tB - tBB. For example, tB 30, tBB 10 and lB 4
                ' give heights 24 and 20 mm.
                If bevelgear.lB > 0 Then
                    If bevelgear.lR > 0 And bevelgear.dR > 0 Then
                        flValue = bevelgear.tB - bevelgear.tBB + bevelgear.lB
                    Else
                        flValue = bevelgear.tB
                    End If
                    swLine = swSketchMgr.CreateLine(swLine.GetEndPoint2.x, swLine.GetEndPoint2.y, 0#, bevelgear.dB / 2000, flValue / 1000.0#, 0)
                    flValue = bevelgear.tB - bevelgear.tBB
                    swLine = swSketchMgr.CreateLine(swLine.GetEndPoint2.x, swLine.GetEndPoint2.y, 0#, bevelgear.dB / 2000, flValue / 1000.0#, 0)
                End If
            End If
            ' Linie Fußkegellinie zu Außen
            flValue = bevelgear.LA + bevelgear.LW
            ' From the back face the outline runs to the outer tip cone radius at height LA + LW.
            swLine = swSketchMgr.CreateLine(swLine.GetEndPoint2.x, swLine.GetEndPoint2.y, 0#, bevelgear.outerTipCone / 2000, flValue / 1000.0#, 0)

            ' With kopfkürzung the tip is shortened in two steps. First the line goes to a point
            ' offset by bk from radius d_aik/2 along angle delta_aik, with sin giving the radial
            ' part and cos the axial part. Then it goes to d_aik/2 at height LW. Otherwise one
            ' line reaches innerTipCone/2 at LW.
            If bevelgear.kopfkürzung Then
                flValue = bevelgear.d_aik / 2 + Sin(bevelgear.delta_aik / 180 * Math.PI) * bevelgear.bk
                flValue2 = bevelgear.LW + Cos(bevelgear.delta_aik / 180 * Math.PI) * bevelgear.bk
                swLine = swSketchMgr.CreateLine(swLine.GetEndPoint2.x, swLine.GetEndPoint2.y, 0#, flValue / 1000, flValue2 / 1000.0#, 0)
                swLine = swSketchMgr.CreateLine(swLine.GetEndPoint2.x, swLine.GetEndPoint2.y, 0#, bevelgear.d_aik / 2000, bevelgear.LW / 1000.0#, 0)
            Else
                swLine = swSketchMgr.CreateLine(swLine.GetEndPoint2.x, swLine.GetEndPoint2.y, 0#, bevelgear.innerTipCone / 2000, bevelgear.LW / 1000.0#, 0)
            End If
            ' The slanted inner segment is added only when sDrehbreite differs from LW; equal
            ' values would make a zero-length line.
            flValue = sDrehbreite - bevelgear.LW
            If Not flValue = 0 Then
                ' Tan(π/2 - pitchAngle) is the cotangent of the pitch angle, so the inner edge
                ' shifts by the axial difference times cot(pitchAngle). For example, innerTipCone
                ' 40, a difference of 2 mm and 45° give 20 - 2 = 18 mm.
                flValue = bevelgear.innerTipCone / 2 - flValue * Tan(Math.PI / 2 - bevelgear.pitchAngle / 180 * Math.PI)

                swLine = swSketchMgr.CreateLine(swLine.GetEndPoint2.x, swLine.GetEndPoint2.y, 0#, flValue / 1000, sDrehbreite / 1000.0#, 0)

            End If
            ' The last segment returns to (0, sDrehbreite), the start of the first line, which
            ' closes the profile for the revolve.
            swLine = swSketchMgr.CreateLine(swLine.GetEndPoint2.x, swLine.GetEndPoint2.y, 0#, 0, sDrehbreite / 1000.0#, 0)

            'Linie als Drehachse erzeugen
            swLine = swSketchMgr.CreateLine(0, 0, 0, 0, 0.001, 0)
            ' The 1 mm line on the y axis becomes construction geometry, so it serves as the
            ' revolve axis rather than profile. The revolve of 2π then turns the closed profile
            ' into the full blank.
            swLine.ConstructionGeometry = True
            swFeatMgr = swModel.FeatureManager
            swFeatMgr.FeatureRevolve(2 * Allgemeines.Pi(), False, 0, 0, 0, False, False, True) 'Ausgangslage

            swModel.ClearSelection2(True)

            ' profilerzeugenBevelgear creates the five tooth-gap sections by index. The selection
            ' is cleared after each one so it does not carry into the next sketch.
            For iProfil As Integer = 0 To 4
                swSketches(iProfil) = profilerzeugenBevelgear(iProfil, swModel)
                swModel.ClearSelection2(True)
            Next iProfil
            ' For each profile index, the last point of four point arrays is converted to meters
            ' and stored at offset iPunkt*3. Each 15-element array thus holds five x, y, z triples
            ' in profile order; for example, index 2 fills slots 6 to 8.
            For iPunkt As Integer = 0 To 4
                punkteArray = bevelgear.kopfabrundungLeftPunkteArray(iPunkt)
                punkt = punkteArray(punkteArray.Length - 1)
                flLeftRadius(iPunkt * 3) = punkt.x / 1000
                flLeftRadius((iPunkt * 3) + 1) = punkt.y / 1000
                flLeftRadius((iPunkt * 3) + 2) = punkt.z / 1000
                punkteArray = bevelgear.hauptschneideLeftPunkteArray(iPunkt)
                punkt = punkteArray(punkteArray.Length - 1)
                flLeftTipRadius(iPunkt * 3) = punkt.x / 1000
                flLeftTipRadius((iPunkt * 3) + 1) = punkt.y / 1000
                flLeftTipRadius((iPunkt * 3) + 2) = punkt.z / 1000
                punkteArray = bevelgear.hauptschneideRightPunkteArray(iPunkt)
                punkt = punkteArray(punkteArray.Length - 1)
                flRightTipRadius(iPunkt * 3) = punkt.x / 1000
                flRightTipRadius((iPunkt * 3) + 1) = punkt.y / 1000
                flRightTipRadius((iPunkt * 3) + 2) = punkt.z / 1000
                punkteArray = bevelgear.kopfabrundungRightPunkteArray(iPunkt)
                punkt = punkteArray(punkteArray.Length - 1)
                flRightRadius(iPunkt * 3) = punkt.x / 1000
                flRightRadius((iPunkt * 3) + 1) = punkt.y / 1000
                flRightRadius((iPunkt * 3) + 2) = punkt.z / 1000
            Next iPunkt
            ' Each Insert3DSketch(True) toggles a 3D sketch open or closed, so every guide spline
            ' gets its own named sketch. ActiveSketch is read while that sketch is open.
            swSketchMgr.Insert3DSketch(True)
            swSketchMgr.CreateSpline2(flLeftRadius, False)
            swSketchArray(0) = swSketchMgr.ActiveSketch
            swSketchMgr.Insert3DSketch(True)
            swModel.ClearSelection2(True)
            swSketchMgr.Insert3DSketch(True)
            swSketchArray(1) = swSketchMgr.ActiveSketch
            swSketchMgr.CreateSpline2(flLeftTipRadius, False)
            swSketchMgr.Insert3DSketch(True)
            swModel.ClearSelection2(True)
            swSketchMgr.Insert3DSketch(True)
            swSketchArray(2) = swSketchMgr.ActiveSketch
            swSketchMgr.CreateSpline2(flRightTipRadius, False)
            swSketchMgr.Insert3DSketch(True)
            swModel.ClearSelection2(True)
            swSketchMgr.Insert3DSketch(True)
            swSketchArray(3) = swSketchMgr.ActiveSketch
            swSketchMgr.CreateSpline2(flRightRadius, False)
            swSketchMgr.Insert3DSketch(True)
            swModel.ClearSelection2(True)

            'Ansichtsfläche erzeugen
            swDocE.SelectByID2(swSketches(0).Name, "SKETCH", 0#, 0#, 0#, False, 1, swCallout, 0)
            ' Sections are selected with mark 1 and the four guide splines with mark 2;
            ' InsertCutBlend uses these marks to tell profiles from guides. The first selection
            ' uses Append False to start a fresh set.
            For iSketch As Integer = 1 To 4
                swDocE.SelectByID2(swSketches(iSketch).Name, "SKETCH", 0#, 0#, 0#, True, 1, swCallout, 0)
            Next iSketch
            swDocE.SelectByID2(swSketchArray(0).Name, "SKETCH", 0#, 0#, 0#, True, 2, Nothing, 0)
            swDocE.SelectByID2(swSketchArray(1).Name, "SKETCH", 0#, 0#, 0#, True, 2, Nothing, 0)
            swDocE.SelectByID2(swSketchArray(2).Name, "SKETCH", 0#, 0#, 0#, True, 2, Nothing, 0)
            swDocE.SelectByID2(swSketchArray(3).Name, "SKETCH", 0#, 0#, 0#, True, 2, Nothing, 0)
            'hier Schnittkante erzeugen mit ausgewählten Skizzen
            swFeatMgr.InsertCutBlend(False, True, False, 1, 0, 0, False, 0, 0, 0, True, True)

            swSelMgr = swModel.SelectionManager
            ' The first selected object after the blend cut is kept as the feature to pattern and
            ' is later handed to savedatatoCAD.
            swSelObj = swSelMgr.GetSelectedObject6(1, -1)
            ' settgltempaxis is undone by setbacktgltempaxis after the pattern and bore are
            ' finished.
            Call settgltempaxis(swModel)

            'Temporäre Achse Auswählen
            swAxis = getaxis(swModel, sName, sName2)

            ' The cut is selected with mark 4 and the axis with mark 1 for the circular pattern.
            ' The pattern places newiCount instances 2π/iCount apart; for example, iCount 20 and
            ' newiCount 6 give six gaps 18° apart.
            swModel.Extension.SelectByID2(swSelObj.name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)
            swModel.Extension.SelectByID2(swAxis.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)

            swModel.ActivateSelectedFeature()
            'Kreismuster erzeugen
            swFeatMgr.FeatureCircularPattern2(newiCount, 2 * Allgemeines.Pi() / (iCount), False, "PatDir", False)

            swModel.ClearSelection2(True)

            'Temporäre Achse muss für Kreismuster sichtbar gewesen sein sonst nicht alle Zähne erzeugt!!
            swModel.Extension.SelectByID2(swAxis.name, "AXIS", 0, 0, 0, False, 0, Nothing, 0)
            'Temporäre Achse ausblenden
            swModel.EditSuppress2()

            swModel.ClearSelection2(True)
            ' The bore is a circle of radius bohrungsdurchmesser/2000 at the origin on the second
            ' plane, cut through all. A diameter of zero or less leaves the hub solid.
            If bevelgear.bohrungsdurchmesser > 0 Then
                swDocE.SelectByID2(sName1, "PLANE", 0, 0, 0, False, mark, swCallout, 0)
                swModel.SketchManager.InsertSketch(True)
                swModel.SketchManager.CreateCircleByRadius(0, 0, 0, bevelgear.bohrungsdurchmesser / 2000)
                swFeatMgr.FeatureCut3(True, False, True, SwConst.swEndConditions_e.swEndCondThroughAll, SwConst.swEndConditions_e.swEndCondBlind, 0, 0, False, False, False, False, 0, 0, False, False, False, False, False, True, True, False, False, False, SwConst.swStartConditions_e.swStartSketchPlane, 0, False)
            End If
            swModel.ClearSelection2(True)
            Call setbacktgltempaxis(swModel)
            swModel.ClearSelection2(True)

            swModel.ShowNamedView2("*Isometrisch", SwConst.swStandardViews_e.swIsometricView)
            swModel.ViewZoomtofit2()
            swModel.SketchManager.AddToDB = False
            ' bevelgear.XML_Data is passed to savedatatoCAD together with the model and the
            ' patterned cut feature.
            Call savedatatoCAD(swModel, swSelObj, bevelgear.XML_Data)
            Call setpreftoggle()
            swModel.ClearSelection2(True)

        Catch ex As Exception
            ' Any exception stops the build at that step and is reported through Err. AddToDB and
            ' the preferences are still reset here.
            MsgBox("Error: " & Err.Description & ", Errornummer: " & Err.Number, MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
            swModel.SketchManager.AddToDB = False
            Call setpreftoggle()
        End Try
        ' Zuweisungen aufheben

        If Not swModel Is Nothing Then
            ' The release block runs after both success and a caught error. Each reference is
            ' released only if it is a COM object, and the variable is then set to Nothing.
            If IsComObject(swModel) Then ReleaseComObject(swModel)
            swModel = Nothing
        End If
        If Not swSketchMgr Is Nothing Then
            If IsComObject(swSketchMgr) Then ReleaseComObject(swSketchMgr)
            swSketchMgr = Nothing
        End If
        If Not swDocE Is Nothing Then
            If IsComObject(swDocE) Then ReleaseComObject(swDocE)
            swDocE = Nothing
        End If
        If Not swFeat Is Nothing Then
            If IsComObject(swFeat) Then ReleaseComObject(swFeat)
            swFeat = Nothing
        End If
        If Not swSelMgr Is Nothing Then
            If IsComObject(swSelMgr) Then ReleaseComObject(swSelMgr)
            swSelMgr = Nothing
        End If
        If Not SelData Is Nothing Then
            If IsComObject(SelData) Then ReleaseComObject(SelData)
            SelData = Nothing
        End If
        If Not swCallout Is Nothing Then
            If IsComObject(swCallout) Then ReleaseComObject(swCallout)
            swCallout = Nothing
        End If
        If Not swLine Is Nothing Then
            If IsComObject(swLine) Then ReleaseComObject(swLine)
            swLine = Nothing
        End If
        ' The refPlanes entries hold the objects from GetSpecificFeature2 and are released one by
        ' one.
        If Not refPlanes Is Nothing Then
            For iPlane As Integer = 0 To refPlanes.Length - 1
                If Not refPlanes(iPlane) Is Nothing Then
                    If IsComObject(refPlanes(iPlane)) Then ReleaseComObject(refPlanes(iPlane))
                    refPlanes(iPlane) = Nothing
                End If
            Next iPlane
        End If

    End Sub

End Module
