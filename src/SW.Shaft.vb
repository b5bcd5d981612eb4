' Builds a revolved shaft part in SolidWorks, or updates an existing one, from shaft data held
' elsewhere in the program. If the active part has one body feature selected, that feature carries
' an attribute whose XML names a Calculation of type Shaft, and the user agrees, the stored
' Segment and HollowSegment rows go to swShaftChange; on success, fresh data replaces the old
' attribute. Otherwise the shaft is drawn into a part: a new one from the default part template,
' or the active part when GetBodies2 returns Nothing. Drawing sketches on the first reference
' plane found, revolves the sketch a full turn, adds bores, and stores shaft.XML_Data and the
' sketch XML on the revolve feature. getpreftoggle and setpreftoggle bracket both paths, and the
' COM references held in locals are released at the end.
Imports SldWorks
Imports SwConst
Imports System.Runtime.InteropServices

Partial Module SW


    ''' <summary>
    ''' Takes no arguments and returns nothing; it works from module-level state: SWApp,
    ''' sldwversion, lang, msgboxHeadline and shaft.XML_Data.
    ''' </summary>
    Sub swshaft()
        Dim swModel As ModelDoc2 = Nothing
        Dim swFeat As Feature = Nothing
        Dim swModelDocExt As ModelDocExtension = Nothing
        Dim swCallOut As Callout = Nothing
        Dim selection_break As Boolean
        Dim i As Short

        Dim swSelMgr As Object = Nothing
        Dim swSelected As Object = Nothing

        Dim swSk As Sketch = Nothing

        Dim swAttDef As AttributeDef = Nothing
        Dim swAtt As SldWorks.Attribute
        Dim swEnt As Entity
        Dim swFeature As Feature = Nothing
        swEnt = Nothing
        swAtt = Nothing
        Dim myParameter As Object = Nothing
        Dim tValue As String
        Dim aValue As Object = Nothing
        Dim xmldoc As System.Xml.XmlDocument = Nothing
        Dim xmlNodeList As System.Xml.XmlNodeList = Nothing

        Dim anzahlteile As Integer
        Dim aselection As SelectData = Nothing
        Dim calType As String
        Dim ind As Integer

        ' Parallel arrays with one entry per Segment node. The same index in each array describes
        ' the same segment.
        Dim Segx() As Integer
        Dim SegLength() As Double
        Dim SegD1() As Double
        Dim SegD2() As Double


        ' The same parallel layout as the Segment arrays, filled from HollowSegment nodes.
        Dim BohrungSegx() As Integer
        Dim BohrungSegLength() As Double
        Dim BohrungSegD1() As Double
        Dim BohrungSegD2() As Double
        Dim i_startpoint As SketchPoint = Nothing
        Dim selType As Integer
        ' Both shaftData and BohrungenDaten are packed as (0) ids, (1) lengths, (2) diameter_1,
        ' (3) diameter_2. swShaftChange receives them in that order.
        Dim shaftData(3) As Object
        Dim i_line(0) As SketchLine
        Dim BohrungenDaten(3) As Object

        Dim xml_data As System.Xml.XmlDocument = Nothing
        Dim refr_3 As String = ""
        Dim refr_2 As String = ""
        Dim refr_1 As String = ""
        Dim Sref As Boolean
        Dim selection_mark As Integer

        refr_2 = ""
        refr_3 = ""
        refr_1 = ""
        anzahlteile = 0
        calType = ""

        ' Each array starts with one zeroed element. With no Segment nodes, shaftData therefore
        ' still holds allocated one-element arrays rather than Nothing.
        ReDim Segx(0)
        ReDim SegLength(0)
        ReDim SegD1(0)
        ReDim SegD2(0)
        ReDim BohrungSegx(0)
        ReDim BohrungSegLength(0)
        ReDim BohrungSegD1(0)
        ReDim BohrungSegD2(0)


        ' Without a SolidWorks instance nothing can be drawn, so the user is told and the method
        ' ends before any document is touched.
        If Not SWApp Is Nothing Then
            SWApp.Visible = True
        Else
            MsgBox(lang.getText("msg_swnotfound"), vbOKOnly, msgboxHeadline)
            Exit Sub
        End If

        swModel = SWApp.ActiveDoc()
        Dim defaultTemplate As String = ""

        If Not swModel Is Nothing Then

            ' Any active document that is not a part is left alone, and drawing goes into a new
            ' part from the user's default part template.
            If Not swModel.GetType = swDocumentTypes_e.swDocPART Then
                ' wenn zuvor nicht ein Part aktiv war.
                defaultTemplate = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                swModel = SWApp.NewDocument(defaultTemplate, swDwgPaperSizes_e.swDwgPaperAsize, 0.0, 0.0)
            Else
                Dim aBodies() As Object
                aBodies = swModel.GetBodies2(swBodyType_e.swAllBodies, True)
                swSelMgr = swModel.SelectionManager


                ' When GetBodies2 returns Nothing, none of the branches below run and swModel
                ' stays the active part. The shaft is then drawn into that existing part instead
                ' of a new one.
                If Not aBodies Is Nothing Then
                    'abfragen wieviel Objekte selectiert sind
                    If Val(sldwversion) < 14 Then
                        anzahlteile = swSelMgr.GetSelectedObjectCount
                    Else
                        anzahlteile = swSelMgr.GetSelectedObjectCount2(-1)
                    End If
                    If anzahlteile = 1 Then
                        If Val(sldwversion) < 14 Then
                            selType = swSelMgr.GetSelectedObjectType(1)
                        Else
                            selType = swSelMgr.GetSelectedObjectType3(1, -1)
                        End If

                        ' An update is only attempted when the one selection is a body feature and
                        ' the part has exactly one body. Any other selection leads to a new part.
                        If selType = swSelectType_e.swSelBODYFEATURES And aBodies.Length = 1 Then

                            'er hats angefangen den Part von hier aus zu zeichnen
                            swAttDef = SWApp.DefineAttribute("GWJeA")
                            ' FindAttribute below looks attributes up by this definition. The
                            ' definition must therefore carry the same name and parameter as the
                            ' stored attribute and be registered first.
                            swAttDef.AddParameter("GALBEDOR_eACalculation_Data", swParamType_e.swParamTypeString, 0, 0)
                            swAttDef.Register()

                            ' The same first selected item is fetched twice: as a Feature, which
                            ' is passed to swShaftChange and savedatatoCAD, and as an Entity,
                            ' which is searched for the attribute.
                            swFeature = swSelMgr.GetSelectedObject6(1, -1)
                            swEnt = swSelMgr.GetSelectedObject5(1)

                            If Not swEnt Is Nothing Then
                                i = 0
                                swAtt = Nothing
                                ' Tries attribute instances 0 through 99 in turn and stops at the
                                ' first one found. If none of the 100 exists, swAtt stays Nothing
                                ' and a new part is opened instead.
                                Do Until Not swAtt Is Nothing Or i >= 100
                                    swAtt = swEnt.FindAttribute(swAttDef, i)
                                    i = i + 1
                                Loop

                                If Not swAtt Is Nothing Then
                                    myParameter = swAtt.GetParameter("GALBEDOR_eACalculation_Data")
                                    tValue = myParameter.GetStringValue()
                                    aValue = swAtt.GetEntity()
                                    xmldoc = New System.Xml.XmlDocument
                                    ' With no resolver, LoadXml resolves no external DTDs or
                                    ' entities referenced by the stored string.
                                    xmldoc.XmlResolver = Nothing
                                    xmldoc.LoadXml(tValue)
                                    xmlNodeList = xmldoc.GetElementsByTagName("Calculation")
                                    ' The XmlNodeList indexer returns Nothing for an index past
                                    ' the end, so this tests for at least one node. Without one,
                                    ' calType stays "" and the new-part branch is taken.
                                    If Not xmlNodeList(0) Is Nothing Then
                                        calType = xmlNodeList(0).Attributes.GetNamedItem("type").Value
                                    End If

                                    If calType = "Shaft" Then
                                        ' erzeugt vermutlich ein Shaft von hier aus

                                        ' Prompt the user for yes/no
                                        If MsgBox(lang.getText("txt_bauteil_anpassen"), MsgBoxStyle.YesNo, msgboxHeadline) = vbYes Then
                                            ' From here on, setpreftoggle is called on both
                                            ' outcomes of swShaftChange below.
                                            getpreftoggle()

                                            xmlNodeList = xmldoc.GetElementsByTagName("Segment")
                                            If Not xmlNodeList(0) Is Nothing Then
                                                ' Each pass grows the four arrays by one with ReDim
                                                ' Preserve, so after n nodes each holds indices 0 to
                                                ' n-1.
                                                For ind = 0 To xmlNodeList.Count - 1
                                                    ReDim Preserve Segx(ind)
                                                    ReDim Preserve SegLength(ind)
                                                    ReDim Preserve SegD1(ind)
                                                    ReDim Preserve SegD2(ind)

                                                    ' The id is read as a Double and then rounded by
                                                    ' CInt. For example, "4.0" becomes 4, and "2.5"
                                                    ' becomes 2 because CInt rounds halves to even.
                                                    Segx(ind) = CInt(CDbl(getAttrValue(xmlNodeList(ind), "id")))
                                                    SegLength(ind) = getAttrValuedbl(xmlNodeList(ind), "length")
                                                    SegD1(ind) = getAttrValuedbl(xmlNodeList(ind), "diameter_1")
                                                    SegD2(ind) = getAttrValuedbl(xmlNodeList(ind), "diameter_2")
                                                Next
                                            End If


                                            shaftData(0) = Segx
                                            shaftData(1) = SegLength
                                            shaftData(2) = SegD1
                                            shaftData(3) = SegD2

                                            'holen der bohrunginnformationen
                                            xmlNodeList = xmldoc.GetElementsByTagName("HollowSegment")
                                            If Not xmlNodeList(0) Is Nothing Then
                                                For ind = 0 To xmlNodeList.Count - 1
                                                    ReDim Preserve BohrungSegx(ind)
                                                    ReDim Preserve BohrungSegLength(ind)
                                                    ReDim Preserve BohrungSegD1(ind)
                                                    ReDim Preserve BohrungSegD2(ind)
                                                    BohrungSegx(ind) = CInt(CDbl(getAttrValue(xmlNodeList(ind), "id")))
                                                    BohrungSegLength(ind) = getAttrValuedbl(xmlNodeList(ind), "length")
                                                    BohrungSegD1(ind) = getAttrValuedbl(xmlNodeList(ind), "diameter_1")
                                                    BohrungSegD2(ind) = getAttrValuedbl(xmlNodeList(ind), "diameter_2")
                                                Next

                                                BohrungenDaten(0) = BohrungSegx
                                                BohrungenDaten(1) = BohrungSegLength
                                                BohrungenDaten(2) = BohrungSegD1
                                                BohrungenDaten(3) = BohrungSegD2

                                            Else
                                                ' With no HollowSegment nodes, swShaftChange
                                                ' receives Nothing for the bore data rather than the
                                                ' one-element placeholder arrays used for shaftData.
                                                BohrungenDaten = Nothing
                                            End If


                                            ' Only when swShaftChange returns True is the old
                                            ' attribute deleted and the new data written. On False
                                            ' the part is left as is and a new part is drawn
                                            ' instead.
                                            If swShaftChange(SWApp, swModel, swFeature, shaftData, BohrungenDaten) Then
                                                ' alte Daten löschen
                                                swAtt.Delete(True)

                                                ' The new data is attached to the same feature the
                                                ' old attribute was read from.
                                                savedatatoCAD(swModel, swFeature, shaft.XML_Data)

                                                ' Resets the sketch direct-add mode, as wrapup does
                                                ' on the drawing path.
                                                If Val(sldwversion) < 16 Then
                                                    swModel.SetAddToDB(False)
                                                Else
                                                    swModel.SketchManager.AddToDB = False
                                                End If
                                                swModel.ViewZoomtofit2()

                                                setpreftoggle()
                                                ' Skips wrapup, which would call setpreftoggle a
                                                ' second time and repeat the AddToDB reset. It goes
                                                ' straight to releasing the COM references.
                                                GoTo cleanup
                                            End If

                                            ' The update is given up, so its preferences are
                                            ' restored before the new part.
                                            setpreftoggle()
                                            ' neues Bauteil öffnen
                                            defaultTemplate = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                                            swModel = SWApp.NewDocument(defaultTemplate, swDwgPaperSizes_e.swDwgPaperAsize, 0.0, 0.0)
                                        Else
                                            ' Code to execute when respond with "No" selection.
                                            defaultTemplate = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                                            swModel = SWApp.NewDocument(defaultTemplate, swDwgPaperSizes_e.swDwgPaperAsize, 0.0, 0.0)
                                        End If
                                    Else
                                        'neues Bauteil nicht als Shaft gezeichnet
                                        defaultTemplate = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                                        swModel = SWApp.NewDocument(defaultTemplate, swDwgPaperSizes_e.swDwgPaperAsize, 0.0, 0.0)
                                    End If
                                Else
                                    'neues Bauteil Attribut konnte nicht gefunden werden aber das Feature gehört zu einem Shaft
                                    defaultTemplate = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                                    swModel = SWApp.NewDocument(defaultTemplate, swDwgPaperSizes_e.swDwgPaperAsize, 0.0, 0.0)
                                End If
                            Else
                                ' das Bauteil gehört nicht zu einem Shaft da Entity nicht bekannt.
                                defaultTemplate = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                                swModel = SWApp.NewDocument(defaultTemplate, swDwgPaperSizes_e.swDwgPaperAsize, 0.0, 0.0)
                            End If
                        Else
                            ' neues Bauteil öffnen
                            defaultTemplate = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                            swModel = SWApp.NewDocument(defaultTemplate, swDwgPaperSizes_e.swDwgPaperAsize, 0.0, 0.0)

                        End If
                    Else
                        ' neues Bauteil öffnen
                        defaultTemplate = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
                        swModel = SWApp.NewDocument(defaultTemplate, swDwgPaperSizes_e.swDwgPaperAsize, 0.0, 0.0)

                    End If
                End If
            End If
        Else
            ' neues Bauteil öffnen
            defaultTemplate = SWApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
            swModel = SWApp.NewDocument(defaultTemplate, swDwgPaperSizes_e.swDwgPaperAsize, 0.0, 0.0)
        End If

        ' Error trapping starts only here, so an exception in the update branch above propagates
        ' to the caller instead of reaching wrapup.
        On Error GoTo wrapup

        ' swModel can only be Nothing here when NewDocument created no part, so the message shows
        ' the template path that was used.
        If swModel Is Nothing Then
            MsgBox(lang.getText("err_part") & vbCrLf & lang.getText("err_template") & " " & defaultTemplate, vbOKOnly, msgboxHeadline)
            Exit Sub
        End If


        ' Paired with the setpreftoggle in wrapup, which runs whether drawing finishes or fails.
        getpreftoggle()


        swModel.GridOptions(False, 1, False, False, 1, 1, False, False, 1, False)


        'select a plane from the feature tree
        swFeat = swModel.FirstFeature


        ' Walks the feature tree from FirstFeature and advances before testing, so FirstFeature
        ' itself is never checked. With i running from 1 to 29, at most 29 features are examined.
        i = 1
        selection_break = False

        Do While selection_break = False And i < 30
            If Not swFeat Is Nothing Then

                swFeat = swFeat.GetNextFeature

                If Not swFeat Is Nothing Then

                    If swFeat.GetTypeName = "RefPlane" Then
                        selection_break = True
                        refr_3 = swFeat.Name

                    End If
                End If

            End If
            i = i + 1
        Loop

        'Select Plane 2
        i = 1
        ' The search resumes from the plane just found, so refr_2 names the next reference plane
        ' after refr_3.
        selection_break = False

        Do While selection_break = False And i < 30
            If Not swFeat Is Nothing Then

                swFeat = swFeat.GetNextFeature

                If Not swFeat Is Nothing Then

                    If swFeat.GetTypeName = "RefPlane" Then
                        selection_break = True
                        refr_2 = swFeat.Name

                    End If
                End If

            End If
            i = i + 1
        Loop

        'Select Plane 1
        i = 1
        ' Again resumes from the last match, giving a third, distinct plane name.
        selection_break = False

        Do While selection_break = False And i < 30
            If Not swFeat Is Nothing Then

                swFeat = swFeat.GetNextFeature

                If Not swFeat Is Nothing Then

                    If swFeat.GetTypeName = "RefPlane" Then
                        selection_break = True
                        refr_1 = swFeat.Name

                    End If
                End If

            End If
            i = i + 1
        Loop

        swModelDocExt = swModel.Extension

        ' Selects the first plane found, replacing any earlier selection, so the sketch inserted
        ' next is placed on it.
        If Val(sldwversion) < 13 Then
            Sref = swModelDocExt.SelectByID(refr_3, "PLANE", 0.0, 0.0, 0.0, False, selection_mark, swCallOut)
        Else
            Sref = swModelDocExt.SelectByID2(refr_3, "PLANE", 0.0, 0.0, 0.0, False, selection_mark, swCallOut, 0)
        End If


        ' Direct-add mode is switched on before the sketch opens so the profile entities go
        ' straight into the sketch. It is switched off again in wrapup.
        If Val(sldwversion) < 16 Then
            swModel.SetAddToDB(True)
            swModel.InsertSketch2(True)
        Else
            swModel.SketchManager.AddToDB = True
            swModel.SketchManager.InsertSketch(True)
        End If


        If Val(sldwversion) < 17 Then
            swSk = swModel.GetActiveSketch2()
        Else
            swSk = swModel.SketchManager.ActiveSketch
        End If



        ' Define selection data to select start point as ref geom for line
        swSelMgr = swModel.SelectionManager
        ' One SelectData object serves both endpoint selections below.
        aselection = swSelMgr.CreateSelectData

        'Draw the lines
        xml_data = New System.Xml.XmlDocument

        ' The XML starts as an empty Segmente root. The same document passes through
        ' makeSkizzeWelle and makeBohrung and is finally stored on the part by saveLinienXMLtoCAD.
        xml_data.LoadXml("<?xml version=""1.0"" encoding=""ISO-8859-1""?><Segmente/>")


        makeSkizzeWelle(swModel, xml_data)


        ' Create the line
        If Val(sldwversion) < 16 Then
            ' Coordinates are in metres, so the construction line runs along the x axis from -10
            ' mm to -5 mm, left of the origin.
            i_line(0) = swModel.CreateLine2(-0.01, 0, 0, -0.005, 0, 0)
        Else
            i_line(0) = swModel.SketchManager.CreateLine(-0.01, 0, 0, -0.005, 0, 0)

        End If
        ' als Konstruktionsline ausblenden
        i_line(0).ConstructionGeometry = True

        ' set line start/endpoint as ref geom

        i_line(0).GetStartPoint2().Select4(False, aselection)
        ' The second Select4 appends, so both endpoints are selected together when the fixed
        ' constraint is added.
        i_line(0).GetEndPoint2.Select4(True, aselection)

        ' Fixes both selected endpoints, so the construction line cannot move while the sketch is
        ' solved.
        swModel.SketchAddConstraints("sgFIXED")


        ' 2 * Pi radians is 360 degrees, so the sketch is revolved a full turn.
        If Val(sldwversion) < 13 Then
            swModel.FeatureRevolve(2 * Pi(), 0, 0, 0)
        Else
            swModel.FeatureManager.FeatureRevolve(2 * Pi(), False, 0.0, 0, 0, False, False, True)
        End If


        ' The first selected object after the revolve is taken as the feature that owns the stored
        ' shaft and line data.
        swSelMgr = swModel.SelectionManager
        If Val(sldwversion) < 14 Then
            swSelected = swSelMgr.GetSelectedObject3(1)
        Else
            swSelected = swSelMgr.GetSelectedObject6(1, -1)
        End If

        ' Clears the selection so makeBohrung starts without the revolve feature selected; it
        ' receives only the plane name.
        swModel.ClearSelection2(True)


        makeBohrung(swModel, refr_3, xml_data)

        savedatatoCAD(swModel, swSelected, shaft.XML_Data)

        'Save Informationen zu den Linien in Part
        saveLinienXMLtoCAD(swModel, swSelected, xml_data)


        ' The named view string and the enum both ask for the isometric view.
        swModel.ShowNamedView2("*Isometrisch", swStandardViews_e.swIsometricView)
        swModel.ViewZoomtofit2()


