' Builds gear geometry in a CAD part. A profile sketch from profilerzeugen is cut into a blank, as
' a straight cut when gear.beta is 0 and as a helical sweep otherwise, with optional cutter runout
' cuts, and the cuts are copied round an axis by circular patterns. The selection decides the
' target: a datum plane with an axis, or a planar face, reuses the part, a fitting body feature
' can be updated through swgearChange, and other cases build a new blank. On a reused part the
' plane or face direction sets partfaktor, matrix_index, x_av and y_av for every later sketch.
Imports System.Math
Imports System.Xml
Imports System.Windows.Forms
Imports SwConst

Partial Module SW

    ''' <summary>
    ''' Entry point without parameters. It reads SWApp, lang, msgboxHeadline, gear, useToothCount,
    ''' toothCount, bfrmOffset, bMessageGE and connectionType. On each run it overwrites the shared
    ''' fields abbruch, fraeserRadius, auslauf1, auslauf2, auslaufAnfang and auslaufEnde before any
    ''' of them is used.
    ''' </summary>
    Public Sub swgear()
        '--------------------------------------
        'Wird zu Beginn des Modellaufbaus aufgerufen
        '-------------------------------------
        Dim selectbody As Boolean
        ' Receives the reference type from GetReferenceEntity below. When that type is a datum
        ' plane, the sketch direction is read from RefPlaneParams starting at index 6; otherwise
        ' it is read from the entity's normal starting at index 0.
        Dim refEntityType As Long
        Dim axisBody As Object = Nothing
        Dim anzahlProfile As Integer
        Dim anz_zaehne As Integer
        Dim myBody As Object = Nothing
        Dim beta As Double = -1
        Dim bodies() As Object = Nothing
        Dim AttParam As Object = Nothing
        Dim objCallout As SldWorks.Callout = Nothing
        Dim milline As SldWorks.SketchLine = Nothing
        Dim Außendurchmesser As Double
        Dim e_di As Double = 0
        Dim partDimensionDimension As Object = Nothing
        Dim partDimension As Object = Nothing
        Dim e_dk As Double = 0
        Dim helixName As String
        Dim sketchName As String
        Dim planeFirstEnd_name As String = ""
        Dim axisPlane1_name As String = ""
        Dim axisPlane2_name As String = ""
        Dim namePlaneVorne As String = ""
        Dim namePlaneHinten As String = ""
        Dim status As Boolean
        Dim myBauteil As Object = Nothing
        Dim faceArray() As Object = Nothing
        Dim e_dimzw As Object = Nothing
        Dim axisStart As Object = Nothing
        Dim faceFeature As SldWorks.Feature = Nothing
        Dim myfmr As SldWorks.FeatureManager = Nothing
        Dim aktuelleBreite As Double
        Dim spiralpathsplines As SldWorks.Sketch
        Dim helixPitch As Double
        Dim attrIndex As Short
        Dim circlesketch As Object = Nothing
        Dim swDimension As Object = Nothing
        Dim model_doc As SldWorks.ModelDocExtension = Nothing
        Dim myPattern As Object = Nothing
        Dim newBlank As Boolean
        Dim xmlNodeList_gear As XmlNodeList = Nothing
        Dim transformedAxisVec() As Double
        Dim transformedAxis As SldWorks.MathPoint = Nothing
        Dim transformedPlane As SldWorks.MathPoint = Nothing
        Dim auslaufFeatureVorne As Object = Nothing
        Dim auslaufFeatureHinten As Object = Nothing
        Dim axis As Object = Nothing
        Dim xml_Doc1_gear As XmlDocument = Nothing
        Dim count As Integer
        Dim selectedObjectType As Integer
        Dim selectedObjectType2 As Integer
        Dim bodyFirst As Object = Nothing
        Dim ok As Boolean
        Dim surfaceStart As SldWorks.Surface = Nothing
        Dim storedXml As String
        Dim part As SldWorks.ModelDoc2 = Nothing
        Dim activeDoc As Object = Nothing
        ' Passed to the OffsetSplines spiral routines and read afterwards as rows of three
        ' coordinates, so Length / 3 gives the number of spline points.
        Dim offsetSpline(0, 0) As Double
        Dim plane() As Double
        ' Sign factor for sketches not drawn on a selected face. It is taken from the datum
        ' plane's parameters in the x and z cases, or forced to -1 in one straight case, and it
        ' multiplies x_av and y_av for those sketches.
        Dim factor_init As Integer
        Dim profilAnteil As Double
        Dim partRangierteBreite As Double
        ' Slots 0 to 2 receive the first three RefPlane features found after the first feature.
        ' Slots 1 and 2 are transformed in the swap loop to compare their directions with the gear
        ' axis.
        Dim refplane(2) As SldWorks.RefPlane
        Dim planeVec(2) As Double
        Dim refAxisParams() As Double
        Dim result As Integer
        ' Set to 1 when the dominant component of the axis vector is negative and to -1 otherwise.
        ' It stays 1 for a new blank because only the reused-part path changes it.
        Dim partfaktor As Double
        ' Cyclic order of the coordinate indices, starting with the dominant axis. Entry 0 is the
        ' coordinate along the axis, used when runout faces are matched against spline points.
        Dim matrix_index(2) As Integer
        ' x_av and y_av are the in-sketch offsets of the gear axis from the sketch origin. Both
        ' stay 0 for a new blank.
        Dim x_av As Double
        Dim y_av As Double
        Dim myFeature As Object = Nothing
        Dim spiralFeature As Object = Nothing
        Dim profilSchritt As Double
        Dim searchStep As Short
        Dim Selection As Object = Nothing
        Dim sketchSegmentArray() As Object = Nothing
        Dim sketchsegments(2) As SldWorks.SketchSegment
        Dim sketch As Object = Nothing
        Dim currentsketch As Object = Nothing
        Dim lastsketch As Object = Nothing
        Dim sketchVorne As Object = Nothing
        Dim profileVorne() As Object
        Dim sketchHinten As Object = Nothing
        Dim profileHinten() As Object
        Dim sketchPoint As SldWorks.SketchPoint = Nothing
        Dim helixFeature As Object = Nothing
        Dim splinePoints() As Double
        Dim helixRichtung As Boolean
        ' Start angle passed as the last InsertHelix argument on a reused part. It is π / 2, or π
        ' for a non-zero gear.beta when the axis lies along y.
        Dim winkel_wickeln As Double
        Dim normalizedAxis(2) As Double
        Dim mathPointzAxis As SldWorks.MathPoint = Nothing
        Dim originalVec(2) As Double
        Dim mathPointorigin As SldWorks.MathPoint = Nothing
        Dim tgl_AttrParam As SldWorks.Attribute = Nothing
        Dim tgl_AttDef_CAD As SldWorks.AttributeDef = Nothing
        Dim dimension_zw As SldWorks.Dimension = Nothing
        Dim dimensionDA As SldWorks.DisplayDimension = Nothing
        Dim selectedEntity As SldWorks.Entity = Nothing
        Dim selectedFeature As SldWorks.Feature = Nothing
        Dim feat As SldWorks.Feature = Nothing
        Dim mathUtil As SldWorks.MathUtility = Nothing
        Dim revolveFeatureDef As SldWorks.RevolveFeatureData2 = Nothing
        Dim selectdata As SldWorks.SelectData = Nothing
        Dim splinePointsKurz() As Double
        Dim tipEndX As Double
        Dim tipEndY As Double
        Dim verzahnungssoftware As String = ""
        Dim ursprung(2) As Double
        Dim startX As Double
        Dim startX1 As Double
        Dim startY As Double
        Dim startY1 As Double
        Dim offsetForm As frmOffset
        Dim messageGeometry As frmMessageGE
        Dim sketchArc As SldWorks.SketchArc
        Dim tempName As String
        Dim featureType As String
        Dim hoch As Integer
        Dim myEntity As SldWorks.Entity
        Dim myPlane As SldWorks.RefPlane
        Dim mySketchX As SldWorks.Sketch
        Dim myPlaneUp() As Double
        Dim featureFaces() As Object
        Dim maxProfile As Integer

        'wenn noch keine SW-Instanz vorhanden, abbrechen
        If SWApp Is Nothing Then
            ' Without a running CAD application nothing below can work, so the sub shows the
            ' localized message and returns before entering the Try block.
            MsgBox(lang.getText("msg_swnotfound"), , msgboxHeadline)
            Exit Sub
        Else
            ' The application window is made visible before any of the dialogs below can appear.
            SWApp.Visible = True
        End If
        Try
            ' anz_zaehne is the instance count of every circular pattern below. With useToothCount
            ' it is toothCount + 1, clamped to the range 2 to Abs(gear.z); otherwise it is
            ' Abs(gear.z). Example: toothCount 0 gives 1, which is raised to 2. toothCount 30 with
            ' gear.z = -24 gives 31, which is lowered to 24.
            If useToothCount Then
                anz_zaehne = toothCount + 1
                If anz_zaehne < 2 Then
                    anz_zaehne = 2
                ElseIf anz_zaehne > Abs(gear.z) Then
                    anz_zaehne = Abs(gear.z)
                End If
            Else
                anz_zaehne = Abs(gear.z)
            End If

            ' abbruch starts True, so the check after the offset dialog returns unless abbruch has
            ' been reset to False in between. The cutter and runout fields start at zero and False
            ' on every run, so a new part never gets runouts.
            abbruch = True
            fraeserRadius = 0
            auslauf1 = 0
            auslauf2 = 0
            partRangierteBreite = 0
            aktuelleBreite = 0
            auslaufAnfang = False
            auslaufEnde = False
            newBlank = False
            ' These defaults stay in force for a new blank: partfaktor 1, offsets x_av and y_av of
            ' 0, a helix start angle of π / 2 and factor_init 1. Only the reused-part path below
            ' changes them.
            partfaktor = 1
            x_av = 0
            y_av = 0
            winkel_wickeln = Pi() / 2
            factor_init = 1

            '-------------------
            'Part als Aktuelles einbringen 
            part = SWApp.ActiveDoc
            Dim default_template As String = ""
            If part IsNot Nothing Then
                ' Only part documents are inspected. Any other active document type falls through
                ' to the new-part branch at the end of this chain.
                If part.GetType = swDocumentTypes_e.swDocPART Then
                    Selection = part.SelectionManager
                    'Array mit multi-Part Daten
                    bodies = part.GetBodies2(swBodyType_e.swAllBodies, True)
                    If bodies IsNot Nothing Then

                        ' The number of selected objects, with mark -1 meaning any mark, picks the
                        ' path. Two selections are checked for a datum plane plus a datum axis,
                        ' one for a face or a body feature, and any other count opens a new part.
                        count = Selection.GetSelectedObjectCount2(-1)

                        If count = 2 Then
                            selectbody = False

                            selectedObjectType = Selection.GetSelectedObjectType3(1, -1)
                            selectedObjectType2 = Selection.GetSelectedObjectType3(2, -1)
                            ' VB evaluates And before Or, so this test is true exactly for one
                            ' datum plane and one datum axis, in either selection order.
                            If selectedObjectType = swSelectType_e.swSelDATUMPLANES And selectedObjectType2 = swSelectType_e.swSelDATUMAXES Or selectedObjectType2 = swSelectType_e.swSelDATUMPLANES And selectedObjectType = swSelectType_e.swSelDATUMAXES Then
                                If selectedObjectType = swSelectType_e.swSelDATUMPLANES Then
                                    ' bodyFirst takes the plane and axisBody the axis. The plane
                                    ' is then deselected so that only the axis stays selected for
                                    ' InsertAxis2.
                                    bodyFirst = Selection.GetSelectedObject6(1, -1)
                                    axisBody = Selection.GetSelectedObject6(2, -1)
                                    Selection.DeSelect2(1, -1)  'muss das erste deselektieren
                                Else
                                    bodyFirst = Selection.GetSelectedObject6(2, -1)
                                    axisBody = Selection.GetSelectedObject6(1, -1)
                                    Selection.DeSelect2(2, -1)  'muss das erste deselektieren
                                End If

                                ' InsertAxis2 builds a reference axis from the current selection.
                                ' The new feature is found by walking from FirstFeature and
                                ' keeping the last feature before the rollback bar; if that
                                ' feature is not a RefAxis, axisBody is cleared and getaxis is
                                ' used later. If InsertAxis2 fails, axisBody keeps the selected
                                ' datum axis.
                                ok = part.InsertAxis2(True)
                                If ok Then
                                    axisStart = part.FirstFeature
                                    Do While axisStart IsNot Nothing
                                        If axisStart.IsRolledBack = True Then
                                            Exit Do        'rollback status, schleife wird verlassen
                                        Else
                                            axisBody = axisStart
                                        End If
                                        axisStart = axisStart.GetNextFeature
                                    Loop
                                    If Not axisBody.GetTypeName = "RefAxis" Then
                                        axisBody = Nothing
                                    End If
                                End If
                                part.ClearSelection2(True)
                                ' After clearing, the datum plane is re-selected by name as the
                                ' only selection. The CreatePlaneAtOffset3 calls for the runout
                                ' planes below offset from it.
                                ok = part.Extension.SelectByID2(bodyFirst.name, "PLANE", 0, 0, 0, False, 0, Nothing, 0)
                            Else
                                bodyFirst = Nothing
                                'New gear
                                default_template = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                                ' A plane and an axis are not the selected pair, so the active
                                ' part is left as it is and a new part is created from the default
                                ' template.
                                part = SWApp.NewDocument(default_template, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0)     'creates a new empty entity
                            End If
                        ElseIf count = 1 Then
                            selectedObjectType = Selection.GetSelectedObjectType3(1, -1)
                            ' A single planar face becomes bodyFirst with selectbody True. A
                            ' non-planar face also leaves selectbody True, but it clears bodyFirst
                            ' and opens a new part, so a new blank is built while the selectbody
                            ' branches below still apply.
                            If selectedObjectType = swSelectType_e.swSelFACES Then
                                selectbody = True
                                bodyFirst = Selection.GetSelectedObject6(1, -1)
                                surfaceStart = bodyFirst.GetSurface
                                selectbody = True
                                If Not surfaceStart.IsPlane Then
                                    'New gear
                                    bodyFirst = Nothing
                                    surfaceStart = Nothing

                                    default_template = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                                    part = SWApp.NewDocument(default_template, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0)     'creates a new empty entity
                                End If
                            ElseIf selectedObjectType = swSelectType_e.swSelBODYFEATURES And bodies.Length = 1 Then
                                bodyFirst = Nothing
                                tgl_AttDef_CAD = SWApp.DefineAttribute("GWJeA")
                                tgl_AttDef_CAD.AddParameter("GALBEDOR_eACalculation_Data", swParamType_e.swParamTypeString, 0, 0)
                                tgl_AttDef_CAD.Register()

                                selectedFeature = Selection.GetSelectedObject6(1, -1)
                                selectedEntity = Selection.GetSelectedObject5(1)
                                If Not selectedEntity Is Nothing Then
                                    attrIndex = 0
                                    tgl_AttrParam = Nothing
                                    ' FindAttribute is tried with instance indices 0 to 99 until
                                    ' one returns an attribute. When none is found, the sub falls
                                    ' back to a new part.
                                    Do While tgl_AttrParam Is Nothing And attrIndex < 100
                                        tgl_AttrParam = selectedEntity.FindAttribute(tgl_AttDef_CAD, attrIndex)
                                        attrIndex = attrIndex + 1
                                    Loop

                                    If Not tgl_AttrParam Is Nothing Then
                                        AttParam = tgl_AttrParam.GetParameter("GALBEDOR_eACalculation_Data")
                                        storedXml = AttParam.GetStringValue

                                        myBauteil = tgl_AttrParam.GetEntity()

                                        ' XmlResolver is set to Nothing before LoadXml, so no
                                        ' external references are resolved while parsing. The type
                                        ' attribute of the first Calculation element names the
                                        ' calculation kind; with no such element
                                        ' verzahnungssoftware stays empty and a new part is
                                        ' opened.
                                        xml_Doc1_gear = New XmlDocument()
                                        xml_Doc1_gear.XmlResolver = Nothing
                                        xml_Doc1_gear.LoadXml(storedXml)

                                        xmlNodeList_gear = xml_Doc1_gear.GetElementsByTagName("Calculation")

                                        If Not xmlNodeList_gear(0) Is Nothing Then
                                            verzahnungssoftware = xmlNodeList_gear(0).Attributes.GetNamedItem("type").Value
                                        End If

                                        ' Only these five type values are accepted. For four of
                                        ' them beta comes from the first Geometrie element, while
                                        ' Zahnwelle counts as beta 0. With no Geometrie element,
                                        ' beta keeps its initial -1 and therefore counts as
                                        ' non-zero.
                                        If (verzahnungssoftware = "GearPair" Or verzahnungssoftware = "PlanetaryGearTrain" Or verzahnungssoftware = "Zahnwelle" Or verzahnungssoftware = "ExternalGear" Or verzahnungssoftware = "InternalGear") Then
                                            xmlNodeList_gear = xml_Doc1_gear.GetElementsByTagName("Geometrie")

                                            If verzahnungssoftware = "GearPair" Or verzahnungssoftware = "PlanetaryGearTrain" Or verzahnungssoftware = "ExternalGear" Or verzahnungssoftware = "InternalGear" Then
                                                If Not xmlNodeList_gear(0) Is Nothing Then
                                                    beta = xmlNodeList_gear(0).Attributes.GetNamedItem("beta").Value
                                                End If
                                            Else
                                                beta = 0
                                            End If

                                            ' The stored body is considered only when the stored
                                            ' beta and gear.beta are both zero or both non-zero.
                                            ' Example: a stored beta of 0 with a gear.beta of 15
                                            ' fails this test and opens a new part.
                                            If (beta = 0 And gear.beta = 0) Or (beta <> 0 And gear.beta <> 0) Then
                                                ' All display dimensions of all features are scanned
                                                ' for eA_dk and eA_di, the names the blank and bore
                                                ' code below gives its circle dimensions. If several
                                                ' exist, the last one found wins. A missing eA_di
                                                ' leaves e_di at 0.
                                                feat = part.FirstFeature
                                                Do While feat IsNot Nothing

                                                    dimensionDA = feat.GetFirstDisplayDimension
                                                    Do While Not dimensionDA Is Nothing
                                                        dimension_zw = dimensionDA.GetDimension
                                                        If dimension_zw.Name = "eA_dk" Then
                                                            e_dk = dimension_zw.Value
                                                        ElseIf dimension_zw.Name = "eA_di" Then
                                                            e_di = dimension_zw.Value
                                                        End If

                                                        dimensionDA = feat.GetNextDisplayDimension(dimensionDA)
                                                    Loop
                                                    feat = feat.GetNextFeature

                                                Loop
                                                If e_dk <> 0 Then
                                                    ' The stored blank fits when eA_di exceeds eA_dk and
                                                    ' gear.z is negative, or when eA_di is at most eA_dk
                                                    ' and gear.z is positive; gear.z of 0 fits neither.
                                                    ' Example: eA_dk 0.06 with no eA_di gives e_di 0,
                                                    ' which fits only for positive gear.z.
                                                    If (e_di > e_dk And gear.z < 0) Or (e_di <= e_dk And gear.z > 0) Then
                                                        result = MsgBox(lang.getText("txt_bauteil_anpassen"), MsgBoxStyle.YesNo, msgboxHeadline)
                                                        ' On Yes the selected feature is updated through
                                                        ' swgearChange, bracketed by getpreftoggle and
                                                        ' setpreftoggle. The old attribute is deleted before
                                                        ' savedatatoCAD stores gear.XML_Data, and Exit Try
                                                        ' skips all building below. Any other answer, and
                                                        ' every failed check, opens a new part instead.
                                                        If result = MsgBoxResult.Yes Then
                                                            getpreftoggle()
                                                            swgearChange(part, selectedFeature)
                                                            tgl_AttrParam.Delete(True)
                                                            savedatatoCAD(part, selectedFeature, gear.XML_Data)
                                                            part.SketchManager.AddToDB = False
                                                            part.ViewZoomtofit2()
                                                            setpreftoggle()
                                                            Exit Try
                                                        End If
                                                        'New gear
                                                        default_template = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                                                        part = SWApp.NewDocument(default_template, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0)     'creates a new empty entity
                                                    Else
                                                        'New gear
                                                        default_template = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                                                        part = SWApp.NewDocument(default_template, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0)     'creates a new empty entity
                                                    End If
                                                Else
                                                    'New gear
                                                    default_template = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                                                    part = SWApp.NewDocument(default_template, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0)     'creates a new empty entity
                                                End If
                                            Else
                                                'New gear
                                                default_template = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                                                part = SWApp.NewDocument(default_template, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0)     'creates a new empty entity
                                            End If
                                        Else
                                            'New gear
                                            default_template = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                                            part = SWApp.NewDocument(default_template, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0)     'creates a new empty entity
                                        End If
                                    Else
                                        'New gear
                                        default_template = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                                        part = SWApp.NewDocument(default_template, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0)     'creates a new empty entity
                                    End If
                                End If
                            Else
                                'New gear
                                default_template = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                                part = SWApp.NewDocument(default_template, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0)     'creates a new empty entity
                            End If

                        Else
                            'New gear
                            bodyFirst = Nothing
                            default_template = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                            part = SWApp.NewDocument(default_template, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0)     'creates a new empty entity
                        End If

                        ' The cutter dialog and the runout planes belong only to a reused plane or
                        ' face. When bodyFirst is Nothing, the cutter fields keep the zero values
                        ' set at the start.
                        If Not bodyFirst Is Nothing Then
                            ' The dialog is modal and topmost, and it is skipped when bfrmOffset
                            ' is set. The sub continues only if abbruch has been reset to False
                            ' since the start.
                            If bfrmOffset = False Then
                                offsetForm = New frmOffset
                                offsetForm.TopMost = True  'Formular erscheint immer im Vordergrund
                                offsetForm.StartPosition = FormStartPosition.CenterParent
                                offsetForm.ShowDialog()
                            End If
                            If abbruch = True Then
                                Exit Sub
                            Else
                                ' Five combinations with fraeserRadius above 0 are tested in
                                ' order: connectionType 1 with a positive gear.beta; negative
                                ' gear.z with a non-zero gear.beta; several bodies; gear.KK; and
                                ' hasKopfkantenrundung. The last three also require a non-zero
                                ' gear.beta. Only the first match asks. OK clears every cutter and
                                ' runout value and continues without them, while Cancel returns.
                                If fraeserRadius > 0 And connectionType = 1 And gear.beta > 0 Then
                                    result = MsgBox(lang.getText("txt_hinweis_connectionTypeFraeser"), MsgBoxStyle.OkCancel, msgboxHeadline)
                                    If result = MsgBoxResult.Ok Then
                                        fraeserRadius = 0
                                        auslauf1 = 0
                                        auslauf2 = 0
                                        aktuelleBreite = 0
                                        auslaufAnfang = False
                                        auslaufEnde = False
                                    Else
                                        Exit Sub
                                    End If
                                ElseIf gear.z < 0 And gear.beta <> 0 And fraeserRadius > 0 Then
                                    'innenverzahnung beta Winkel ungleich 0 funktioniert nicht mit Fräser
                                    result = MsgBox(lang.getText("txt_hinweis_innen_schraeg"), MsgBoxStyle.OkCancel, msgboxHeadline)
                                    If result = MsgBoxResult.Ok Then
                                        fraeserRadius = 0
                                        auslauf1 = 0
                                        auslauf2 = 0
                                        aktuelleBreite = 0
                                        auslaufAnfang = False
                                        auslaufEnde = False
                                    Else
                                        Exit Sub
                                    End If

                                ElseIf bodies.Length <> 1 And gear.beta <> 0 And fraeserRadius > 0 Then
                                    'multibody und beta und fraeser : funktioniert nicht!
                                    result = MsgBox(lang.getText("txt_hinweis_schraeg_multibody"), MsgBoxStyle.OkCancel, msgboxHeadline)
                                    If result = MsgBoxResult.Ok Then
                                        fraeserRadius = 0
                                        auslauf1 = 0
                                        auslauf2 = 0
                                        aktuelleBreite = 0
                                        auslaufAnfang = False
                                        auslaufEnde = False
                                    Else
                                        Exit Sub
                                    End If

                                ElseIf gear.beta <> 0 And gear.KK And fraeserRadius > 0 Then
                                    result = MsgBox(lang.getText("txt_hinweis_schraeg_kopfkantenbruch"), MsgBoxStyle.OkCancel, msgboxHeadline)
                                    If result = MsgBoxResult.Ok Then
                                        fraeserRadius = 0
                                        auslauf1 = 0
                                        auslauf2 = 0
                                        aktuelleBreite = 0
                                        auslaufAnfang = False
                                        auslaufEnde = False
                                    Else
                                        Exit Sub
                                    End If

                                ElseIf gear.beta <> 0 And gear.hasKopfkantenrundung And fraeserRadius > 0 Then
                                    result = MsgBox(lang.getText("txt_hinweis_schraeg_kopfkantenrundung"), MsgBoxStyle.OkCancel, msgboxHeadline)
                                    If result = MsgBoxResult.Ok Then
                                        fraeserRadius = 0
                                        auslauf1 = 0
                                        auslauf2 = 0
                                        aktuelleBreite = 0
                                        auslaufAnfang = False
                                        auslaufEnde = False
                                    Else
                                        Exit Sub
                                    End If
                                End If
                            End If

                            ' The runout planes are offset from the plane still selected. The
                            ' front plane sits at auslauf1, and the back plane at auslauf2 +
                            ' gear.b / 1000 with the second argument True. Example: auslauf2 0.002
                            ' and gear.b 20 place the back plane 0.022 away. Their names are kept
                            ' for later selection.
                            If fraeserRadius > 0 Then
                                If auslaufAnfang = True Then
                                    'einengendes Profil am Anfang erzeugen
                                    namePlaneVorne = part.CreatePlaneAtOffset3(auslauf1, False, True).name
                                End If

                                If auslaufEnde = True Then
                                    'einengendes Profil am Ende erzeugen
                                    namePlaneHinten = part.CreatePlaneAtOffset3(auslauf2 + gear.b / 1000, True, True).name
                                End If
                            End If
                        End If
                    End If
                Else
                    'New gear
                    default_template = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                    part = SWApp.NewDocument(default_template, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0)     'creates a new empty entity
                End If
            Else
                'New gear
                default_template = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                part = SWApp.NewDocument(default_template, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0)     'creates a new empty entity
            End If


            ' The message names the template path that was tried, because part is Nothing only
            ' when no document could be obtained or created.
            If part Is Nothing Then
                MsgBox(lang.getText("err_part") & vbCrLf & lang.getText("err_template") & " " & default_template, , msgboxHeadline)
                Exit Sub
            End If

            ' The notice appears only when width modifications exist and bMessageGE is not set. It
            ' is disposed as soon as it closes.
            If bMessageGE = False And gear.hasWidthModifications Then
                messageGeometry = New frmMessageGE
                messageGeometry.StartPosition = FormStartPosition.CenterParent
                messageGeometry.setText(lang.getText("msg_modifikation"), lang.getText("msg_GearEngineerGP"))
                messageGeometry.ShowDialog()
                messageGeometry.Dispose()
            End If

            ' getpreftoggle is paired with setpreftoggle, which runs at the normal end of the Try
            ' and again in the Catch.
            getpreftoggle()  'Präferenzen des Users werden übernommen

            model_doc = part.Extension

            part.GridOptions(False, 1, False, False, 1, 1, False, False, 1, False)

            'Ebenen ermitteln
            axisStart = part.FirstFeature
            ' Each of the three plane searches resets searchStep and status. If an earlier search
            ' reached the end of the feature list, axisStart is Nothing and the later searches
            ' only count up, leaving their names empty.
            searchStep = 1
            status = False
            ' Walks forward from the first feature, which is itself never checked, to the next
            ' three RefPlane features. Each loop starts where the previous one stopped and takes
            ' at most 29 steps. planeFirstEnd_name receives the first plane, and axisPlane1_name and
            ' axisPlane2_name receive the next two. A plane that is not found leaves its name empty
            ' and its refplane slot Nothing.
            Do While Not (status = True Or searchStep >= 30)  'Schleifendurchlauf nur während Ebenen existieren und nur maximal 30 Durchläufe
                If axisStart IsNot Nothing Then
                    axisStart = axisStart.GetNextFeature
                    If Not axisStart Is Nothing Then
                        If axisStart.GetTypeName = "RefPlane" Then
                            status = True
                            planeFirstEnd_name = axisStart.name
                            refplane(0) = axisStart.GetSpecificFeature2
                        End If
                    End If
                End If
                searchStep = searchStep + 1
            Loop
            searchStep = 1
            status = False
            Do While Not (status = True Or searchStep >= 30)  'Schleifendurchlauf nur während Ebenen existieren und nur maximal 30 Durchläufe
                If axisStart IsNot Nothing Then
                    axisStart = axisStart.GetNextFeature
                    If Not axisStart Is Nothing Then
                        If axisStart.GetTypeName = "RefPlane" Then
                            status = True
                            axisPlane1_name = axisStart.name
                            refplane(1) = axisStart.GetSpecificFeature2
                        End If
                    End If
                End If
                searchStep = searchStep + 1
            Loop
            searchStep = 1
            status = False
            Do While Not (status = True Or searchStep >= 30)  'Schleifendurchlauf nur während Ebenen existieren und nur maximal 30 Durchläufe
                If axisStart IsNot Nothing Then
                    axisStart = axisStart.GetNextFeature
                    If Not axisStart Is Nothing Then
                        If axisStart.GetTypeName = "RefPlane" Then
                            status = True
                            axisPlane2_name = axisStart.name
                            refplane(2) = axisStart.GetSpecificFeature2
                        End If
                    End If
                End If
                searchStep = searchStep + 1
            Loop

            ' A fresh SelectionManager and SelectData are taken for whichever part is now in use.
            ' With AddToDB True, sketch entities are created at the given coordinates without
            ' inference. The flag is set back to False at the end and in the Catch.
            Selection = part.SelectionManager
            selectdata = Selection.CreateSelectData
            part.SketchManager.AddToDB = True
            If bodyFirst Is Nothing Then
                'ab hier wird Part neu aufgebaut
                newBlank = True
                ' A new blank is sketched on planeFirstEnd_name, the first plane the searches
                ' above found.
                ok = model_doc.SelectByID2(planeFirstEnd_name, "PLANE", 0, 0, 0, False, 0, objCallout, 0)

                part.SketchManager.InsertSketch(True)   'open Sketchmode
                ' Außendurchmesser is the absolute value of gear.d_a + gear.A_da_userDefined /
                ' 1000, and the circle radius is that value divided by 2000. Example: d_a 48 and
                ' A_da_userDefined 500 give 48.5 and a radius of 0.02425.
                Außendurchmesser = Abs(gear.d_a + gear.A_da_userDefined / 1000)
                sketchArc = part.SketchManager.CreateCircleByRadius(0, 0, 0, Außendurchmesser / 2000)
                ' The new dimension is read back as the first selected object and renamed eA_dk.
                ' That is one of the names the body-feature branch above searches for on a later
                ' run.
                part.AddDimension2(Außendurchmesser / 1000, Außendurchmesser / 1000, 0)
                Selection = part.SelectionManager
                swDimension = Selection.GetSelectedObject6(1, -1).GetDimension
                swDimension.name = "eA_dk"

                ' Fixing the centre point holds the circle at the sketch origin, where getaxis
                ' later supplies the pattern axis.
                sketchArc.GetCenterPoint2.Select4(False, selectdata)
                part.SketchAddConstraints("sgFIXED")

                ' For negative gear.z, a second circle of radius Abs(Innendurchmesser) / 2000
                ' joins the same sketch, so the extrusion yields a ring. Its dimension is renamed
                ' eA_di.
                If gear.z < 0 Then
                    part.SketchManager.CreateCircleByRadius(0, 0, 0, Abs(gear.Innendurchmesser) / 2000)
                    part.AddDimension2(0, Abs(gear.Innendurchmesser) / 2000, Abs(gear.Innendurchmesser) / 2000)
                    Selection = part.SelectionManager
                    e_dimzw = Selection.GetSelectedObject6(1, -1).GetDimension
                    e_dimzw.name = "eA_di"
                    e_dimzw = Nothing
                End If

                sketch = part.GetActiveSketch2

                ' Both sign branches extrude blind by gear.b / 1000 with identical arguments, so
                ' they differ only in the circles the sketch holds; gear.z of 0 takes the second
                ' branch. The first display dimension of the extrusion is renamed eA_lw.
                If gear.z > 0 Then
                    part.FeatureManager.FeatureExtrusion2(True, False, True, swEndConditions_e.swEndCondBlind, swEndConditions_e.swEndCondBlind, (gear.b / 1000), 0, False, False, False, False, 0, 0, False, False, False, False, True, False, True, 0, 0, False)

                    Selection = part.SelectionManager
                    myBody = Selection.GetSelectedObject6(1, -1)
                    part.ClearSelection2(True)
                    If Not myBody Is Nothing Then
                        partDimension = myBody.GetFirstDisplayDimension
                        If Not partDimension Is Nothing Then
                            partDimensionDimension = partDimension.GetDimension
                            partDimensionDimension.name = "eA_lw"
                        End If
                    End If

                Else
                    part.FeatureManager.FeatureExtrusion2(True, False, True, swEndConditions_e.swEndCondBlind, swEndConditions_e.swEndCondBlind, (gear.b / 1000), 0, False, False, False, False, 0, 0, False, False, False, False, True, False, True, 0, 0, False)
                    Selection = part.SelectionManager
                    myBody = Selection.GetSelectedObject6(1, -1)
                    part.ClearSelection2(True)
                    If Not myBody Is Nothing Then
                        partDimension = myBody.GetFirstDisplayDimension
                        If Not partDimension Is Nothing Then
                            partDimensionDimension = partDimension.GetDimension
                            partDimensionDimension.name = "eA_lw"
                        End If
                    End If

                End If

            End If

            If Not newBlank Then
                'in diesem Fall wurde bereits Part gestaltet
                mathUtil = SWApp.GetMathUtility
                normalizedAxis(0) = 0
                normalizedAxis(1) = 0
                normalizedAxis(2) = 1
                mathPointzAxis = mathUtil.CreatePoint(normalizedAxis)

                originalVec(0) = 0
                originalVec(1) = 0
                originalVec(2) = 0
                mathPointorigin = mathUtil.CreatePoint(originalVec)

                If selectbody = True Then
                    ' For a face, transformedAxisVec is the face normal, and ursprung starts as
                    ' the root point held in entries 3 to 5 of PlaneParams.
                    transformedAxisVec = bodyFirst.normal
                    surfaceStart = bodyFirst.GetSurface
                    plane = surfaceStart.PlaneParams
                    ursprung(0) = plane(3)
                    ursprung(1) = plane(4)
                    ursprung(2) = plane(5)
                    axisStart = bodyFirst.GetFeature

                    ' When the face belongs to a revolve feature, the revolve axis overwrites the
                    ' two ursprung components across the face normal, while the component along
                    ' the normal keeps the face's value. Example: normal (0, 0, 1) with a datum
                    ' axis copies refAxisParams(3) and (4) into ursprung(0) and (1).
                    featureType = axisStart.GetTypeName2
                    If featureType.Equals("Revolution") Or featureType.Equals("RevolutionThin") Or featureType.Equals("RevCut") Then
                        revolveFeatureDef = axisStart.GetDefinition
                        ' AccessSelections must come before reading Axis and GetAxisType. It is
                        ' closed by ReleaseSelectionAccess after the three axis cases.
                        revolveFeatureDef.AccessSelections(part, Nothing)
                        axis = revolveFeatureDef.Axis
                        selectedObjectType = revolveFeatureDef.GetAxisType

                        If selectedObjectType = swSelectType_e.swSelDATUMAXES Then
                            refAxisParams = axis.GetSpecificFeature2.GetRefAxisParams

                            ' A component counts as zero when it lies between -0.001 and 0.0001.
                            ' The first non-zero component, tested in the order x, y, z, picks the
                            ' case here and in every later axis test.
                            If Not (transformedAxisVec(0) < 0.0001 And transformedAxisVec(0) > -0.001) Then
                                ursprung(1) = refAxisParams(4)
                                ursprung(2) = refAxisParams(5)
                            ElseIf Not (transformedAxisVec(1) < 0.0001 And transformedAxisVec(1) > -0.001) Then
                                ursprung(0) = refAxisParams(3)
                                ursprung(2) = refAxisParams(5)
                            ElseIf Not (transformedAxisVec(2) < 0.0001 And transformedAxisVec(2) > -0.001) Then
                                ursprung(0) = refAxisParams(3)
                                ursprung(1) = refAxisParams(4)
                            End If

                        ElseIf selectedObjectType = swSelectType_e.swSelSKETCHSEGS Then
                            ' For a sketch-line axis, sketchPoint ends on the line's end point,
                            ' and ursprung takes that point's sketch X or Y, negated when it goes
                            ' into ursprung(2). Whether the value lands in ursprung(2) or in
                            ' another component depends on the sketch plane's direction component
                            ' read at index hoch.
                            sketchPoint = axis.GetStartPoint2
                            startX = sketchPoint.X
                            startY = sketchPoint.Y

                            sketchPoint = axis.GetEndPoint2
                            startX1 = sketchPoint.X
                            startY1 = sketchPoint.Y
                            myPlaneUp = Nothing
                            mySketchX = sketchPoint.GetSketch
                            myEntity = mySketchX.GetReferenceEntity(refEntityType)
                            If refEntityType = swSelectType_e.swSelDATUMPLANES Then
                                myPlane = myEntity
                                myPlaneUp = myPlane.GetRefPlaneParams
                                hoch = 6
                            Else
                                myPlaneUp = myEntity.normal
                                hoch = 0
                            End If
                            If Not (transformedAxisVec(0) < 0.0001 And transformedAxisVec(0) > -0.001) Then
                                If Not (myPlaneUp(1 + hoch) < 0.0001 And myPlaneUp(1 + hoch) > -0.001) Then
                                    ursprung(2) = sketchPoint.Y * -1
                                Else
                                    ursprung(1) = sketchPoint.Y
                                End If
                            ElseIf Not (transformedAxisVec(1) < 0.0001 And transformedAxisVec(1) > -0.001) Then
                                If Not (myPlaneUp(0 + hoch) < 0.0001 And myPlaneUp(0 + hoch) > -0.001) Then
                                    ursprung(2) = sketchPoint.X * -1
                                Else
                                    ursprung(0) = sketchPoint.X
                                End If
                            ElseIf Not (transformedAxisVec(2) < 0.0001 And transformedAxisVec(2) > -0.001) Then
                                If Not (myPlaneUp(0 + hoch) < 0.0001 And myPlaneUp(0 + hoch) > -0.001) Then
                                    ursprung(1) = sketchPoint.Y
                                Else
                                    ursprung(0) = sketchPoint.X
                                End If
                            End If

                        ElseIf selectedObjectType = swSelectType_e.swSelEDGES Then
                            ' For an edge axis, the start vertex's coordinates from GetPoint,
                            ' indexed 0 to 2, fill the two ursprung components across the face
                            ' normal.
                            axis = axis.GetStartVertex
                            refAxisParams = axis.GetPoint
                            If Not (transformedAxisVec(0) < 0.0001 And transformedAxisVec(0) > -0.001) Then
                                ursprung(1) = refAxisParams(1)
                                ursprung(2) = refAxisParams(2)
                            ElseIf Not (transformedAxisVec(1) < 0.0001 And transformedAxisVec(1) > -0.001) Then
                                ursprung(0) = refAxisParams(0)
                                ursprung(2) = refAxisParams(2)
                            ElseIf Not (transformedAxisVec(2) < 0.0001 And transformedAxisVec(2) > -0.001) Then
                                ursprung(0) = refAxisParams(0)
                                ursprung(1) = refAxisParams(1)
                            End If

                        End If
                        revolveFeatureDef.ReleaseSelectionAccess()
                    End If
                Else
                    'plane Surface
                    transformedAxis = mathPointzAxis.MultiplyTransform(bodyFirst.GetSpecificFeature2.Transform)
                    transformedAxisVec = transformedAxis.ArrayData
                    plane = bodyFirst.GetSpecificFeature2.GetRefPlaneParams
                    refAxisParams = axisBody.GetSpecificFeature2.GetRefAxisParams
                    If Not (transformedAxisVec(0) < 0.0001 And transformedAxisVec(0) > -0.001) Then
                        ursprung(0) = plane(2) * plane(5)
                        ursprung(1) = refAxisParams(4)
                        ursprung(2) = refAxisParams(5)
                        factor_init = CInt(plane(5))
                    ElseIf Not (transformedAxisVec(1) < 0.0001 And transformedAxisVec(1) > -0.001) Then
                        ursprung(0) = refAxisParams(3)
                        ursprung(1) = plane(2) * plane(3)
                        ursprung(2) = refAxisParams(5)
                    ElseIf Not (transformedAxisVec(2) < 0.0001 And transformedAxisVec(2) > -0.001) Then
                        ursprung(0) = refAxisParams(3)
                        ursprung(1) = refAxisParams(4)
                        ursprung(2) = plane(2) * plane(3) * (-1)
                        factor_init = CInt(-1 * plane(8))
                    End If
                End If

                ' The dominant component sets partfaktor and is then overwritten with exactly 1,
                ' so the Abs(...) = 1 tests in the swap loop take the same branch. matrix_index
                ' holds the cyclic axis order: x gives 0, 1, 2; y gives 1, 2, 0; z gives 2, 0, 1.
                If Not (transformedAxisVec(0) < 0.0001 And transformedAxisVec(0) > -0.001) Then
                    If transformedAxisVec(0) < 0 Then
                        partfaktor = 1
                    Else
                        partfaktor = -1
                    End If
                    transformedAxisVec(0) = 1
                    matrix_index(0) = 0
                    matrix_index(1) = 1
                    matrix_index(2) = 2
                    ' x_av and y_av take the two ursprung components lying in the sketch plane,
                    ' with signs set per axis case. Example: normal (0.9998, 0, 0) gives
                    ' partfaktor -1, x_av = -ursprung(2) and y_av = ursprung(1).
                    x_av = ursprung(2) * partfaktor
                    y_av = ursprung(1)
                ElseIf Not (transformedAxisVec(1) < 0.0001 And transformedAxisVec(1) > -0.001) Then
                    If transformedAxisVec(1) < 0 Then
                        partfaktor = 1
                    Else
                        partfaktor = -1
                    End If
                    transformedAxisVec(1) = 1
                    matrix_index(0) = 1
                    matrix_index(1) = 2
                    matrix_index(2) = 0
                    ' Along y, a non-zero gear.beta uses a sign rule that also depends on
                    ' selectbody. It also sets winkel_wickeln to π, which then starts every helix
                    ' on this reused part.
                    If gear.beta = 0 Then
                        x_av = ursprung(0) * partfaktor
                        y_av = ursprung(2)
                    Else
                        If selectbody = True Then
                            x_av = ursprung(0)
                            y_av = ursprung(2) * partfaktor
                        Else
                            x_av = ursprung(0) * (-1)
                            y_av = ursprung(2) * partfaktor * (-1)
                        End If

                        winkel_wickeln = Pi()
                    End If
                ElseIf Not (transformedAxisVec(2) < 0.0001 And transformedAxisVec(2) > -0.001) Then
                    If transformedAxisVec(2) < 0 Then
                        partfaktor = 1
                    Else
                        partfaktor = -1
                    End If
                    transformedAxisVec(2) = 1
                    matrix_index(0) = 2
                    matrix_index(1) = 0
                    matrix_index(2) = 1
                    x_av = ursprung(0) * partfaktor * (-1)
                    y_av = ursprung(1)
                End If

                'Ebenennamen tauschen, wenn eine Ebene senkrecht zur Achse liegt
                For i_num As Integer = 1 To 2
                    ' Of the second and third plane found, one whose normal is exactly parallel to
                    ' the axis is swapped into planeFirstEnd_name. Afterwards axisPlane1_name and
                    ' axisPlane2_name hold the two names later passed to getaxis. The exact
                    ' comparison with 1 only matches planes that are precisely axis-aligned.
                    transformedPlane = mathPointzAxis.MultiplyTransform(refplane(i_num).Transform)
                    planeVec = transformedPlane.ArrayData
                    ' Because the dominant component was forced to exactly 1 above, only one of
                    ' these three branches can run. An exact match of the plane vector then
                    ' decides the swap.
                    If Abs(transformedAxisVec(0)) = 1 Then
                        If Abs(planeVec(0)) = 1 Then
                            Select Case i_num
                                Case 1
                                    tempName = planeFirstEnd_name
                                    planeFirstEnd_name = axisPlane1_name
                                    axisPlane1_name = tempName
                                    Exit For
                                Case 2
                                    tempName = planeFirstEnd_name
                                    planeFirstEnd_name = axisPlane2_name
                                    axisPlane2_name = tempName
                                    Exit For
                            End Select
                        End If
                    ElseIf Abs(transformedAxisVec(1)) = 1 Then
                        If Abs(planeVec(1)) = 1 Then
                            Select Case i_num
                                Case 1
                                    tempName = planeFirstEnd_name
                                    planeFirstEnd_name = axisPlane1_name
                                    axisPlane1_name = tempName
                                    Exit For
                                Case 2
                                    tempName = planeFirstEnd_name
                                    planeFirstEnd_name = axisPlane2_name
                                    axisPlane2_name = tempName
                                    Exit For
                            End Select
                        End If
                    ElseIf Abs(transformedAxisVec(2)) = 1 Then
                        If Abs(planeVec(2)) = 1 Then
                            Select Case i_num
                                Case 1
                                    tempName = planeFirstEnd_name
                                    planeFirstEnd_name = axisPlane1_name
                                    axisPlane1_name = tempName
                                    Exit For
                                Case 2
                                    tempName = planeFirstEnd_name
                                    planeFirstEnd_name = axisPlane2_name
                                    axisPlane2_name = tempName
                                    Exit For
                            End Select
                        End If
                    End If
                Next
            End If

            'Temporäre Bezugsachse definieren
            settgltempaxis(part)

            'bei angewählter Fläche Achse als Bodyachse erzeugen
            If Not newBlank And selectbody Then
                ' For a selected face, the first cylindrical face of the same feature is appended
                ' to the selection, and InsertAxis2 builds an axis through it. The axis is found
                ' as the last feature before the rollback bar. With no cylindrical face, a failed
                ' insert or any exception, axisBody stays or becomes Nothing.
                Try
                    faceFeature = bodyFirst.GetFeature
                    featureFaces = faceFeature.GetFaces
                    For Each featureFace As SldWorks.Face2 In featureFaces
                        surfaceStart = featureFace.GetSurface
                        If surfaceStart.IsCylinder() = True Then

                            Selection = part.SelectionManager
                            selectdata = Selection.CreateSelectData

                            featureFace.select4(True, selectdata)
                            ok = part.InsertAxis2(True)
                            If ok = True Then
                                axisStart = part.FirstFeature
                                Do While axisStart IsNot Nothing
                                    If axisStart.IsRolledBack = True Then
                                        Exit Do        'rollback status, schleife wird verlassen
                                    Else
                                        axisBody = axisStart
                                    End If
                                    axisStart = axisStart.GetNextFeature
                                Loop
                                If Not axisBody.GetTypeName = "RefAxis" Then
                                    axisBody = Nothing
                                End If
                            End If

                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    axisBody = Nothing
                End Try
            ElseIf selectbody Then
                axisBody = Nothing
            End If

            'temporäre Achse verwenden, wenn keine Achse vorhanden ist
            If axisBody Is Nothing And Not newBlank Then
                axisStart = getaxis(part, axisPlane1_name, axisPlane2_name)
            Else
                axisStart = axisBody
            End If

            If newBlank And gear.beta = 0 Then
                axisStart = getaxis(part, axisPlane1_name, axisPlane2_name)
            End If

            ' The profile sketch opens on the first plane of a new blank, on the re-selected datum
            ' plane, or on the selected face itself.
            If newBlank Then
                part.ClearSelection2(True)
                model_doc.SelectByID2(planeFirstEnd_name, "PLANE", 0, 0, 0, False, 0, objCallout, 0)
            ElseIf Not selectbody Then
                part.ClearSelection2(True)
                model_doc.SelectByID2(bodyFirst.name, "PLANE", 0, 0, 0, False, 0, objCallout, 0)
            ElseIf selectbody Then
                bodyFirst.select4(False, selectdata)
            End If

            'Erstes Profil ab Blattebene
            part.SketchManager.InsertSketch(True)

            ' currentsketch is later selected by name as the profile of every swept cut, and as
            ' the first blend profile when there is no front offset.
            currentsketch = part.GetActiveSketch2

            ' The last two arguments are the sketch offsets. On a face they are x_av and y_av
            ' unchanged; otherwise they are multiplied by partfaktor * factor_init. In the
            ' straight y case with partfaktor -1, factor_init becomes -1, so the product is 1.
            ' Example: partfaktor -1 with factor_init 1 turns x_av 0.03 into -0.03.
            If selectbody Then
                profilerzeugen(part, matrix_index, partfaktor, True, x_av, y_av)
            ElseIf gear.beta = 0 And partfaktor = -1 And matrix_index(2) = 0 Then
                factor_init = -1
                profilerzeugen(part, matrix_index, partfaktor, False, x_av * partfaktor * factor_init, y_av * partfaktor * factor_init)
            Else
                profilerzeugen(part, matrix_index, partfaktor, True, x_av * partfaktor * factor_init, y_av * partfaktor * factor_init)
            End If

            If gear.KK = True Then
                tipEndX = gear.KK1array(1).x / 1000
                tipEndY = gear.KK1array(1).y / 1000
            ElseIf gear.hasKopfkantenrundung Then
                tipEndX = gear.KR1array(2).x / 1000
                tipEndY = gear.KR1array(2).y / 1000
            Else
                tipEndX = gear.FL2array(gear.FL2length - 1).x / 1000
                tipEndY = gear.FL2array(gear.FL2length - 1).y / 1000
            End If
            part.SketchManager.InsertSketch(True)   'close Sketchmode

            ' When gear.z is 0, no cut and no pattern is made at all.
            If gear.z > 0 Or gear.z < 0 Then
                If gear.beta = 0 Then
                    ' With auslauf1 above 0 the cut runs both ways, gear.b / 1000 + auslauf2 in
                    ' one direction and auslauf1 in the other; otherwise it runs one way with the
                    ' first depth only. Example: gear.b 20, auslauf2 0.002 and auslauf1 0.003 give
                    ' depths 0.022 and 0.003.
                    If auslauf1 > 0 Then
                        part.FeatureManager.FeatureCut(False, False, False, swEndConditions_e.swEndCondBlind, swEndConditions_e.swEndCondBlind, gear.b / 1000 + auslauf2, auslauf1, False, False, False, False, 0, 0, False, False, False, False, False, False, True)
                    Else
                        part.FeatureManager.FeatureCut(True, False, False, swEndConditions_e.swEndCondBlind, swEndConditions_e.swEndCondBlind, gear.b / 1000 + auslauf2, 0, False, False, False, False, 0, 0, False, False, False, False, False, False, True)
                    End If

                    ' The cut is read back as the first selected object and its first display
                    ' dimension is renamed eA_b. myFeature keeps this cut for the main pattern and
                    ' for savedatatoCAD.
                    Selection = part.SelectionManager
                    myFeature = Selection.GetSelectedObject6(1, -1)
                    If Not myFeature Is Nothing Then
                        partDimension = myFeature.GetFirstDisplayDimension
                        If Not partDimension Is Nothing Then
                            partDimensionDimension = partDimension.GetDimension
                            partDimensionDimension.name = "eA_b"
                        End If
                    End If
                    If fraeserRadius > 0 Then

                        'Endauslauf am Anfang Zahnfuss erstellen
                        If auslaufAnfang = True Then
                            ' The front runout sketch lies on the offset plane made earlier. It
                            ' repeats the profile without the face offsets, always passing x_av
                            ' and y_av unchanged.
                            model_doc.SelectByID2(namePlaneVorne, "PLANE", 0, 0, 0, False, 0, objCallout, 0)

                            part.SketchManager.InsertSketch(True)
                            sketchVorne = part.GetActiveSketch2
                            profilerzeugen(part, matrix_index, partfaktor, False, x_av, y_av)

                            ' The construction line is centred over the FUarray element at
                            ' FUlength / 2, shifted by x_av and y_av. It spans twice fraeserRadius
                            ' in x and sits fraeserRadius above that point. Example: point (0, 22)
                            ' with fraeserRadius 0.003 and zero offsets gives a line from (-0.003,
                            ' 0.025) to (0.003, 0.025).
                            startX = gear.FUarray(gear.FUlength / 2).x / 1000 - fraeserRadius + x_av
                            startY = gear.FUarray(gear.FUlength / 2).y / 1000 + fraeserRadius + y_av
                            startX1 = gear.FUarray(gear.FUlength / 2).x / 1000 + fraeserRadius + x_av
                            startY1 = gear.FUarray(gear.FUlength / 2).y / 1000 + fraeserRadius + y_av
                            milline = part.CreateLine2(startX, startY, 0, startX1, startY1, 0)
                            ' As construction geometry the line forms no profile region, and
                            ' fixing the line and both end points keeps it in place when the
                            ' sketch is solved.
                            milline.ConstructionGeometry = True

                            part.ClearSelection2(True)
                            milline.Select4(True, selectdata)
                            part.SketchAddConstraints("sgFIXED")
                            part.ClearSelection2(True)
                            milline.GetStartPoint2.Select4(True, selectdata)
                            milline.GetEndPoint2.Select4(True, selectdata)

                            part.SketchAddConstraints("sgFIXED")
                            part.SketchManager.InsertSketch(True)
                            ' The profile is revolved through 0.5 π, a quarter turn. The front
                            ' runout passes True as the second argument, and the back runout
                            ' passes False.
                            part.FeatureManager.FeatureRevolveCut(0.5 * Pi(), True, 0, 0, 0, False, True)
                            Selection = part.SelectionManager
                            auslaufFeatureVorne = Selection.GetSelectedObject6(1, -1)

                            ' After the cut, the runout sketch is selected by name and hidden with
                            ' BlankSketch.
                            sketchName = sketchVorne.name
                            ok = part.Extension.SelectByID2(sketchName, "SKETCH", 0, 0, 0, False, 1, objCallout, 0)
                            part.BlankSketch()
                        End If

                        'Endauslauf am Ende Zahnfuss erstellen
                        If auslaufEnde = True Then
                            model_doc.SelectByID2(namePlaneHinten, "PLANE", 0, 0, 0, False, 0, objCallout, 0)

                            part.SketchManager.InsertSketch(True)
                            sketchHinten = part.GetActiveSketch2
                            profilerzeugen(part, matrix_index, partfaktor, False, x_av, y_av)

                            startX = gear.FUarray(gear.FUlength / 2).x / 1000 - fraeserRadius + x_av
                            startY = gear.FUarray(gear.FUlength / 2).y / 1000 + fraeserRadius + y_av
                            startX1 = gear.FUarray(gear.FUlength / 2).x / 1000 + fraeserRadius + x_av
                            startY1 = gear.FUarray(gear.FUlength / 2).y / 1000 + fraeserRadius + y_av

                            milline = part.CreateLine2(startX, startY, 0, startX1, startY1, 0)
                            milline.ConstructionGeometry = True

                            part.ClearSelection2(True)
                            milline.Select4(True, selectdata)
                            part.SketchAddConstraints("sgFIXED")
                            part.ClearSelection2(True)
                            milline.GetStartPoint2.Select4(True, selectdata)
                            milline.GetEndPoint2.Select4(True, selectdata)

                            part.SketchAddConstraints("sgFIXED")
                            part.SketchManager.InsertSketch(True)
                            part.FeatureManager.FeatureRevolveCut(0.5 * Pi(), False, 0, 0, 0, False, True)
                            Selection = part.SelectionManager
                            auslaufFeatureHinten = Selection.GetSelectedObject6(1, -1)

                            sketchName = sketchHinten.name
                            ok = part.Extension.SelectByID2(sketchName, "SKETCH", 0, 0, 0, False, 1, objCallout, 0)
                            part.BlankSketch()
                        End If
                    End If

                    ' The feature selected with mark 4 is patterned around the axis selected with
                    ' mark 1: anz_zaehne instances spaced 2π / Abs(gear.z). Example: Abs(gear.z)
                    ' 24 gives 0.2618 rad, and 24 instances close the full circle.
                    If auslaufAnfang And fraeserRadius > 0 Then
                        ok = part.Extension.SelectByID2(auslaufFeatureVorne.name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)
                        ok = part.Extension.SelectByID2(axisStart.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)
                        part.ActivateSelectedFeature()
                        myPattern = Nothing
                        myfmr = part.FeatureManager
                        myPattern = myfmr.FeatureCircularPattern2(anz_zaehne, 2 * Pi() / Abs(gear.z), False, "PatDir", False)

                        part.ClearSelection2(True)

                        ' In the straight case, setbacktgltempaxis follows each runout pattern as
                        ' well as the main pattern.
                        setbacktgltempaxis(part)  'temp Achse löschen
                    End If

                    If auslaufEnde And fraeserRadius > 0 Then
                        ok = part.Extension.SelectByID2(auslaufFeatureHinten.name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)
                        ok = part.Extension.SelectByID2(axisStart.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)
                        part.ActivateSelectedFeature()
                        myPattern = Nothing
                        myfmr = part.FeatureManager
                        myPattern = myfmr.FeatureCircularPattern2(anz_zaehne, 2 * Pi() / Abs(gear.z), False, "PatDir", False)

                        part.ClearSelection2(True)

                        setbacktgltempaxis(part)  'temp Achse löschen
                    End If
                    ' The main cut is patterned last, so myPattern refers to its pattern when the
                    ' renaming below runs.
                    ok = part.Extension.SelectByID2(myFeature.name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)
                    ok = part.Extension.SelectByID2(axisStart.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)
                    part.ActivateSelectedFeature()
                    myPattern = Nothing
                    myfmr = part.FeatureManager
                    myPattern = myfmr.FeatureCircularPattern2(anz_zaehne, 2 * Pi() / Abs(gear.z), False, "PatDir", False)

                    part.ClearSelection2(True)

                    setbacktgltempaxis(part)  'temp Achse löschen

                    part.ClearSelection2(True)

                    'hier wird das circularpattern Dimensions wegen der Fangfunktionen benötigt
                    If Not myPattern Is Nothing Then
                        partDimension = myPattern.GetFirstDisplayDimension
                        Do While Not partDimension Is Nothing
                            partDimensionDimension = partDimension.GetDimension

                            ' Only dimensions named D1 and D2 on the last pattern are renamed, to
                            ' eA_Anz and eA_Winkel; any other names are left unchanged.
                            If partDimensionDimension.name = "D1" Then
                                partDimensionDimension.name = "eA_Anz"
                            End If
                            If partDimensionDimension.name = "D2" Then
                                partDimensionDimension.name = "eA_Winkel"
                            End If

                            partDimension = myPattern.GetNextDisplayDimension(partDimension)
                        Loop
                    End If
                Else
                    ' A helical new blank is built on the first plane: a fixed circle, a helix on
                    ' it, and a swept cut of the profile along that helix.
                    If newBlank Then
                        ok = model_doc.SelectByID2(planeFirstEnd_name, "PLANE", 0, 0, 0, False, 0, objCallout, 0)

                        part.SketchManager.InsertSketch(True)
                        ' The circle radius is gear.d / 2000, and its dimension is renamed
                        ' eA_dspi. Example: gear.d 60 gives a radius of 0.03.
                        circlesketch = part.SketchManager.CreateCircleByRadius(0, 0, 0, gear.d / 2000)
                        part.AddDimension2(gear.d / 2000, gear.d / 2000, 0)
                        Selection = part.SelectionManager

                        'Attribute an diameter setzen
                        swDimension = Selection.GetSelectedObject6(1, -1).GetDimension
                        swDimension.name = "eA_dspi"
                        part.ClearSelection2(True)

                        circlesketch.GetCenterPoint2.Select4(True, selectdata)
                        part.SketchAddConstraints("sgFIXED")
                        lastsketch = part.GetActiveSketch2

                        ' helixPitch is gear.p_x / 1000 multiplied by Abs(gear.z). Example: p_x
                        ' 9.8 with Abs(gear.z) 20 gives about 0.196.
                        helixPitch = gear.p_x / 1000 * Abs(gear.z)

                        ' The helix direction flag is the inverse of gear.schraegungsrichtung. The
                        ' front runout helix below passes the opposite value again.
                        If Not gear.schraegungsrichtung Then
                            helixRichtung = True
                        Else
                            helixRichtung = False
                        End If
                        activeDoc = SWApp.ActiveDoc
                        ' The helix height is gear.b / 1000 * 1.015, 1.5 percent more than the
                        ' blank depth. Example: gear.b 20 gives 0.0203.
                        activeDoc.InsertHelix(True, helixRichtung, 0, 0, 2, gear.b / 1000 * 1.015, helixPitch, 0, 0, Pi() / 2)

                        ' The helix is read back as the first selected object, and its D3 and D4
                        ' dimensions are renamed eA_Laenge and eA_Pitch.
                        helixFeature = Selection.GetSelectedObject6(1, -1)

                        If Not helixFeature Is Nothing Then
                            partDimension = helixFeature.GetFirstDisplayDimension
                            Do While Not partDimension Is Nothing
                                partDimensionDimension = partDimension.GetDimension

                                If partDimensionDimension.name = "D3" Then
                                    partDimensionDimension.name = "eA_Laenge"
                                End If
                                If partDimensionDimension.name = "D4" Then
                                    partDimensionDimension.name = "eA_Pitch"
                                End If

                                partDimension = helixFeature.GetNextDisplayDimension(partDimension)
                            Loop
                        End If

                        helixName = helixFeature.name
                        sketchName = currentsketch.name
                        ' The profile sketch is selected with mark 1 and the helix, of selection
                        ' type REFERENCECURVES, with mark 2. The swept cut read back afterwards
                        ' becomes myFeature.
                        ok = part.Extension.SelectByID2(sketchName, "SKETCH", 0, 0, 0, False, 1, objCallout, 0)  'Sketch selektiert
                        ok = part.Extension.SelectByID2(helixName, "REFERENCECURVES", 0, 0, 0, True, 2, objCallout, 0)
                        Selection = part.SelectionManager

                        part.FeatureManager.InsertCutSwept3(False, True, 0, False, False, 0, 0, False, 0, 0, 0, 0, False, True, 0, True)

                        myFeature = Selection.GetSelectedObject6(1, -1)
                        sketchName = lastsketch.name
                        ok = part.Extension.SelectByID2(sketchName, "SKETCH", 0, 0, 0, False, 1, objCallout, 0)  'Sketch selektiert
                        ' The circle sketch that carries the helix is hidden after the sweep.
                        part.BlankSketch()
                    ElseIf Not auslaufAnfang And Not auslaufEnde Then
                        helixPitch = gear.p_x / 1000 * Abs(gear.z)
                        If Not gear.schraegungsrichtung Then
                            helixRichtung = True
                        Else
                            helixRichtung = False
                        End If

                        bodyFirst.select4(False, selectdata)
                        part.SketchManager.InsertSketch(True)

                        If selectbody Then
                            circlesketch = part.SketchManager.CreateCircleByRadius(x_av, y_av, 0, gear.d / 2000)
                        Else
                            circlesketch = part.SketchManager.CreateCircleByRadius(x_av * partfaktor * factor_init, y_av * partfaktor * factor_init, 0, gear.d / 2000)
                        End If

                        part.AddDimension2(gear.d / 2000, gear.d / 2000, 0)
                        Selection = part.SelectionManager

                        'Attribute an diameter setzen
                        swDimension = Selection.GetSelectedObject6(1, -1).GetDimension
                        swDimension.name = "eA_dspi"
                        part.ClearSelection2(True)
                        circlesketch.GetCenterPoint2.Select4(True, selectdata)
                        part.SketchAddConstraints("sgFIXED")
                        lastsketch = part.GetActiveSketch2
                        activeDoc = SWApp.ActiveDoc
                        activeDoc.InsertHelix(True, helixRichtung, 0, 0, 2, gear.b / 1000 * 1.015, helixPitch, 0, 0, winkel_wickeln)

                        helixFeature = Selection.GetSelectedObject6(1, -1)

                        If Not helixFeature Is Nothing Then
                            partDimension = helixFeature.GetFirstDisplayDimension
                            Do While Not partDimension Is Nothing
                                partDimensionDimension = partDimension.GetDimension

                                If partDimensionDimension.name = "D3" Then
                                    partDimensionDimension.name = "eA_Laenge"
                                End If
                                If partDimensionDimension.name = "D4" Then
                                    partDimensionDimension.name = "eA_Pitch"
                                End If

                                partDimension = helixFeature.GetNextDisplayDimension(partDimension)
                            Loop
                        End If

                        helixName = helixFeature.name
                        sketchName = currentsketch.name
                        ok = part.Extension.SelectByID2(sketchName, "SKETCH", 0, 0, 0, False, 1, objCallout, 0)  'Sketch selektiert
                        ok = part.Extension.SelectByID2(helixName, "REFERENCECURVES", 0, 0, 0, True, 2, objCallout, 0)
                        Selection = part.SelectionManager

                        part.FeatureManager.InsertCutSwept3(False, True, 0, False, False, 0, 0, False, 0, 0, 0, 0, False, True, 0, True)

                        myFeature = Selection.GetSelectedObject6(1, -1)
                        sketchName = lastsketch.name

                        ok = part.Extension.SelectByID2(sketchName, "SKETCH", 0, 0, 0, False, 1, objCallout, 0)  'Sketch selektiert
                        part.BlankSketch()
                    Else
                        helixPitch = gear.p_x / 1000 * Abs(gear.z)
                        If Not gear.schraegungsrichtung Then
                            helixRichtung = True
                        Else
                            helixRichtung = False
                        End If
                        ' anzahlProfile is the integer part of fraeserRadius * 100, capped at 20,
                        ' and sets how many intermediate sketches each runout blend gets. Example:
                        ' 0.05 gives 5, and 0.25 gives 25, which is capped to 20. Below 0.01 it is
                        ' 0, so no intermediate sketch is made.
                        anzahlProfile = CInt(Int(fraeserRadius * 100))
                        maxProfile = 20
                        If anzahlProfile > maxProfile Then
                            anzahlProfile = maxProfile
                        End If

                        If auslaufAnfang Then
                            ' With a front offset, a short spiral cut is made first. Its helix has
                            ' height auslauf1, False as the first argument and the opposite
                            ' direction flag.
                            If auslauf1 > 0 Then
                                bodyFirst.select4(False, selectdata)
                                part.SketchManager.InsertSketch(True)
                                If selectbody Then
                                    circlesketch = part.SketchManager.CreateCircleByRadius(x_av, y_av, 0, gear.d / 2000)
                                Else
                                    circlesketch = part.SketchManager.CreateCircleByRadius(x_av * partfaktor * factor_init, y_av * partfaktor * factor_init, 0, gear.d / 2000)
                                End If
                                part.ClearSelection2(True)
                                circlesketch.GetCenterPoint2.Select4(True, selectdata)
                                part.SketchAddConstraints("sgFIXED")
                                lastsketch = part.GetActiveSketch2
                                activeDoc = SWApp.ActiveDoc
                                activeDoc.InsertHelix(False, Not helixRichtung, 0, 0, 2, auslauf1, helixPitch, 0, 0, winkel_wickeln)

                                helixFeature = Selection.GetSelectedObject6(1, -1)
                                helixName = helixFeature.name
                                sketchName = currentsketch.name
                                ok = part.Extension.SelectByID2(sketchName, "SKETCH", 0, 0, 0, False, 1, objCallout, 0)
                                ok = part.Extension.SelectByID2(helixName, "REFERENCECURVES", 0, 0, 0, True, 2, objCallout, 0)
                                spiralFeature = part.FeatureManager.InsertCutSwept3(False, False, 3, False, False, 0, 0, False, 0, 0, 0, 0, False, True, 0, True)
                                sketchName = lastsketch.name
                                ok = part.Extension.SelectByID2(sketchName, "SKETCH", 0, 0, 0, False, 1, objCallout, 0)
                                part.BlankSketch()

                                If fraeserRadius > 0 Then
                                    If gear.tool_index = 2 Then
                                        ' OffsetSplines computes the spiral centreline from a
                                        ' start height: gear.StartKonstruierteEvolvente.y / 1000
                                        ' when tool_index is 2, otherwise the y of the middle
                                        ' FUarray element. The front runout passes partfaktor
                                        ' negated, and the back runout passes it unchanged.
                                        OffsetSplines.SpiralberechnungAnfangFuss(gear.StartKonstruierteEvolvente.y / 1000, helixPitch, fraeserRadius, gear.schraegungsrichtung, offsetSpline, auslauf1, partfaktor * -1, matrix_index, selectbody)
                                    Else
                                        OffsetSplines.SpiralberechnungAnfangFuss(gear.FUarray(gear.FUlength / 2).y / 1000, helixPitch, fraeserRadius, gear.schraegungsrichtung, offsetSpline, auslauf1, partfaktor * -1, matrix_index, selectbody)
                                    End If

                                    ' Each computed row is shifted into model coordinates. Which
                                    ' of ursprung, x_av and y_av is added to which coordinate
                                    ' follows the axis case in matrix_index, and along y it also
                                    ' depends on selectbody. Example in the x case: the row
                                    ' (0.001, 0.02, 0.003) with ursprung(0) 0.1, y_av 0.05 and
                                    ' x_av * partfaktor 0.01 becomes (0.101, 0.07, 0.013).
                                    ReDim splinePoints(offsetSpline.Length - 1)
                                    For idxSpline As Double = 0 To offsetSpline.Length / 3 - 1
                                        If matrix_index(0) = 0 Then
                                            splinePoints(idxSpline * 3) = offsetSpline(idxSpline, 0) + ursprung(0)
                                            splinePoints(idxSpline * 3 + 1) = offsetSpline(idxSpline, 1) + y_av
                                            splinePoints(idxSpline * 3 + 2) = offsetSpline(idxSpline, 2) + x_av * partfaktor
                                        ElseIf matrix_index(1) = 0 Then
                                            splinePoints(idxSpline * 3) = offsetSpline(idxSpline, 0) + x_av * partfaktor * -1
                                            splinePoints(idxSpline * 3 + 1) = offsetSpline(idxSpline, 1) + y_av
                                            splinePoints(idxSpline * 3 + 2) = offsetSpline(idxSpline, 2) + ursprung(2)
                                        ElseIf matrix_index(2) = 0 Then
                                            If selectbody Then
                                                splinePoints(idxSpline * 3) = offsetSpline(idxSpline, 0) + x_av
                                                splinePoints(idxSpline * 3 + 1) = offsetSpline(idxSpline, 1) + ursprung(1)
                                                splinePoints(idxSpline * 3 + 2) = offsetSpline(idxSpline, 2) + y_av * partfaktor
                                            Else
                                                splinePoints(idxSpline * 3) = offsetSpline(idxSpline, 0) - x_av
                                                splinePoints(idxSpline * 3 + 1) = offsetSpline(idxSpline, 1) - ursprung(1)
                                                splinePoints(idxSpline * 3 + 2) = offsetSpline(idxSpline, 2) + y_av * partfaktor * -1
                                            End If
                                        End If
                                    Next

                                    ' A 3D sketch holds the fixed centreline spline.
                                    ' spiralpathsplines keeps that sketch so the blend can select
                                    ' it by name.
                                    part.SketchManager.Insert3DSketch(True)
                                    spiralpathsplines = part.SketchManager.ActiveSketch
                                    ' The first Fix(auslauf1 * 1000) points are dropped. Example:
                                    ' 20 points, or 60 values, with auslauf1 0.005 skip 15 values
                                    ' and keep 45, so the shortened spline starts 5 points later.
                                    ReDim splinePointsKurz(splinePoints.Length - 3 - Fix(auslauf1 * 1000) * 3 + 2)
                                    For idxKurz As Double = Fix(auslauf1 * 1000) * 3 To splinePoints.Length - 1
                                        splinePointsKurz(idxKurz - Fix(auslauf1 * 1000) * 3) = splinePoints(idxKurz)
                                    Next
                                    sketchsegments(0) = part.CreateSpline(splinePointsKurz)
                                    part.ClearSelection2(True)
                                    sketchsegments(0).Select4(True, selectdata)
                                    part.SketchAddConstraints("sgFIXED")
                                    part.SketchManager.Insert3DSketch(True)
                                    part.ClearSelection2(True)

                                    ' A sketch on the front plane takes the edges of the spiral
                                    ' cut's planar face whose root coordinate along the axis lies
                                    ' within 0.0001 of the first shortened spline point. When no
                                    ' face matches, nothing is selected for SketchUseEdge.
                                    model_doc.SelectByID2(namePlaneVorne, "PLANE", 0, 0, 0, False, 0, objCallout, 0)
                                    part.SketchManager.InsertSketch(True)
                                    sketchVorne = part.GetActiveSketch2
                                    faceArray = spiralFeature.GetFaces
                                    For Each faceVorne As Object In faceArray
                                        surfaceStart = faceVorne.GetSurface
                                        If surfaceStart.IsPlane Then
                                            plane = surfaceStart.PlaneParams
                                            If plane(3 + matrix_index(0)) < splinePointsKurz(matrix_index(0)) + 0.0001 And plane(3 + matrix_index(0)) > splinePointsKurz(matrix_index(0)) - 0.0001 Then
                                                part.ClearSelection2(True)
                                                selectdata.Mark = 0
                                                faceVorne.select4(True, selectdata)
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    ' Each converted segment has its on-edge relation deleted.
                                    ' This detaches the sketch from the spiral cut, which is
                                    ' suppressed while the blend is patterned.
                                    ok = part.SketchManager.SketchUseEdge(True)
                                    sketchSegmentArray = sketchVorne.GetSketchSegments
                                    For Each segmentVorne As SldWorks.SketchSegment In sketchSegmentArray
                                        segmentVorne.Select4(True, selectdata)
                                        part.SketchConstraintsDel(0, "sgOFFSETEDGE")
                                        part.ClearSelection2(True)
                                    Next
                                    part.SketchManager.InsertSketch(True)
                                    part.ClearSelection2(True)

                                    ' profilAnteil steps through 1 / anzahlProfile, 2 /
                                    ' anzahlProfile and so on up to 1, one value per intermediate
                                    ' sketch from profilErzeugenFraeser. Example: 5 profiles give
                                    ' 0.2, 0.4, 0.6, 0.8 and 1.0, up to rounding.
                                    profilAnteil = 0
                                    profilSchritt = 1 / anzahlProfile
                                    ReDim profileVorne(anzahlProfile)
                                    For profilIndex As Integer = 0 To anzahlProfile - 1
                                        profilAnteil += profilSchritt
                                        profileVorne(profilIndex) = OffsetSplines.profilErzeugenFraeser(part, matrix_index, helixPitch, auslauf1, partfaktor * -1, profilAnteil, True, selectbody, ursprung, x_av, y_av)
                                    Next
                                    ' The face sketch and then the intermediate sketches are
                                    ' selected in order with mark 1, and the spline sketch with
                                    ' mark 2. InsertCutBlend builds the front runout cut from
                                    ' them.
                                    model_doc.SelectByID2(sketchVorne.name, "SKETCH", 0, 0, 0, False, 1, objCallout, 0)
                                    For profilIndex As Integer = 0 To anzahlProfile - 1
                                        model_doc.SelectByID2(profileVorne(profilIndex).name, "SKETCH", 0, 0, 0, True, 1, objCallout, 0)
                                    Next
                                    model_doc.SelectByID2(spiralpathsplines.name, "SKETCH", 0, 0, 0, True, 2, Nothing, 0)
                                    myfmr = part.FeatureManager
                                    auslaufFeatureVorne = myfmr.InsertCutBlend(False, True, False, 1, 0, 0, False, 0, 0, 0, True, True)

                                    ' ReorderFeature moves the first named feature after the
                                    ' second. The spiral cut is suppressed, moved after the blend,
                                    ' kept suppressed while the blend is patterned, then moved
                                    ' after that pattern and unsuppressed.
                                    part.Extension.SelectByID2(spiralFeature.name, "BODYFEATURE", 0, 0, 0, False, 0, Nothing, 0)
                                    part.EditSuppress2()
                                    part.ReorderFeature(spiralFeature.name, auslaufFeatureVorne.name)
                                    ok = part.Extension.SelectByID2(auslaufFeatureVorne.name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)
                                    ok = part.Extension.SelectByID2(axisStart.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)
                                    part.ActivateSelectedFeature()
                                    myPattern = Nothing
                                    myfmr = part.FeatureManager
                                    ' The runout blend patterns pass "NULL" as the name and True
                                    ' as the last argument, unlike the main patterns.
                                    myPattern = myfmr.FeatureCircularPattern2(anz_zaehne, 2 * Pi() / Abs(gear.z), False, "NULL", True)
                                    part.ReorderFeature(spiralFeature.name, myPattern.name)
                                    part.Extension.SelectByID2(spiralFeature.name, "BODYFEATURE", 0, 0, 0, False, 0, Nothing, 0)
                                    part.EditUnsuppress2()
                                End If
                                ' The spiral cut is patterned on its own afterwards, with the same
                                ' count and spacing.
                                ok = part.Extension.SelectByID2(spiralFeature.name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)
                                ok = part.Extension.SelectByID2(axisStart.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)
                                part.ActivateSelectedFeature()
                                myPattern = Nothing
                                myfmr = part.FeatureManager
                                myPattern = myfmr.FeatureCircularPattern2(anz_zaehne, 2 * Pi() / Abs(gear.z), False, "NULL", False)
                            ElseIf fraeserRadius > 0 Then
                                If gear.tool_index = 2 Then
                                    OffsetSplines.SpiralberechnungAnfangFuss(gear.StartKonstruierteEvolvente.y / 1000, helixPitch, fraeserRadius, gear.schraegungsrichtung, offsetSpline, auslauf1, partfaktor * -1, matrix_index, selectbody)
                                Else
                                    OffsetSplines.SpiralberechnungAnfangFuss(gear.FUarray(gear.FUlength / 2).y / 1000, helixPitch, fraeserRadius, gear.schraegungsrichtung, offsetSpline, auslauf1, partfaktor * -1, matrix_index, selectbody)
                                End If

                                ReDim splinePoints(offsetSpline.Length - 1)
                                For idxSpline As Double = 0 To offsetSpline.Length / 3 - 1
                                    If matrix_index(0) = 0 Then
                                        splinePoints(idxSpline * 3) = offsetSpline(idxSpline, 0) + ursprung(0)
                                        splinePoints(idxSpline * 3 + 1) = offsetSpline(idxSpline, 1) + y_av
                                        splinePoints(idxSpline * 3 + 2) = offsetSpline(idxSpline, 2) + x_av * partfaktor
                                    ElseIf matrix_index(1) = 0 Then
                                        splinePoints(idxSpline * 3) = offsetSpline(idxSpline, 0) + x_av * partfaktor * -1
                                        splinePoints(idxSpline * 3 + 1) = offsetSpline(idxSpline, 1) + y_av
                                        splinePoints(idxSpline * 3 + 2) = offsetSpline(idxSpline, 2) + ursprung(2)
                                    ElseIf matrix_index(2) = 0 Then
                                        If selectbody Then
                                            splinePoints(idxSpline * 3) = offsetSpline(idxSpline, 0) + x_av
                                            splinePoints(idxSpline * 3 + 1) = offsetSpline(idxSpline, 1) + ursprung(1)
                                            splinePoints(idxSpline * 3 + 2) = offsetSpline(idxSpline, 2) + y_av * partfaktor
                                        Else
                                            splinePoints(idxSpline * 3) = offsetSpline(idxSpline, 0) - x_av
                                            splinePoints(idxSpline * 3 + 1) = offsetSpline(idxSpline, 1) - ursprung(1)
                                            splinePoints(idxSpline * 3 + 2) = offsetSpline(idxSpline, 2) + y_av * partfaktor * -1
                                        End If
                                    End If
                                Next

                                part.SketchManager.Insert3DSketch(True)
                                spiralpathsplines = part.SketchManager.ActiveSketch
                                sketchsegments(0) = part.CreateSpline(splinePoints)
                                part.ClearSelection2(True)
                                sketchsegments(0).Select4(True, selectdata)
                                part.SketchAddConstraints("sgFIXED")
                                part.SketchManager.Insert3DSketch(True)
                                part.ClearSelection2(True)

                                profilAnteil = 0
                                profilSchritt = 1 / anzahlProfile
                                ReDim profileVorne(anzahlProfile)
                                For profilIndex As Integer = 0 To anzahlProfile - 1
                                    profilAnteil += profilSchritt
                                    profileVorne(profilIndex) = OffsetSplines.profilErzeugenFraeser(part, matrix_index, helixPitch, auslauf1, partfaktor * -1, profilAnteil, True, selectbody, ursprung, x_av, y_av)
                                Next
                                model_doc.SelectByID2(currentsketch.name, "SKETCH", 0, 0, 0, False, 1, objCallout, 0)
                                For profilIndex As Integer = 0 To anzahlProfile - 1
                                    model_doc.SelectByID2(profileVorne(profilIndex).name, "SKETCH", 0, 0, 0, True, 1, objCallout, 0)
                                Next
                                model_doc.SelectByID2(spiralpathsplines.name, "SKETCH", 0, 0, 0, True, 2, Nothing, 0)
                                myfmr = part.FeatureManager
                                auslaufFeatureVorne = myfmr.InsertCutBlend(False, True, False, 1, 0, 0, False, 0, 0, 0, True, True)
                                part.ClearSelection2(True)
                                ok = part.Extension.SelectByID2(auslaufFeatureVorne.name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)
                                ok = part.Extension.SelectByID2(axisStart.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)
                                part.ActivateSelectedFeature()
                                myPattern = Nothing
                                myfmr = part.FeatureManager
                                myPattern = myfmr.FeatureCircularPattern2(anz_zaehne, 2 * Pi() / Abs(gear.z), False, "NULL", True)
                            End If
                        End If

                        ' The main helix and swept cut follow for every runout combination. The
                        ' height gear.b / 1000 + auslauf2 reaches the back runout plane. Example:
                        ' gear.b 20 and auslauf2 0.002 give 0.022.
                        part.ClearSelection2(True)
                        bodyFirst.select4(False, selectdata)
                        part.SketchManager.InsertSketch(True)
                        If selectbody Then
                            circlesketch = part.SketchManager.CreateCircleByRadius(x_av, y_av, 0, gear.d / 2000)
                        Else
                            circlesketch = part.SketchManager.CreateCircleByRadius(x_av * partfaktor * factor_init, y_av * partfaktor * factor_init, 0, gear.d / 2000)
                        End If
                        part.AddDimension2(gear.d / 2000, gear.d / 2000, 0)
                        Selection = part.SelectionManager

                        'Attribute an diameter setzen
                        swDimension = Selection.GetSelectedObject6(1, -1).GetDimension
                        swDimension.name = "eA_dspi"
                        part.ClearSelection2(True)
                        circlesketch.GetCenterPoint2.Select4(True, selectdata)
                        part.SketchAddConstraints("sgFIXED")
                        lastsketch = part.GetActiveSketch2
                        activeDoc = SWApp.ActiveDoc
                        activeDoc.InsertHelix(True, helixRichtung, 0, 0, 2, gear.b / 1000 + auslauf2, helixPitch, 0, 0, winkel_wickeln)

                        helixFeature = Selection.GetSelectedObject6(1, -1)

                        If Not helixFeature Is Nothing Then
                            partDimension = helixFeature.GetFirstDisplayDimension
                            Do While Not partDimension Is Nothing
                                partDimensionDimension = partDimension.GetDimension

                                If partDimensionDimension.name = "D3" Then
                                    partDimensionDimension.name = "eA_Laenge"
                                End If
                                If partDimensionDimension.name = "D4" Then
                                    partDimensionDimension.name = "eA_Pitch"
                                End If

                                partDimension = helixFeature.GetNextDisplayDimension(partDimension)
                            Loop
                        End If

                        helixName = helixFeature.name
                        sketchName = currentsketch.name
                        ok = part.Extension.SelectByID2(sketchName, "SKETCH", 0, 0, 0, False, 1, objCallout, 0)  'Sketch selektiert
                        ok = part.Extension.SelectByID2(helixName, "REFERENCECURVES", 0, 0, 0, True, 2, objCallout, 0)
                        myFeature = part.FeatureManager.InsertCutSwept3(False, True, 0, False, False, 0, 0, False, 0, 0, 0, 0, False, True, 0, True)
                        sketchName = lastsketch.name
                        ok = part.Extension.SelectByID2(sketchName, "SKETCH", 0, 0, 0, False, 1, objCallout, 0)  'Sketch selektiert
                        part.BlankSketch()

                        ' The back runout computes its spline at the total length gear.b / 1000 +
                        ' auslauf2 and passes partfaktor unchanged.
                        If auslaufEnde And fraeserRadius > 0 Then
                            If gear.tool_index = 2 Then
                                OffsetSplines.SpiralberechnungEndeFuss(gear.StartKonstruierteEvolvente.y / 1000, helixPitch, fraeserRadius, gear.schraegungsrichtung, offsetSpline, gear.b / 1000 + auslauf2, partfaktor, matrix_index, selectbody)
                            Else
                                OffsetSplines.SpiralberechnungEndeFuss(gear.FUarray(gear.FUlength / 2).y / 1000, helixPitch, fraeserRadius, gear.schraegungsrichtung, offsetSpline, gear.b / 1000 + auslauf2, partfaktor, matrix_index, selectbody)
                            End If

                            ReDim splinePoints(offsetSpline.Length - 1)
                            For idxSpline As Double = 0 To offsetSpline.Length / 3 - 1
                                If matrix_index(0) = 0 Then
                                    splinePoints(idxSpline * 3) = offsetSpline(idxSpline, 0) + ursprung(0)
                                    splinePoints(idxSpline * 3 + 1) = offsetSpline(idxSpline, 1) + y_av
                                    splinePoints(idxSpline * 3 + 2) = offsetSpline(idxSpline, 2) + x_av * partfaktor
                                ElseIf matrix_index(1) = 0 Then
                                    splinePoints(idxSpline * 3) = offsetSpline(idxSpline, 0) + x_av * partfaktor * -1
                                    splinePoints(idxSpline * 3 + 1) = offsetSpline(idxSpline, 1) + y_av
                                    splinePoints(idxSpline * 3 + 2) = offsetSpline(idxSpline, 2) + ursprung(2)
                                ElseIf matrix_index(2) = 0 Then
                                    If selectbody Then
                                        splinePoints(idxSpline * 3) = offsetSpline(idxSpline, 0) + x_av
                                        splinePoints(idxSpline * 3 + 1) = offsetSpline(idxSpline, 1) + ursprung(1)
                                        splinePoints(idxSpline * 3 + 2) = offsetSpline(idxSpline, 2) + y_av * partfaktor
                                    Else
                                        splinePoints(idxSpline * 3) = offsetSpline(idxSpline, 0) - x_av
                                        splinePoints(idxSpline * 3 + 1) = offsetSpline(idxSpline, 1) - ursprung(1)
                                        splinePoints(idxSpline * 3 + 2) = offsetSpline(idxSpline, 2) + y_av * partfaktor * -1
                                    End If
                                End If
                            Next

                            part.SketchManager.Insert3DSketch(True)
                            spiralpathsplines = part.SketchManager.ActiveSketch
                            ' The first Fix(auslauf2 * 1000 + gear.b) points are dropped. Example:
                            ' auslauf2 0.002 and gear.b 20 skip 22 points, or 66 values; from 30
                            ' points, 8 remain.
                            ReDim splinePointsKurz(splinePoints.Length - 3 - Fix(auslauf2 * 1000 + gear.b) * 3 + 2)
                            For idxKurz As Double = Fix(auslauf2 * 1000 + gear.b) * 3 To splinePoints.Length - 1
                                splinePointsKurz(idxKurz - Fix(auslauf2 * 1000 + gear.b) * 3) = splinePoints(idxKurz)
                            Next
                            sketchsegments(0) = part.CreateSpline(splinePointsKurz)
                            part.ClearSelection2(True)
                            sketchsegments(0).Select4(True, selectdata)
                            part.SketchAddConstraints("sgFIXED")
                            part.SketchManager.Insert3DSketch(True)
                            part.ClearSelection2(True)

                            model_doc.SelectByID2(namePlaneHinten, "PLANE", 0, 0, 0, False, 0, objCallout, 0)
                            part.SketchManager.InsertSketch(True)
                            sketchHinten = part.GetActiveSketch2
                            ' The face matched for the back sketch belongs to the main swept cut
                            ' myFeature, not to a separate spiral cut.
                            faceArray = myFeature.GetFaces
                            For Each faceHinten As Object In faceArray
                                surfaceStart = faceHinten.GetSurface
                                If surfaceStart.IsPlane Then
                                    plane = surfaceStart.PlaneParams
                                    If plane(3 + matrix_index(0)) < splinePointsKurz(matrix_index(0)) + 0.0001 And plane(3 + matrix_index(0)) > splinePointsKurz(matrix_index(0)) - 0.0001 Then
                                        part.ClearSelection2(True)
                                        selectdata.Mark = 0
                                        faceHinten.select4(True, selectdata)
                                        Exit For
                                    End If
                                End If
                            Next
                            part.SketchManager.SketchUseEdge(True)
                            sketchSegmentArray = sketchHinten.GetSketchSegments
                            For Each segmentHinten As SldWorks.SketchSegment In sketchSegmentArray
                                segmentHinten.Select4(True, selectdata)
                                part.SketchConstraintsDel(0, "sgOFFSETEDGE")
                                part.ClearSelection2(True)
                            Next
                            part.SketchManager.InsertSketch(True)

                            profilAnteil = 0
                            profilSchritt = 1 / anzahlProfile
                            ReDim profileHinten(anzahlProfile)
                            For profilIndex As Integer = 0 To anzahlProfile - 1
                                profilAnteil += profilSchritt
                                ' The back profiles pass False where the front ones pass True,
                                ' together with the total length and the unchanged partfaktor.
                                profileHinten(profilIndex) = OffsetSplines.profilErzeugenFraeser(part, matrix_index, helixPitch, gear.b / 1000 + auslauf2, partfaktor, profilAnteil, False, selectbody, ursprung, x_av, y_av)
                            Next
                            model_doc.SelectByID2(sketchHinten.name, "SKETCH", 0, 0, 0, False, 1, objCallout, 0)
                            For profilIndex As Integer = 0 To anzahlProfile - 1
                                model_doc.SelectByID2(profileHinten(profilIndex).name, "SKETCH", 0, 0, 0, True, 1, objCallout, 0)
                            Next
                            model_doc.SelectByID2(spiralpathsplines.name, "SKETCH", 0, 0, 0, True, 2, Nothing, 0)
                            myfmr = part.FeatureManager
                            auslaufFeatureHinten = myfmr.InsertCutBlend(False, True, False, 1, 0, 0, False, 0, 0, 0, True, True)
                        End If
                    End If

                    ' The temporary axis is set up again before the helical patterns.
                    settgltempaxis(part)

                    ' VB evaluates Not before And and And before Or, so this branch runs for a new
                    ' blank, or for a reused part with neither runout.
                    If newBlank Or Not auslaufAnfang And Not auslaufEnde Then
                        If newBlank Then
                            ' A helical new blank gets its axis from getaxis only here.
                            axisStart = getaxis(part, axisPlane1_name, axisPlane2_name)
                        End If
                        ok = part.Extension.SelectByID2(myFeature.name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)
                        ok = part.Extension.SelectByID2(axisStart.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)
                        part.ActivateSelectedFeature()
                        ' Here the third argument is True, while every other pattern call passes
                        ' False. Afterwards the axis is selected with mark 2 and hidden with
                        ' BlankRefGeom.
                        myPattern = part.FeatureManager.FeatureCircularPattern2(anz_zaehne, 2 * Pi() / Abs(gear.z), True, "NULL", False)
                        setbacktgltempaxis(part)  'temp Achse löschen
                        ok = part.Extension.SelectByID2(axisStart.name, "AXIS", 0, 0, 0, True, 2, Nothing, 0)
                        part.BlankRefGeom()
                        part.ClearSelection2(True)

                        'hier wird das circularpattern Dimensions wegen der Fangfunktionen benötigt
                        If Not myPattern Is Nothing Then
                            partDimension = myPattern.GetFirstDisplayDimension
                            Do While Not partDimension Is Nothing
                                partDimensionDimension = partDimension.GetDimension

                                If partDimensionDimension.name = "D1" Then
                                    partDimensionDimension.name = "eA_Anz"
                                End If
                                If partDimensionDimension.name = "D2" Then
                                    partDimensionDimension.name = "eA_Winkel"
                                End If

                                partDimension = myPattern.GetNextDisplayDimension(partDimension)
                            Loop
                        End If
                    Else
                        ' With runouts on a reused part, the back runout is patterned before the
                        ' main cut, using the same suppress and reorder sequence as the front
                        ' spiral cut.
                        part.ClearSelection2(True)

                        If auslaufEnde And fraeserRadius > 0 Then
                            part.Extension.SelectByID2(myFeature.name, "BODYFEATURE", 0, 0, 0, False, 0, Nothing, 0)
                            part.EditSuppress2()

                            part.ReorderFeature(myFeature.name, auslaufFeatureHinten.name)
                            ok = part.Extension.SelectByID2(auslaufFeatureHinten.name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)
                            ok = part.Extension.SelectByID2(axisStart.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)
                            part.ActivateSelectedFeature()

                            myPattern = Nothing
                            myfmr = part.FeatureManager
                            myPattern = myfmr.FeatureCircularPattern2(anz_zaehne, 2 * Pi() / Abs(gear.z), False, "NULL", True)

                            ' The main swept cut is moved behind the runout pattern and
                            ' unsuppressed, and only then patterned itself.
                            part.ReorderFeature(myFeature.name, myPattern.name)

                            'suppress von der Spirale aufheben
                            part.Extension.SelectByID2(myFeature.name, "BODYFEATURE", 0, 0, 0, False, 0, Nothing, 0)
                            part.EditUnsuppress2()
                        End If
                        ok = part.Extension.SelectByID2(myFeature.name, "BODYFEATURE", 0, 0, 0, False, 4, Nothing, 0)
                        ok = part.Extension.SelectByID2(axisStart.name, "AXIS", 0, 0, 0, True, 1, Nothing, 0)
                        part.ActivateSelectedFeature()
                        myPattern = Nothing
                        myfmr = part.FeatureManager
                        myPattern = myfmr.FeatureCircularPattern2(anz_zaehne, 2 * Pi() / Abs(gear.z), False, "PatDir", False)

                        part.ClearSelection2(True)
                        setbacktgltempaxis(part)  'temp Achse löschen

                        part.ClearSelection2(True)
                        'hier wird das circularpattern Dimensions wegen der Fangfunktionen benötigt
                        If Not myPattern Is Nothing Then
                            ' The renaming again applies only to the last pattern, the one of the
                            ' main swept cut.
                            partDimension = myPattern.GetFirstDisplayDimension
                            Do While Not partDimension Is Nothing
                                partDimensionDimension = partDimension.GetDimension

                                If partDimensionDimension.name = "D1" Then
                                    partDimensionDimension.name = "eA_Anz"
                                End If
                                If partDimensionDimension.name = "D2" Then
                                    partDimensionDimension.name = "eA_Winkel"
                                End If

                                partDimension = myPattern.GetNextDisplayDimension(partDimension)
                            Loop
                        End If
                    End If
                End If
            End If

            'bei neuem Part mit Innendurchmesser Bohrung schneiden
            If gear.Innendurchmesser <> 0 And gear.z > 0 And newBlank Then
                ' A new blank with positive gear.z and a non-zero Innendurchmesser gets a
                ' through-all cut of radius Innendurchmesser / 2000, with its dimension renamed
                ' eA_di. Negative gear.z already had its inner circle in the blank sketch.
                ' Example: Innendurchmesser 20 gives a radius of 0.01.
                ok = model_doc.SelectByID2(planeFirstEnd_name, "PLANE", 0, 0, 0, False, 0, objCallout, 0)
                part.SketchManager.InsertSketch(True)
                part.SketchManager.CreateCircleByRadius(0, 0, 0, gear.Innendurchmesser / 2000)
                part.AddDimension2(0, gear.Innendurchmesser / 2000, gear.Innendurchmesser / 2000)
                Selection = part.SelectionManager
                e_dimzw = Selection.GetSelectedObject6(1, -1).GetDimension
                e_dimzw.name = "eA_di"
                part.FeatureManager.FeatureCut(True, False, False, swEndConditions_e.swEndCondThroughAll, 0, 0, 0, False, False, False, False, 0, 0, False, False, False, False, False, False, True)
                part.ClearSelection2(True)
            End If

            'Berechnungsdaten als Attribut am Feature ablegen
            savedatatoCAD(part, myFeature, gear.XML_Data)

            ' These calls restore the sketch and preference state changed at the start, and clear
            ' the selection.
            part.SketchManager.AddToDB = False
            setpreftoggle()
            part.ClearSelection2(True)
        Catch ex As Exception
            ' Err.Description and Err.Number reflect the caught exception. AddToDB and the
            ' preferences are restored here as on the normal path.
            MsgBox("Error: " & Err.Description & ", Errornummer: " & Err.Number, , msgboxHeadline)
            part.SketchManager.AddToDB = False
            setpreftoggle()
        End Try

        '--------------------------------
        'Memory clearing
        If Not part Is Nothing Then
            ' Each reference still held is released once with ReleaseComObject and set to Nothing.
            ' IsComObject skips values that are not COM wrappers.
            If Runtime.InteropServices.Marshal.IsComObject(part) Then Runtime.InteropServices.Marshal.ReleaseComObject(part)
            part = Nothing
        End If

        ' Selection holds the SelectionManager last assigned, the one of the part that was built.
        If Not Selection Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(Selection) Then Runtime.InteropServices.Marshal.ReleaseComObject(Selection)
            Selection = Nothing
        End If

        ' bodyFirst holds the reused datum plane or face; it is Nothing for a new blank and is
        ' then skipped.
        If Not bodyFirst Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(bodyFirst) Then Runtime.InteropServices.Marshal.ReleaseComObject(bodyFirst)
            bodyFirst = Nothing
        End If

        If Not axisBody Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(axisBody) Then Runtime.InteropServices.Marshal.ReleaseComObject(axisBody)
            axisBody = Nothing
        End If

        If Not axisStart Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(axisStart) Then Runtime.InteropServices.Marshal.ReleaseComObject(axisStart)
            axisStart = Nothing
        End If

        If Not surfaceStart Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(surfaceStart) Then Runtime.InteropServices.Marshal.ReleaseComObject(surfaceStart)
            surfaceStart = Nothing
        End If

        ' The attribute definition and attribute objects exist only on the body-feature path.
        If Not tgl_AttDef_CAD Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(tgl_AttDef_CAD) Then Runtime.InteropServices.Marshal.ReleaseComObject(tgl_AttDef_CAD)
            tgl_AttDef_CAD = Nothing
        End If

        If Not selectedFeature Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(selectedFeature) Then Runtime.InteropServices.Marshal.ReleaseComObject(selectedFeature)
            selectedFeature = Nothing
        End If

        If Not selectedEntity Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(selectedEntity) Then Runtime.InteropServices.Marshal.ReleaseComObject(selectedEntity)
            selectedEntity = Nothing
        End If

        If Not tgl_AttrParam Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(tgl_AttrParam) Then Runtime.InteropServices.Marshal.ReleaseComObject(tgl_AttrParam)
            tgl_AttrParam = Nothing
        End If

        If Not AttParam Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(AttParam) Then Runtime.InteropServices.Marshal.ReleaseComObject(AttParam)
            AttParam = Nothing
        End If

        If Not myBauteil Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(myBauteil) Then Runtime.InteropServices.Marshal.ReleaseComObject(myBauteil)
            myBauteil = Nothing
        End If

        If Not feat Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(feat) Then Runtime.InteropServices.Marshal.ReleaseComObject(feat)
            feat = Nothing
        End If

        If Not dimensionDA Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(dimensionDA) Then Runtime.InteropServices.Marshal.ReleaseComObject(dimensionDA)
            dimensionDA = Nothing
        End If

        If Not dimension_zw Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(dimension_zw) Then Runtime.InteropServices.Marshal.ReleaseComObject(dimension_zw)
            dimension_zw = Nothing
        End If

        ' model_doc is the Extension of the part that was modelled.
        If Not model_doc Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(model_doc) Then Runtime.InteropServices.Marshal.ReleaseComObject(model_doc)
            model_doc = Nothing
        End If

        If Not selectdata Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(selectdata) Then Runtime.InteropServices.Marshal.ReleaseComObject(selectdata)
            selectdata = Nothing
        End If

        If Not objCallout Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(objCallout) Then Runtime.InteropServices.Marshal.ReleaseComObject(objCallout)
            objCallout = Nothing
        End If

        If Not swDimension Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(swDimension) Then Runtime.InteropServices.Marshal.ReleaseComObject(swDimension)
            swDimension = Nothing
        End If

        If Not e_dimzw Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(e_dimzw) Then Runtime.InteropServices.Marshal.ReleaseComObject(e_dimzw)
            e_dimzw = Nothing
        End If

        If Not sketch Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(sketch) Then Runtime.InteropServices.Marshal.ReleaseComObject(sketch)
            sketch = Nothing
        End If

        If Not myBody Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(myBody) Then Runtime.InteropServices.Marshal.ReleaseComObject(myBody)
            myBody = Nothing
        End If

        If Not partDimension Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(partDimension) Then Runtime.InteropServices.Marshal.ReleaseComObject(partDimension)
            partDimension = Nothing
        End If

        If Not partDimensionDimension Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(partDimensionDimension) Then Runtime.InteropServices.Marshal.ReleaseComObject(partDimensionDimension)
            partDimensionDimension = Nothing
        End If

        ' The math utility and the two points made from it exist only on the reused-part path.
        If Not mathUtil Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(mathUtil) Then Runtime.InteropServices.Marshal.ReleaseComObject(mathUtil)
            mathUtil = Nothing
        End If

        If Not mathPointzAxis Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(mathPointzAxis) Then Runtime.InteropServices.Marshal.ReleaseComObject(mathPointzAxis)
            mathPointzAxis = Nothing
        End If

        If Not mathPointorigin Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(mathPointorigin) Then Runtime.InteropServices.Marshal.ReleaseComObject(mathPointorigin)
            mathPointorigin = Nothing
        End If

        ' revolveFeatureDef is set only when the selected face belongs to a revolve feature, and
        ' its selection access was already released.
        If Not revolveFeatureDef Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(revolveFeatureDef) Then Runtime.InteropServices.Marshal.ReleaseComObject(revolveFeatureDef)
            revolveFeatureDef = Nothing
        End If

        If Not axis Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(axis) Then Runtime.InteropServices.Marshal.ReleaseComObject(axis)
            axis = Nothing
        End If

        If Not sketchPoint Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(sketchPoint) Then Runtime.InteropServices.Marshal.ReleaseComObject(sketchPoint)
            sketchPoint = Nothing
        End If

        If Not transformedAxis Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(transformedAxis) Then Runtime.InteropServices.Marshal.ReleaseComObject(transformedAxis)
            transformedAxis = Nothing
        End If

        If Not transformedPlane Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(transformedPlane) Then Runtime.InteropServices.Marshal.ReleaseComObject(transformedPlane)
            transformedPlane = Nothing
        End If

        If Not faceFeature Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(faceFeature) Then Runtime.InteropServices.Marshal.ReleaseComObject(faceFeature)
            faceFeature = Nothing
        End If

        ' The sketch objects here were read while each sketch was open, through GetActiveSketch2.
        If Not currentsketch Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(currentsketch) Then Runtime.InteropServices.Marshal.ReleaseComObject(currentsketch)
            currentsketch = Nothing
        End If

        If Not myFeature Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(myFeature) Then Runtime.InteropServices.Marshal.ReleaseComObject(myFeature)
            myFeature = Nothing
        End If

        If Not sketchVorne Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(sketchVorne) Then Runtime.InteropServices.Marshal.ReleaseComObject(sketchVorne)
            sketchVorne = Nothing
        End If

        If Not auslaufFeatureVorne Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(auslaufFeatureVorne) Then Runtime.InteropServices.Marshal.ReleaseComObject(auslaufFeatureVorne)
            auslaufFeatureVorne = Nothing
        End If

        If Not sketchHinten Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(sketchHinten) Then Runtime.InteropServices.Marshal.ReleaseComObject(sketchHinten)
            sketchHinten = Nothing
        End If

        If Not auslaufFeatureHinten Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(auslaufFeatureHinten) Then Runtime.InteropServices.Marshal.ReleaseComObject(auslaufFeatureHinten)
            auslaufFeatureHinten = Nothing
        End If

        ' myPattern holds the last pattern created.
        If Not myPattern Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(myPattern) Then Runtime.InteropServices.Marshal.ReleaseComObject(myPattern)
            myPattern = Nothing
        End If

        If Not myfmr Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(myfmr) Then Runtime.InteropServices.Marshal.ReleaseComObject(myfmr)
            myfmr = Nothing
        End If

        If Not circlesketch Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(circlesketch) Then Runtime.InteropServices.Marshal.ReleaseComObject(circlesketch)
            circlesketch = Nothing
        End If

        If Not lastsketch Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(lastsketch) Then Runtime.InteropServices.Marshal.ReleaseComObject(lastsketch)
            lastsketch = Nothing
        End If

        If Not activeDoc Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(activeDoc) Then Runtime.InteropServices.Marshal.ReleaseComObject(activeDoc)
            activeDoc = Nothing
        End If

        If Not helixFeature Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(helixFeature) Then Runtime.InteropServices.Marshal.ReleaseComObject(helixFeature)
            helixFeature = Nothing
        End If

        If Not spiralFeature Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(spiralFeature) Then Runtime.InteropServices.Marshal.ReleaseComObject(spiralFeature)
            spiralFeature = Nothing
        End If

        If Not milline Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(milline) Then Runtime.InteropServices.Marshal.ReleaseComObject(milline)
            milline = Nothing
        End If

        ' Arrays are released element by element. bodies holds the list read at the start, and it
        ' is Nothing when the part had no bodies or another document was active.
        If Not bodies Is Nothing Then
            For myIndex As Integer = 0 To bodies.Length - 1
                If Not bodies(myIndex) Is Nothing Then
                    If Runtime.InteropServices.Marshal.IsComObject(bodies(myIndex)) Then Runtime.InteropServices.Marshal.ReleaseComObject(bodies(myIndex))
                    bodies(myIndex) = Nothing
                End If
            Next
        End If

        ' refplane always has three slots, so the array itself is never Nothing, and slots for
        ' planes that were not found are skipped.
        If Not refplane Is Nothing Then
            For myIndex As Integer = 0 To refplane.Length - 1
                If Not refplane(myIndex) Is Nothing Then
                    If Runtime.InteropServices.Marshal.IsComObject(refplane(myIndex)) Then Runtime.InteropServices.Marshal.ReleaseComObject(refplane(myIndex))
                    refplane(myIndex) = Nothing
                End If
            Next
        End If

        If Not sketchsegments Is Nothing Then
            For myIndex As Integer = 0 To sketchsegments.Length - 1
                If Not sketchsegments(myIndex) Is Nothing Then
                    If Runtime.InteropServices.Marshal.IsComObject(sketchsegments(myIndex)) Then Runtime.InteropServices.Marshal.ReleaseComObject(sketchsegments(myIndex))
                    sketchsegments(myIndex) = Nothing
                End If
            Next
        End If

        ' faceArray holds the faces last searched for a runout sketch, and it is Nothing when no
        ' runout spline was built.
        If Not faceArray Is Nothing Then
            For myIndex As Integer = 0 To faceArray.Length - 1
                If Not faceArray(myIndex) Is Nothing Then
                    If Runtime.InteropServices.Marshal.IsComObject(faceArray(myIndex)) Then Runtime.InteropServices.Marshal.ReleaseComObject(faceArray(myIndex))
                    faceArray(myIndex) = Nothing
                End If
            Next
        End If

        ' sketchSegmentArray holds the converted segments of the last face-based runout sketch.
        If Not sketchSegmentArray Is Nothing Then
            For myIndex As Integer = 0 To sketchSegmentArray.Length - 1
                If Not sketchSegmentArray(myIndex) Is Nothing Then
                    If Runtime.InteropServices.Marshal.IsComObject(sketchSegmentArray(myIndex)) Then Runtime.InteropServices.Marshal.ReleaseComObject(sketchSegmentArray(myIndex))
                    sketchSegmentArray(myIndex) = Nothing
                End If
            Next
        End If

    End Sub

End Module
