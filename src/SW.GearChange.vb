' Regenerates an existing gear cut in a SolidWorks part from the module-level gear data.
' swgearChange finds the sketch inside the cut sweep, empties it and calls profilerzeugen while
' that sketch is open. It then walks every feature's display dimensions and writes new values into
' those with known eA_ names. Afterwards it either removes bore features when the inside diameter
' is invalid or cuts a new bore when none exists, updates the helix path for helical gears, and
' rebuilds. Sketch edits run with AddToDB on until just before the rebuild, and the COM references
' left in the locals are released at the end.
Imports SldWorks
Partial Module SW

    ''' <summary>
    ''' cutSweep must own a sketch sub-feature, because skt stays Nothing otherwise and the segment
    ''' loop dereferences it.
    ''' </summary>
    Public Sub swgearChange(ByRef part As ModelDoc2, ByRef cutSweep As Feature)

        Dim feat As Feature = Nothing
        Dim seg As SketchSegment
        Dim selmgr As Object = Nothing
        Dim nType As Integer
        Dim selData As SelectData = Nothing
        Dim pathFeat As Feature
        Dim modExt As ModelDocExtension = Nothing
        Dim subFeat As Feature = Nothing
        Dim skt As Sketch = Nothing
        Dim skSeg() As Object
        Dim dispDim As DisplayDimension = Nothing
        Dim dimen As Dimension = Nothing
        Dim helixData As HelixFeatureData = Nothing
        Dim swCallout As Callout = Nothing
        Dim boreDim As Object = Nothing
        Dim int_color(2) As Integer
        Dim count As Integer
        Dim i As Short
        Dim z_usedValue As Integer        'Erzeugte Zaehnezahl Z
        Dim SchleifeBeendet As Boolean
        Dim namePlane As String = ""
        Dim bereitsFehlermeldung As Boolean
        Dim kontrolleINNEN As Boolean

        ' The notice appears only while bMessageGE is False and the gear has width modifications;
        ' it is modal, so the regeneration waits until it is closed.
        If Not bMessageGE And gear.hasWidthModifications Then
            Dim frmMessageGE As New frmMessageGE
            frmMessageGE.StartPosition = FormStartPosition.CenterParent
            frmMessageGE.setText(lang.getText("msg_modifikation"), lang.getText("msg_GearEngineerGP"))
            frmMessageGE.ShowDialog()
            frmMessageGE.Dispose()
        End If
        ' AddToDB is on for every sketch edit below and is switched off again only just before the
        ' rebuild, so both settings must stay paired.
        part.SketchManager.AddToDB = True

        ' The tooth count is toothCount+1, clamped to the range 2 to |z|: toothCount 0 gives 1,
        ' raised to 2; toothCount 50 with z=-30 gives 51, cut to 30.
        If useToothCount Then
            z_usedValue = toothCount + 1
            If z_usedValue < 2 Then
                z_usedValue = 2
            ElseIf z_usedValue > Math.Abs(gear.z) Then
                z_usedValue = Math.Abs(gear.z)
            End If
        Else
            z_usedValue = Math.Abs(gear.z)
        End If

        bereitsFehlermeldung = False
        kontrolleINNEN = False
        ' feat is taken before any edits and is walked by the dimension loop further down.
        feat = part.FirstFeature

        selmgr = part.SelectionManager
        selData = selmgr.CreateSelectData
        modExt = part.Extension
        subFeat = cutSweep.GetFirstSubFeature
        ' Each sub-feature is selected on its own so GetSelectedObjectType3 reports its type; the
        ' first sketch found is opened for editing and the search stops.
        While Not subFeat Is Nothing
            part.ClearSelection2(True)
            subFeat.Select2(True, 1)
            nType = selmgr.GetSelectedObjectType3(1, -1)
            If nType = SwConst.swSelectType_e.swSelSKETCHES Then
                part.EditSketch()
                skt = part.GetActiveSketch2
                Exit While
            End If
            subFeat = subFeat.GetNextSubFeature
        End While

        skSeg = skt.GetSketchSegments
        ' Each segment is selected without appending and deleted immediately, leaving the sketch
        ' empty.
        For Each seg In skSeg
            seg.Select4(False, selData)
            modExt.DeleteSelection2(3)
        Next

        ' profilerzeugen runs while the emptied sketch is still in edit mode, and
        ' InsertSketch(True) then closes that sketch.
        profilerzeugen(part, int_color, 0, False, 0, 0)
        part.SketchManager.InsertSketch(True)

        'Schrägung ist 0, neuen Wert zuweisen
        If gear.beta = 0 Then
            ' Only the cut sweep's own dimensions are searched here, and eA_b receives the face
            ' width.
            dispDim = cutSweep.GetFirstDisplayDimension
            With part
                While Not dispDim Is Nothing
                    dimen = dispDim.GetDimension
                    If dimen.Name = "eA_b" Then
                        dimen.Value = gear.b
                    End If
                    dispDim = cutSweep.GetNextDisplayDimension(dispDim)
                End While
            End With
        End If

        With part 'Dimensionen des Zahnes
            While Not feat Is Nothing

                dispDim = feat.GetFirstDisplayDimension
                While Not dispDim Is Nothing
                    dimen = dispDim.GetDimension
                    ' eA_dk and eA_di are written only when the owning feature selects as a
                    ' sketch, so dimensions with the same name on other feature types are left
                    ' alone.
                    If dimen.Name = "eA_dk" Then
                        .ClearSelection2(True)
                        feat.Select2(True, 1)
                        nType = selmgr.GetSelectedObjectType3(1, -1)
                        If nType = SwConst.swSelectType_e.swSelSKETCHES Then
                            dimen.Value = Math.Abs(gear.d_a + gear.A_da_userDefined / 1000) 'm
                        End If

                    ElseIf dimen.Name = "eA_lw" Then
                        dimen.Value = gear.b
                    ElseIf dimen.Name = "eA_di" Then
                        ' Any feature carrying eA_di marks the bore as already present, which
                        ' keeps the bore-creation block below from cutting a second hole.
                        kontrolleINNEN = True
                        .ClearSelection2(True)
                        feat.Select2(True, 1)
                        nType = selmgr.GetSelectedObjectType3(1, -1)
                        If nType = SwConst.swSelectType_e.swSelSKETCHES Then
                            If gear.Innendurchmesser > 0 Then ' Innendurchmesser größer 0 darf gesetzt werden
                                dimen.Value = gear.Innendurchmesser
                            Else
                                ' An existing bore sketch with a non-positive inside diameter is
                                ' left unchanged and flagged for the removal pass below.
                                bereitsFehlermeldung = True
                            End If
                        End If
                    ElseIf dimen.Name = "eA_Anz" Then 'Zähneanzahl
                        dimen.Value = z_usedValue
                    ElseIf dimen.Name = "eA_Winkel" Then 'Rasterwinkel
                        ' The pattern angle uses the full |z| rather than z_usedValue, so a
                        ' partial pattern keeps the real tooth spacing; z=24 gives 15.
                        dimen.Value = 360 / Math.Abs(gear.z)
                    ElseIf dimen.Name = "eA_dspi" Then 'Referenzdurchmesser
                        dimen.Value = gear.d
                    End If

                    dispDim = feat.GetNextDisplayDimension(dispDim)
                End While
                feat = feat.GetNextFeature

            End While
        End With

        With part 'Falls Fehlermeldung auftritt, alle Achsen löschen
            ' This second pass revisits all features, because feat ended the previous loop as
            ' Nothing, and removes only those eA_di owners that select as body features.
            If bereitsFehlermeldung Then
                feat = part.FirstFeature
                While Not feat Is Nothing
                    dispDim = feat.GetFirstDisplayDimension
                    While Not dispDim Is Nothing
                        dimen = dispDim.GetDimension
                        If dimen.Name = "eA_di" Then
                            .ClearSelection2(True)
                            feat.Select2(True, 1)
                            nType = selmgr.GetSelectedObjectType3(1, -1)
                            If nType = SwConst.swSelectType_e.swSelBODYFEATURES Then ' Falls Achse löschen
                                modExt.DeleteSelection2(3)
                            End If
                        End If
                        dispDim = feat.GetNextDisplayDimension(dispDim)
                    End While
                    feat = feat.GetNextFeature
                End While
            End If
        End With

        ' A bore is cut only when no eA_di dimension was found and a positive inside diameter is
        ' set.
        If (kontrolleINNEN = False And gear.Innendurchmesser > 0) Then
            part.GridOptions(False, 1, False, False, 1, 1, False, False, 1, False)
            feat = part.FirstFeature
            i = 1
            SchleifeBeendet = False
            ' The search starts at the feature after FirstFeature and stops at the first RefPlane,
            ' or after 29 steps, whichever comes first.
            Do Until SchleifeBeendet Or i >= 30
                If Not feat Is Nothing Then
                    feat = feat.GetNextFeature
                    If Not feat Is Nothing Then
                        If feat.GetTypeName = "RefPlane" Then
                            SchleifeBeendet = True
                            namePlane = feat.Name
                        End If
                    End If
                End If
                i = i + 1
            Loop
            modExt.SelectByID2(namePlane, "PLANE", 0, 0, 0, False, 0, swCallout, 0)
            part.SketchManager.InsertSketch(True)
            ' The diameter is halved and divided by 1000 into a radius in metres: Innendurchmesser
            ' 40 gives 0.02.
            part.SketchManager.CreateCircleByRadius(0, 0, 0, gear.Innendurchmesser / 2000) ' m
            part.AddDimension2(0, Math.Abs(gear.Innendurchmesser) / 2000, Math.Abs(gear.Innendurchmesser) / 2000)

            selmgr = part.SelectionManager
            ' The first selected object is read as the dimension just added by AddDimension2.
            boreDim = selmgr.GetSelectedObject6(1, -1).GetDimension
            ' Naming it eA_di lets a later call find this bore in the dimension loop, so it is
            ' resized there instead of cut again.
            boreDim.name = "eA_di"

            part.FeatureManager.FeatureCut(True, False, False, _
            1, 0, 0, 0, _
            False, False, False, False, 0, 0, False, False, False, False, False, False, True)
            part.ClearSelection2(True)
        End If

        If gear.beta <> 0 Then
            ' Sweep Axis Bearbeiten
            'Pfad

            Dim sweepdef As SweepFeatureData = cutSweep.GetDefinition
            ' AccessSelections must come before the helix path is read and changed, and
            ' ReleaseSelectionAccess ends that access once the change is applied.
            sweepdef.AccessSelections(part, Nothing)
            pathFeat = sweepdef.Path
            helixData = pathFeat.GetDefinition
            ' The helix turns clockwise exactly when schraegungsrichtung is False.
            helixData.Clockwise = Not gear.schraegungsrichtung
            ' The pitch is p_x times |z|, scaled down by 1000: p_x 10 with z=20 gives 0.2.
            helixData.Pitch = gear.p_x * Math.Abs(gear.z) / 1000 '(1000: m->mm)
            ' The factor folds the metre conversion and the lengthening into one number: b=20
            ' gives 0.0203.
            helixData.Height = gear.b * 0.001015 '(1000: m->mm, 1,015: um 1,5% verlängert)
            pathFeat.ModifyDefinition(helixData, part, Nothing)
            sweepdef.ReleaseSelectionAccess()
            part.ClearSelection2(True)
        End If

        part.SketchManager.AddToDB = False
        part.ClearSelection2(True)
        ' The rebuild comes after AddToDB is reset, so the new sketch, dimension values and helix
        ' are all regenerated together.
        part.EditRebuild3()

        ' Only the reference each variable holds last is released here; earlier objects the loops
        ' assigned to the same variable are not.
        If Not feat Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(feat) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(feat)
            feat = Nothing
        End If

        If Not selmgr Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(selmgr) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(selmgr)
            selmgr = Nothing
        End If

        If Not selData Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(selData) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(selData)
            selData = Nothing
        End If

        If Not modExt Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(modExt) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(modExt)
            modExt = Nothing
        End If

        If Not subFeat Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(subFeat) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(subFeat)
            subFeat = Nothing
        End If

        If Not skt Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(skt) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(skt)
            skt = Nothing
        End If

        If Not dispDim Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(dispDim) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(dispDim)
            dispDim = Nothing
        End If

        If Not dimen Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(dimen) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(dimen)
            dimen = Nothing
        End If

        If Not helixData Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(helixData) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(helixData)
            helixData = Nothing
        End If

        If Not swCallout Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(swCallout) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(swCallout)
            swCallout = Nothing
        End If

        If Not boreDim Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(boreDim) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(boreDim)
            boreDim = Nothing
        End If

        ' Every element of the segment array is released and cleared, skipping Nothing entries.
        If Not skSeg Is Nothing Then
            For count = 0 To skSeg.Length - 1
                If Not skSeg(count) Is Nothing Then
                    If System.Runtime.InteropServices.Marshal.IsComObject(skSeg(count)) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(skSeg(count))
                    skSeg(count) = Nothing
                End If
            Next
        End If

    End Sub

End Module