' Reached both after normal completion and through On Error, which shows the error.
wrapup:
        ' Normal completion also falls through to this label; Err.Number is non-zero only when On
        ' Error jumped here.
        If Err.Number <> 0 Then MsgBox("Error: " & Err.Description & ", Errornummer: " & Err.Number, , msgboxHeadline)

        ' Ends direct-add mode whether drawing succeeded or failed.
        If Val(sldwversion) < 16 Then
            swModel.SetAddToDB(False)
        Else
            swModel.SketchManager.AddToDB = False
        End If

        swModel.ClearSelection2(True)

        ' Pairs with the getpreftoggle called before drawing began.
        setpreftoggle()

' Reached both after wrapup and directly from a successful update.
cleanup:

        ' ReleaseComObject drops the runtime wrapper's hold on the SolidWorks object. Setting the
        ' local to Nothing prevents any later use of the released wrapper.
        If Not swModel Is Nothing Then
            If Marshal.IsComObject(swModel) Then Marshal.ReleaseComObject(swModel)
            swModel = Nothing

        End If

        If Not swFeat Is Nothing Then
            If Marshal.IsComObject(swFeat) Then Marshal.ReleaseComObject(swFeat)
            swFeat = Nothing
        End If
        If Not swModelDocExt Is Nothing Then
            If Marshal.IsComObject(swModelDocExt) Then Marshal.ReleaseComObject(swModelDocExt)
            swModelDocExt = Nothing
        End If

        If Not swCallOut Is Nothing Then
            If Marshal.IsComObject(swCallOut) Then Marshal.ReleaseComObject(swCallOut)
            swCallOut = Nothing
        End If


        If Not swSelMgr Is Nothing Then
            If Marshal.IsComObject(swSelMgr) Then Marshal.ReleaseComObject(swSelMgr)
            swSelMgr = Nothing
        End If

        If Not swSelected Is Nothing Then
            If Marshal.IsComObject(swSelected) Then Marshal.ReleaseComObject(swSelected)
            swSelected = Nothing
        End If

        If Not swSk Is Nothing Then
            If Marshal.IsComObject(swSk) Then Marshal.ReleaseComObject(swSk)
            swSk = Nothing
        End If


        If Not swAttDef Is Nothing Then
            If Marshal.IsComObject(swAttDef) Then Marshal.ReleaseComObject(swAttDef)
            swAttDef = Nothing
        End If
        If Not swFeature Is Nothing Then
            If Marshal.IsComObject(swFeature) Then Marshal.ReleaseComObject(swFeature)
            swFeature = Nothing
        End If

        If Not swEnt Is Nothing Then
            If Marshal.IsComObject(swEnt) Then Marshal.ReleaseComObject(swEnt)
            swEnt = Nothing
        End If
        If Not swAtt Is Nothing Then
            If Marshal.IsComObject(swAtt) Then Marshal.ReleaseComObject(swAtt)
            swAtt = Nothing
        End If
        If Not myParameter Is Nothing Then
            If Marshal.IsComObject(myParameter) Then Marshal.ReleaseComObject(myParameter)
            myParameter = Nothing
        End If

        ' aValue holds the entity returned by the attribute's GetEntity on the update path.
        If Not aValue Is Nothing Then
            If Marshal.IsComObject(aValue) Then Marshal.ReleaseComObject(aValue)
            aValue = Nothing
        End If


        If Not aselection Is Nothing Then
            If Marshal.IsComObject(aselection) Then Marshal.ReleaseComObject(aselection)
            aselection = Nothing
        End If

        ' The construction line created for the revolve is released like the other sketch objects.
        If Not i_line(0) Is Nothing Then
            If Marshal.IsComObject(i_line(0)) Then Marshal.ReleaseComObject(i_line(0))
            i_line(0) = Nothing
        End If
        If Not i_startpoint Is Nothing Then
            If Marshal.IsComObject(i_startpoint) Then Marshal.ReleaseComObject(i_startpoint)
            i_startpoint = Nothing
        End If

    End Sub

End Module
