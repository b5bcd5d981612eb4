' Builds a gear rack as a part in the running SolidWorks session. It reuses the active part or
' opens a new one from the default part template, then finds the first three reference planes in
' the feature tree. It extrudes a round or rectangular bar and cuts one tooth gap from the profile
' drawn by profilerzeugen. The gap is cut straight when gear.beta is 0, otherwise as a swept cut
' along an inclined line. The resulting cut feature(s), held in bodyset, are patterned linearly
' along the axis from getaxis, and the gear data is stored with savedatatoCAD.
' getpreftoggle/setpreftoggle and settgltempaxis/setbacktgltempaxis are called in pairs around the
' work, and every COM reference held is released after the Try block.
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

Imports SldWorks
Imports SwConst
Partial Module SW

#Region "Zahnstange (SW)"

    ''' <summary>
    ''' Reads its inputs from shared state: SWApp, gear, useToothCount, toothCount and sldwversion.
    ''' All lengths in gear are in millimetres and are divided by 1000 (or by 2000 for half values)
    ''' because the API works in metres.
    ''' </summary>
    Public Sub swGearRack()
        Dim completefeature As Object = Nothing
        Dim myModel As SldWorks.ModelDoc2 = Nothing
        Dim mySketchMgr As SldWorks.SketchManager = Nothing
        Dim myModExt As SldWorks.ModelDocExtension = Nothing
        Dim myBoolstatus As Boolean
        Dim mySelMgr As Object = Nothing
        Dim bodies() As Object = Nothing
        Dim refPlane(2) As SldWorks.RefPlane
        Dim selDat As SldWorks.SelectData = Nothing
        Dim mark As Integer
        Dim myCallout As SldWorks.Callout = Nothing
        Dim myRefplane As Object = Nothing
        Dim stegsketch As Object = Nothing
        Dim name As String = ""
        Dim name2 As String = ""
        Dim name3 As String = ""
        Dim bodyset(1) As Object
        Dim axis As Object = Nothing
        Dim inithelicalsketch As Object = Nothing
        Dim axisOrder(2) As Integer
        Dim partfaktor As Double
        Dim ix As Integer, iCntr As Integer

        If Not SWApp Is Nothing Then
            SWApp.Visible = True
        Else
            VB.MsgBox(lang.getText("msg_swnotfound"), vbOKOnly, msgboxHeadline)
            Exit Sub
        End If

        Try
            ' iCntr is the instance count for the final linear pattern and is one more than the
            ' requested tooth count. It is clamped to 2..|z|+1; for example toothCount 0 gives 2,
            ' and toothCount 50 with gear.z = -20 gives 21.
            If useToothCount Then
                iCntr = toothCount + 1
                If iCntr < 2 Then iCntr = 2 Else If iCntr > (Math.Abs(gear.z) + 1) Then iCntr = (Math.Abs(gear.z) + 1)
            Else
                iCntr = (Math.Abs(gear.z) + 1)
            End If
            Dim offX As Double = 0
            ' Tooth length in metres from the absolute centre distance plus the rack offset; for
            ' example a = 40 and a_GearRack = 10 give 0.05.
            Dim laengezahn As Double = (Math.Abs(gear.a) + gear.a_GearRack) / 1000


            myModel = SWApp.ActiveDoc
            Dim voreinstellungen As String = ""

            ' An active part is reused only when GetBodies2 returns Nothing, i.e. it has no
            ' bodies. A part with bodies, a non-part document or no document all lead to a new
            ' document from the default part template.
            If Not myModel Is Nothing Then
                If myModel.GetType = swDocumentTypes_e.swDocPART Then
                    mySelMgr = myModel.SelectionManager()
                    bodies = CObj(myModel).GetBodies2(swBodyType_e.swAllBodies, True)
                    If Not (bodies Is Nothing) Then
                        voreinstellungen = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                        myModel = SWApp.NewDocument(voreinstellungen, 0, 0, 0)
                    End If
                Else
                    voreinstellungen = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                    myModel = SWApp.NewDocument(voreinstellungen, 0, 0, 0)
                End If
            Else
                voreinstellungen = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                myModel = SWApp.NewDocument(voreinstellungen, 0, 0, 0)
            End If

            ' NewDocument returns Nothing when the part cannot be created, so the message includes
            ' the template path that was tried. This exit skips the COM release at the end of the
            ' method.
            If myModel Is Nothing Then
                VB.MsgBox(lang.getText("err_part") & vbCrLf & lang.getText("err_template") & " " & voreinstellungen, vbOKOnly, msgboxHeadline)
                Exit Sub
            End If
            getpreftoggle()
            mySketchMgr = myModel.SketchManager
            myModExt = myModel.Extension
            myModel.GridOptions(False, 1, False, False, 1, 1, False, False, 1, False)

            'hole Ebenen 
            completefeature = myModel.FirstFeature()

            ' Each of the three loops walks forward from where the previous one stopped, so name,
            ' name2 and name3 receive the first, second and third RefPlane in tree order. Each
            ' loop takes at most 29 steps; if no plane is found, its name stays empty.
            Dim i As Short = 1
            Dim bok As Boolean = False

            While Not bok And i < 30
                If Not completefeature Is Nothing Then completefeature = completefeature.GetNextFeature()
                If Not completefeature Is Nothing Then
                    If completefeature.GetTypeName() = "RefPlane" Then
                        bok = True
                        name = completefeature.name
                        refPlane(0) = completefeature.GetSpecificFeature2

                    End If
                End If
                i += 1
            End While

            i = 1
            bok = False
            While Not bok And i < 30
                If Not completefeature Is Nothing Then completefeature = completefeature.GetNextFeature()
                If Not completefeature Is Nothing Then
                    If completefeature.GetTypeName() = "RefPlane" Then
                        bok = True
                        name2 = completefeature.name
                        refPlane(1) = completefeature.GetSpecificFeature2

                    End If
                End If
                i += 1
            End While


            i = 1
            bok = False
            While Not bok And i < 30
                If Not completefeature Is Nothing Then completefeature = completefeature.GetNextFeature()
                If Not completefeature Is Nothing Then
                    If completefeature.GetTypeName() = "RefPlane" Then
                        bok = True
                        name3 = completefeature.name
                        refPlane(2) = completefeature.GetSpecificFeature2

                    End If
                End If
                i += 1
            End While

            mySelMgr = myModel.SelectionManager
            selDat = mySelMgr.CreateSelectData
            ' AddToDB = True adds sketch entities directly, without snapping or inference. It is
            ' set back to False at the end and in the Catch block.
            mySketchMgr.AddToDB = True

            ' Round bar: a circle of radius d_a_Zahnstange/2 is drawn on the third plane and
            ' extruded by laengeZahnstange. Rectangular bar: a rectangle of height d_a_Zahnstange
            ' and length laengeZahnstange is drawn on the first plane and extruded by face width
            ' b.
            If gear.radiusOrHoehe Then

                myBoolstatus = myModExt.SelectByID2(name3, "PLANE", 0, 0, 0, False, mark, myCallout, 0)
                mySketchMgr.InsertSketch(True)
                mySketchMgr.CreateCircleByRadius(0, 0, 0, (gear.d_a_Zahnstange / 2000))

                myModel.FeatureManager.FeatureExtrusion2(True, False, False, swEndConditions_e.swEndCondBlind, swEndConditions_e.swEndCondBlind, (gear.laengeZahnstange / 1000), 0, False, _
                                    False, False, False, 0, 0, False, _
                                    False, False, False, True, False, True, swStartConditions_e.swStartSketchPlane, 0, False)

            Else

                myBoolstatus = myModExt.SelectByID2(name, "PLANE", 0, 0, 0, False, mark, myCallout, 0)
                mySketchMgr.InsertSketch(True)
                ' The four lines close a rectangle with corners (0,0) and (laengeZahnstange,
                ' d_a_Zahnstange); for example 100 mm by 30 mm becomes 0.1 by 0.03.
                mySketchMgr.CreateLine(0, 0, 0, 0, (gear.d_a_Zahnstange / 1000), 0)
                mySketchMgr.CreateLine(0, (gear.d_a_Zahnstange / 1000), 0, (gear.laengeZahnstange / 1000), (gear.d_a_Zahnstange / 1000), 0)
                mySketchMgr.CreateLine((gear.laengeZahnstange / 1000), (gear.d_a_Zahnstange / 1000), 0, (gear.laengeZahnstange / 1000), 0, 0)
                mySketchMgr.CreateLine((gear.laengeZahnstange / 1000), 0, 0, 0, 0, 0)

                myModel.FeatureManager.FeatureExtrusion2(True, False, True, swEndConditions_e.swEndCondBlind, swEndConditions_e.swEndCondBlind, (gear.b / 1000), 0, False, _
                                    False, False, False, 0, 0, False, _
                                    False, False, False, True, False, True, swStartConditions_e.swStartSketchPlane, 0, False)

            End If 'end of radiusOrHoehe
            mySelMgr = myModel.SelectionManager
            myModel.ClearSelection2(True)


            ' The tooth profile sketch is always opened on the first plane, whichever bar shape
            ' was extruded.
            myBoolstatus = myModExt.SelectByID2(name, "PLANE", 0, 0, 0, False, mark, myCallout, 0)
            

            mySketchMgr.InsertSketch(True)

            ' The circle of the round bar is centred on the sketch origin, so the tooth length is
            ' shortened by the bar radius. For example 0.05 minus 20/2000 gives 0.04.
            If gear.radiusOrHoehe Then
                laengezahn -= (gear.d_a_Zahnstange / 2000)
            End If

            Dim orient As Boolean = False

            ' profilerzeugen draws into the sketch opened above; that sketch is still active
            ' afterwards, so GetActiveSketch2 returns it as the profile.
            profilerzeugen(myModel, axisOrder, partfaktor, orient, offX, laengezahn)

            inithelicalsketch = myModel.GetActiveSketch2

            ' Straight teeth use an extruded cut. For the round bar it runs d_a_Zahnstange/2 in
            ' both directions, spanning the whole diameter; for the rectangular bar it runs one
            ' direction at depth b.
            If gear.beta = 0 Then

                ' Als schnitt Radfeature "Zahn" herstellen und vormerken

                If gear.radiusOrHoehe Then
                    myModel.FeatureManager.FeatureCut3(False, False, False, swEndConditions_e.swEndCondBlind, swEndConditions_e.swEndCondBlind, (gear.d_a_Zahnstange / 2000), (gear.d_a_Zahnstange / 2000), False, _
                                     False, False, False, 0, 0, False, _
                                     False, False, False, False, False, True, False, True, True, swStartConditions_e.swStartSketchPlane, 0, False)
                Else
                    myModel.FeatureManager.FeatureCut3(True, False, False, swEndConditions_e.swEndCondBlind, swEndConditions_e.swEndCondBlind, (gear.b / 1000), 0, False, _
                                     False, False, False, 0, 0, False, _
                                     False, False, False, False, False, True, False, True, True, swStartConditions_e.swStartSketchPlane, 0, False)
                End If
                mySelMgr = myModel.SelectionManager
                ' The first selected object is taken as the new cut feature and becomes the seed
                ' of the linear pattern.
                bodyset(0) = mySelMgr.GetSelectedObject6(1, -1)
                myModel.ClearSelection2(True)
            Else

                'mycutseries berechnen und vormerken

                mySketchMgr.InsertSketch(True)
                ' The InsertSketch call just before this closes the profile sketch. The second
                ' plane is then selected as the reference for a new plane offset by l0.
                myBoolstatus = myModExt.SelectByID2(name2, "PLANE", 0, 0, 0, False, mark, myCallout, 0)
                Dim l0 As Double

                If gear.radiusOrHoehe Then
                    ' The offset is the bar's top (radius for the round bar, full height for the
                    ' rectangular one) minus half of |d - d_a|. For example d_a_Zahnstange 20, d
                    ' 50 and d_a 54 give 0.01 - 0.002 = 0.008 for the round bar and 0.02 - 0.002 =
                    ' 0.018 for the rectangular one.
                    l0 = (((gear.d_a_Zahnstange) / 2000) - (Math.Abs(gear.d - gear.d_a)) / 2000)
                Else
                    l0 = (((gear.d_a_Zahnstange) / 1000) - (Math.Abs(gear.d - gear.d_a)) / 2000)
                End If
                myRefplane = myModel.FeatureManager.InsertRefPlane(swRefPlaneReferenceConstraint_e.swRefPlaneReferenceConstraint_Distance, l0, 0, 0, 0, 0)

                myBoolstatus = myModExt.SelectByID2(myRefplane.name, "PLANE", 0, 0, 0, False, mark, myCallout, 0)
                mySketchMgr.InsertSketch(True)


                ' The sweep path is 1.5% longer than face width b, and its sideways run follows
                ' from the helix angle. For example b = 20 and beta = 20° give m1 = 0.0203 and l1
                ' ≈ 0.0074; schraegungsrichtung False mirrors the run.
                Dim m1 As Double = (gear.b / 1000) * 1.015
                Dim l1 As Double = Math.Tan(gear.beta / 180 * Math.PI) * m1
                If Not gear.schraegungsrichtung Then l1 = -1 * l1

                ' Val reads only a leading number, so a non-numeric sldwversion gives 0 and also
                ' takes this branch. Here both path components are negated.
                If Val(sldwversion) < 20 Then
                    l1 = -1 * l1
                    m1 = -1 * m1
                End If

                ' For the round bar with version 25 or later, the path runs symmetrically through
                ' the origin and one sweep covers the full width. Every other case draws only the
                ' half from the origin to (l1, m1).
                If gear.radiusOrHoehe And Val(sldwversion) >= 25 Then
                    myModel.SketchManager.CreateLine(-l1, -(m1), 0, l1, m1, 0)
                Else
                    myModel.SketchManager.CreateLine(0, 0, 0, l1, m1, 0)
                End If

                stegsketch = myModel.GetActiveSketch2

                mySketchMgr.InsertSketch(True)
                myModel.ClearSelection2(True)
                ' Mark 1 tags the profile sketch and mark 2 the path sketch; the swept cut tells
                ' the two selections apart by these marks. The second selection appends to the
                ' first.
                myBoolstatus = myModExt.SelectByID2(inithelicalsketch.name, "SKETCH", 0, 0, 0, False, 1, myCallout, 0)

                myBoolstatus = myModExt.SelectByID2(stegsketch.name, "SKETCH", 0, 0, 0, True, 2, myCallout, 0)

                mySelMgr = myModel.SelectionManager
                If gear.radiusOrHoehe And Val(sldwversion) >= 25 Then
                    ' Late binding through CObj is needed here because InsertCutSwept5 is reached
                    ' on the untyped object.
                    CObj(myModel.FeatureManager).InsertCutSwept5(0, 1, swTwistControlType_e.swTwistControlKeepNormalConstant, False, False, swTangencyType_e.swTangencyNone, swTangencyType_e.swTangencyNone, False, 0, 0, 0, 0, False, True, 0, True, False, False, False, False, 0, 1)
                Else
                    myModel.FeatureManager.InsertCutSwept3(False, True, 1, False, False, 0, 0, False, 0, 0, 0, 0, False, True, 0, True)
                End If
                bodyset(0) = mySelMgr.GetSelectedObject6(1, -1)
                myModel.ClearSelection2(True)

                ' For the round bar before version 25, a second sweep cuts the other half along
                ' the line from (-l1, -m1) to the origin. Its feature is kept in bodyset(1) so the
                ' pattern includes both halves.
                If gear.radiusOrHoehe And Val(sldwversion) < 25 Then
                    myBoolstatus = myModExt.SelectByID2(myRefplane.name, "PLANE", 0, 0, 0, False, mark, myCallout, 0)
                    mySketchMgr.InsertSketch(True)
                    myModel.SketchManager.CreateLine(-l1, -(m1), 0, 0, 0, 0)
                    stegsketch = myModel.GetActiveSketch2
                    mySketchMgr.InsertSketch(True)
                    myModel.ClearSelection2(True)
                    myBoolstatus = myModExt.SelectByID2(inithelicalsketch.name, "SKETCH", 0, 0, 0, False, 1, myCallout, 0)

                    myBoolstatus = myModExt.SelectByID2(stegsketch.name, "SKETCH", 0, 0, 0, True, 2, myCallout, 0)

                    mySelMgr = myModel.SelectionManager
                    myModel.FeatureManager.InsertCutSwept3(False, True, 1, False, False, 0, 0, False, 0, 0, 0, 0, False, True, 0, True)
                    bodyset(1) = mySelMgr.GetSelectedObject6(1, -1)
                    myModel.ClearSelection2(True)
                End If

                ' The helper plane is reselected and hidden with BlankRefGeom once the cuts that
                ' reference it are done.
                myBoolstatus = myModExt.SelectByID2(myRefplane.name, "PLANE", 0, 0, 0, False, mark, myCallout, 0)
                myModel.BlankRefGeom()

            End If

            settgltempaxis(myModel)

            ' The pattern direction comes from getaxis, built from the first two plane names. The
            ' cut features are selected with mark 4 as seeds and the axis with mark 1 as
            ' direction; bodyset(1) is added only when the second half-sweep was made.
            axis = getaxis(myModel, name, name2)
            myModel.ClearSelection2(True)
            myModExt.SelectByID2(bodyset(0).name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)
            If Not (bodyset(1) Is Nothing) Then
                myModExt.SelectByID2(bodyset(1).name, "BODYFEATURE", 0, 0, 0, True, 4, Nothing, 0)
            End If
            myModExt.SelectByID2(axis.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)
            ' iCntr instances are spaced at the transverse pitch; for example stirnteilung 6.283
            ' mm gives 0.006283 m, and gear.z = 20 without a tooth count gives 21 instances.
            myModel.FeatureManager.FeatureLinearPattern2(iCntr, (gear.stirnteilung / 1000), 0, 0.0#, False, False, "NULL", _
                                    "NULL", False)

            myModel.SketchManager.AddToDB = False

            myModel.ClearSelection2(True)

            setbacktgltempaxis(myModel)
            myModel.ClearSelection2(True)
            ' The named view string is the German isometric view name, and the enum value selects
            ' the standard isometric view.
            myModel.ShowNamedView2("*Isometrisch", swStandardViews_e.swIsometricView)
            myModel.ViewZoomtofit2()

            myModel.SketchManager.AddToDB = False

            ' The gear data is stored with the first cut feature, so that cut feature must already
            ' exist at this point.
            savedatatoCAD(myModel, bodyset(0), gear.XML_Data)

            setpreftoggle()
            myModel.ClearSelection2(True)

        Catch ex As Exception
            ' Error number and text come from the VB Err object. The sketch mode and the
            ' preference state are restored as on the normal path.
            VB.MsgBox("Error: " & Err.Description & ", Errornummer: " & Err.Number, vbOKOnly, msgboxHeadline)
            myModel.SketchManager.AddToDB = False
            setpreftoggle()

        End Try

        ' Each held reference is released only if it is a COM object and is then set to Nothing.
        ' This runs after both the normal and the exception path of the Try block.
        If Not myModel Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(myModel) Then Runtime.InteropServices.Marshal.ReleaseComObject(myModel)
            myModel = Nothing
        End If
        If Not mySelMgr Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(mySelMgr) Then Runtime.InteropServices.Marshal.ReleaseComObject(mySelMgr)
            mySelMgr = Nothing
        End If
        If Not mySketchMgr Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(mySketchMgr) Then Runtime.InteropServices.Marshal.ReleaseComObject(mySketchMgr)
            mySketchMgr = Nothing
        End If
        If Not myModExt Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(myModExt) Then Runtime.InteropServices.Marshal.ReleaseComObject(myModExt)
            myModExt = Nothing
        End If
        If Not completefeature Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(completefeature) Then Runtime.InteropServices.Marshal.ReleaseComObject(completefeature)
            completefeature = Nothing
        End If
        If Not selDat Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(selDat) Then Runtime.InteropServices.Marshal.ReleaseComObject(selDat)
            selDat = Nothing
        End If

        If Not myRefplane Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(myRefplane) Then Runtime.InteropServices.Marshal.ReleaseComObject(myRefplane)
            myRefplane = Nothing
        End If
        If Not inithelicalsketch Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(inithelicalsketch) Then Runtime.InteropServices.Marshal.ReleaseComObject(inithelicalsketch)
            inithelicalsketch = Nothing
        End If
        If Not axis Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(axis) Then Runtime.InteropServices.Marshal.ReleaseComObject(axis)
            axis = Nothing
        End If
        If Not stegsketch Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(stegsketch) Then Runtime.InteropServices.Marshal.ReleaseComObject(stegsketch)
            stegsketch = Nothing
        End If
        If Not myCallout Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(myCallout) Then Runtime.InteropServices.Marshal.ReleaseComObject(myCallout)
            myCallout = Nothing
        End If


        ' bodies holds elements only when the active part already had bodies, and each element is
        ' released separately.
        If Not (bodies Is Nothing) Then
            For ix = 0 To bodies.Length - 1
                If Not (bodies(ix) Is Nothing) Then
                    If Runtime.InteropServices.Marshal.IsComObject(bodies(ix)) Then Runtime.InteropServices.Marshal.ReleaseComObject(bodies(ix))
                    bodies(ix) = Nothing
                End If
            Next
        End If


        ' The refPlane and bodyset arrays are released element by element; empty slots are
        ' skipped.
        If Not (refPlane Is Nothing) Then
            For ix = 0 To refPlane.Length - 1
                If Not (refPlane(ix) Is Nothing) Then
                    If Runtime.InteropServices.Marshal.IsComObject(refPlane(ix)) Then Runtime.InteropServices.Marshal.ReleaseComObject(refPlane(ix))
                    refPlane(ix) = Nothing
                End If
            Next
        End If

        If Not (bodyset Is Nothing) Then
            For ix = 0 To bodyset.Length - 1
                If Not (bodyset(ix) Is Nothing) Then
                    If Runtime.InteropServices.Marshal.IsComObject(bodyset(ix)) Then Runtime.InteropServices.Marshal.ReleaseComObject(bodyset(ix))
                    bodyset(ix) = Nothing
                End If
            Next
        End If

    End Sub

#End Region

End Module
