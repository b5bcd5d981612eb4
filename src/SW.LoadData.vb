' Reads calculation data stored as string attributes on the features of a CAD part and returns the
' one matching the requested calculation type. It can work on the active part or on the model
' behind a selected drawing view. It returns the stored string, "---" when nothing is loaded, or
' "BREAK" when the caller should stop. The part's features are scanned and their data collected
' into two arrays that share the same index. The match count and the user's selection then decide
' which entry to use, with confirmation prompts where needed. It ends by going back to the
' drawing, if one was used, and releasing every COM reference it took.
Imports SldWorks
Imports SwConst
Imports System.Runtime.InteropServices

Partial Module SW
    ''' <summary>
    ''' calctype is searched as the text type="calctype", and a non-zero hstype also requires
    ''' typ="hstype". herstelldaten only switches which prompt is shown. With FromDrawing, a single
    ''' match that has hstype 0 is loaded without asking.
    ''' </summary>
    Public Function loaddataCAD(ByRef calctype As String, Optional ByRef hstype As Short = 0, Optional ByRef FromDrawing As Boolean = False, Optional ByRef herstelldaten As Boolean = False) As String
        'ermittelt die Daten aus dem CAD. gibt den Geting zu verschiedenen Berechnungen zurück
        'bei FromDrawing: das Bauteil wird nicht hinzugefügt

        'Übergabeparameter::::::::
        'ByRef calctype As String schraube, welle,...
        'Optional hstype As Short: gibt den typ an (wellen ) 1: insert shaft, 2 create new
        Dim partpath As String
        ' Holds the part referenced by the drawing view; it is only set on the FromDrawing path.
        Dim partDoc As Object = Nothing 'Part
        Dim selectedView As Object = Nothing
        Dim selmgr As SldWorks.SelectionMgr = Nothing
        Dim activDoc As SldWorks.ModelDoc2 = Nothing
        ' Remembers whether the referenced part was already visible, so it can be put back the
        ' same way after the drawing is reactivated.
        Dim partWasVisible As Boolean
        Dim calcData As String
        Dim anzahl As Integer
        Dim anzahlsel As Integer
        Dim feat As SldWorks.Feature = Nothing
        Dim featselect As SldWorks.Feature = Nothing
        Dim myBodies() As Object = Nothing
        Dim id As Short
        Dim i As Short
        Dim feateaattrib As SldWorks.Attribute = Nothing
        Dim EAparameter As Object = Nothing
        Dim attrdef As SldWorks.AttributeDef = Nothing  'Definition von EA
        Dim ent As SldWorks.Entity = Nothing

        ' Index 0 of infos and sourceinfos is never filled; entries start at 1 so that id matches
        ' the loops below. infos(n) holds the entity that carries the data string in
        ' sourceinfos(n).
        Dim infos(0) As Object
        Dim sourceinfos(0) As String
        Dim Selected As String = ""
        Dim typefilter As String
        Dim hsfilter As String
        Dim drawingTitle As String = ""
        Dim result As MsgBoxResult

        'Schritt 1 relevante Features aus dem Bauteil auslesen
        'Konstruktion ist aktiv
        Dim errorCode As Integer
        ' The SWApp check only guards the Visible assignment; ActiveDoc on the next line is read
        ' regardless.
        If Not SWApp Is Nothing Then
            SWApp.Visible = True
        End If
        activDoc = SWApp.ActiveDoc
        ' "---" is the "nothing loaded" result and stays in place unless a branch below picks a
        ' stored string or "BREAK".
        calcData = "---"
        anzahl = 0
        anzahlsel = 0
        featselect = Nothing
        If Not activDoc Is Nothing Then
            ' The drawing title is saved first so the drawing can be reactivated after the part
            ' has been scanned.
            If FromDrawing Then
                drawingTitle = activDoc.GetTitle
                selmgr = activDoc.SelectionManager
                Dim typ As String
                ' sldwversion below 14 selects the older selection-manager calls; otherwise the
                ' newer calls with mark -1 are used. The same split is repeated for the part
                ' selection.
                If Val(sldwversion) < 14 Then
                    selectedView = selmgr.GetSelectedObject3(1)
                    typ = selmgr.GetSelectedObjectType2(1)
                Else
                    selectedView = selmgr.GetSelectedObject6(1, -1)
                    typ = selmgr.GetSelectedObjectType3(1, -1)
                End If
                ' Only a drawing view is accepted as the first selected object. Anything else
                ' shows an error and jumps to cleanup with "BREAK".
                Select Case typ
                    Case SwConst.swSelectType_e.swSelDRAWINGVIEWS
                        Selected = selectedView.GetReferencedModelName
                        partpath = selectedView.name
                    Case Else
                        MsgBox(lang.getText("err_noView_selected"), , msgboxHeadline)
                        calcData = "BREAK"
                        GoTo nix
                End Select
                ' The referenced model must already be open. If it is not, the method jumps to
                ' cleanup and returns "---" instead of "BREAK".
                partDoc = SWApp.GetOpenDocumentByName(Selected)
                If partDoc Is Nothing Then
                    MsgBox(lang.getText("err_refpartnotopen"), , msgboxHeadline)
                    GoTo nix
                End If
                partWasVisible = partDoc.Visible
                ' Activating the referenced part makes it activDoc, so the part-scan code below
                ' runs the same way for both entry paths.
                activDoc = SWApp.ActivateDoc2(Selected, True, errorCode)
            End If
            id = 1
            ' Documents that are not parts skip the whole search and keep "---".
            If Not activDoc Is Nothing AndAlso activDoc.GetType = swDocumentTypes_e.swDocPART Then
                selmgr = activDoc.SelectionManager
                ' The user's selection is captured before the feature scan because the scan clears
                ' and replaces the selection. featselect and anzahlsel are the only record of what
                ' the user picked.
                If Val(sldwversion) < 14 Then
                    Try
                        featselect = selmgr.GetSelectedObject3(1)
                    Catch
                        featselect = Nothing
                    End Try
                    If Not featselect Is Nothing Then
                        anzahlsel = selmgr.GetSelectedObjectCount
                    End If
                Else
                    Try
                        featselect = selmgr.GetSelectedObject6(1, -1)
                    Catch
                        featselect = Nothing
                    End Try
                    If Not featselect Is Nothing Then
                        anzahlsel = selmgr.GetSelectedObjectCount2(-1)
                    End If
                End If
                ' A part without any body or feature skips the scan. sourceinfos then keeps upper
                ' bound 0, the loops from 1 do not run and anzahl stays 0.
                myBodies = activDoc.GetBodies2(swBodyType_e.swAllBodies, True)
                If activDoc.GetFeatureCount > 0 And Not myBodies Is Nothing Then
                    feat = activDoc.FirstFeature
                    ' The attribute definition is defined and registered before the walk, because
                    ' FindAttribute needs it to recognise stored instances.
                    attrdef = SWApp.DefineAttribute("GWJeA")
                    attrdef.AddParameter("GALBEDOR_eACalculation_Data", swParamType_e.swParamTypeString, 0.0, 0)
                    attrdef.Register()
                    Do
                        'prüfen, ob Attribut im feature enthalten ist
                        activDoc.ClearSelection2(True)
                        ' Each feature is selected on its own so that GetSelectedObject5(1)
                        ' returns it as an Entity that can be searched for attributes.
                        feat.Select2(True, 1)
                        ent = selmgr.GetSelectedObject5(1)
                        If Not ent Is Nothing Then  'und prüfen es das richtige ist
                            i = 0
                            feateaattrib = Nothing
                            ' Instance indexes 0 to 99 are tried until the first attribute is
                            ' found. Only that first attribute per feature is collected.
                            While feateaattrib Is Nothing And i < 100
                                feateaattrib = ent.FindAttribute(attrdef, i)
                                i = i + 1
                            End While
                            If Not feateaattrib Is Nothing Then     'feature einlesen um listarray zu befüllen
                                ' Both arrays grow together by one slot, keeping sourceinfos(id)
                                ' and infos(id) paired.
                                ReDim Preserve sourceinfos(id), infos(id)
                                'infoarray befüllen
                                EAparameter = feateaattrib.GetParameter("GALBEDOR_eACalculation_Data")
                                sourceinfos(id) = EAparameter.GetStringValue()
                                'hier gleich features merken
                                infos(id) = feateaattrib.GetEntity
                                id = id + 1
                            End If
                        End If
                        feat = feat.GetNextFeature
                    Loop Until feat Is Nothing
                    activDoc.ClearSelection2(True)
                End If
                'Infoarray durchgehen und prüfen, ob aktuelle Berechnung nur einmal vorhanden ist, dann abfragen
                For id = 1 To UBound(sourceinfos)
                    typefilter = "type=""" & calctype & """"
                    If InStr(sourceinfos(id), typefilter) > 0 Then
                        If hstype <> 0 Then
                            hsfilter = "typ=""" & hstype & """"
                            If InStr(sourceinfos(id), hsfilter) > 0 Then
                                anzahl = anzahl + 1
                            End If
                        Else
                            anzahl = anzahl + 1
                        End If
                    End If
                Next
                ' Branch order matters: exactly one match is handled first. Otherwise a single
                ' selected object is checked, and only after that are multiple matches handled. So
                ' with several matches, one selected object still decides.
                If anzahl = 1 Then
                    'nur eine Berechnung vorhanden: laden, wenn gewünscht
                    For id = 1 To UBound(sourceinfos)
                        typefilter = "type=""" & calctype & """"
                        If InStr(sourceinfos(id), typefilter) > 0 Then
                            'prüfen, ob bei dieser Berechnung eien Typangabe vorhanden ist, dann auch prüfen, welcher Typ gesucht wird
                            If hstype <> 0 Then
                                hsfilter = "typ=""" & hstype & """"
                                If InStr(sourceinfos(id), hsfilter) > 0 Then
                                    ' 36 is Yes/No buttons with a question icon. Choosing No
                                    ' leaves "---" and the loop keeps looking at later entries.
                                    If MsgBox(lang.getText("msg_opencalcfrompart"), 36, lang.getText("msg_loadcalc")) = MsgBoxResult.Yes Then
                                        calcData = sourceinfos(id)
                                        Exit For
                                    Else
                                        calcData = "---"
                                    End If
                                Else
                                    calcData = "---"
                                End If
                            Else
                                ' Taken when hstype is 0. From a drawing the match is loaded
                                ' directly; otherwise the prompt wording depends on herstelldaten.
                                If FromDrawing Then
                                    calcData = sourceinfos(id)
                                    Exit For
                                ElseIf herstelldaten Then
                                    result = MsgBox(lang.getText("msg_loadcalcfrompart"), 36, lang.getText("msg_herstelldaten"))
                                Else
                                    result = MsgBox(lang.getText("msg_opencalcfrompart"), 36, lang.getText("msg_loadcalc"))
                                End If
                                If result = MsgBoxResult.Yes Then
                                    calcData = sourceinfos(id)
                                    Exit For
                                Else
                                    calcData = "---"
                                End If
                            End If
                        Else
                            calcData = "---"
                        End If
                    Next
                ElseIf anzahlsel = 1 Then
                    'nur eines ausgewählt: wenn passend wird dies übernommen
                    For id = 1 To UBound(infos)
                        'Infos durchgehen, prüfen, ob das selektierte hinzugefügt wurde
                        If Not infos(id) Is Nothing Then
                            ' The selected object is matched to a collected entity by Name. The
                            ' same type filters and prompts as the single-match branch are then
                            ' applied to that entry only.
                            If infos(id).Name = featselect.Name Then
                                'prüfen, ob die Berechnungen übereinstimmen: abfragen, wenn nicht. wenn der Typ übereinstimmen soll --> nur auf diesen prüfen  ( Sonderfall Wellen )
                                typefilter = "type=""" & calctype & """"
                                If InStr(sourceinfos(id), typefilter) > 0 Then
                                    If hstype <> 0 Then
                                        hsfilter = "typ=""" & hstype & """"
                                        If InStr(sourceinfos(id), hsfilter) > 0 Then
                                            If MsgBox(lang.getText("msg_opencalcfrompart"), 36, lang.getText("msg_loadcalc")) = MsgBoxResult.Yes Then
                                                calcData = sourceinfos(id)
                                                Exit For
                                            Else
                                                calcData = "---"
                                            End If
                                        Else
                                            calcData = "---"
                                        End If
                                    Else
                                        If FromDrawing Then
                                            calcData = sourceinfos(id)
                                            Exit For
                                        ElseIf herstelldaten Then
                                            result = MsgBox(lang.getText("msg_loadcalcfrompart"), 36, lang.getText("msg_herstelldaten"))
                                        Else
                                            result = MsgBox(lang.getText("msg_opencalcfrompart"), 36, lang.getText("msg_loadcalc"))
                                        End If
                                        If result = MsgBoxResult.Yes Then
                                            calcData = sourceinfos(id)
                                            Exit For
                                        Else
                                            calcData = "---"
                                        End If
                                    End If
                                Else
                                    calcData = "---"
                                End If
                            Else
                                calcData = "---"
                            End If
                        Else
                            calcData = "---"
                        End If
                    Next
                ElseIf anzahl > 1 Then
                    If herstelldaten Then
                        result = MsgBox(lang.getText("msg_loadcalcfrompart"), 36, lang.getText("msg_herstelldaten"))
                    Else
                        result = MsgBox(lang.getText("msg_opencalcfrompart"), 36, lang.getText("msg_loadcalc"))
                    End If
                    ' With several matches and no single selection, confirming only shows a
                    ' type-specific notice for "GearPair" or "Shaft". It then returns "BREAK"
                    ' instead of choosing one.
                    If result = MsgBoxResult.Yes Then
                        Select Case calctype
                            Case "GearPair"
                                MsgBox(lang.getText("msg_multigearcalc"), , msgboxHeadline)
                            Case "Shaft"
                                MsgBox(lang.getText("msg_multishaftcalc"), , msgboxHeadline)
                        End Select
                        calcData = "BREAK"
                    Else
                        calcData = "---"
                    End If
                Else
                    calcData = "---"
                End If
                ' Clears the selection that the feature scan left behind.
                activDoc.ClearSelection2(True)
            End If
            ' Returns to the drawing and restores the part's earlier visibility state before
            ' reactivating the drawing once more at the end.
            If FromDrawing Then
                activDoc = SWApp.ActivateDoc2(drawingTitle, True, errorCode)
                ' A part that was hidden before is made visible and then closed by name.
                If Not partWasVisible Then
                    'dokument wieder schließen
                    partDoc.Visible = True
                    SWApp.CloseDoc(Selected)
                Else
                    ' A part that was already visible is opened again by its referenced name. The
                    ' resulting document is then made visible.
                    activDoc = SWApp.OpenDoc3(Selected, swDocumentTypes_e.swDocPART, True, True, False, False, errorCode)
                End If
                activDoc.Visible = True
                SWApp.DocumentVisible(True, swDocumentTypes_e.swDocPART)
                activDoc = SWApp.ActivateDoc2(drawingTitle, True, errorCode)
            End If
        End If
' Shared exit point for normal flow and for both early GoTo jumps. Each COM reference is released
' only if it was set and really is a COM object.
nix:
        'Aufräumen
        If Not EAparameter Is Nothing Then
            If Marshal.IsComObject(EAparameter) Then Marshal.ReleaseComObject(EAparameter)
            EAparameter = Nothing
        End If
        If Not selmgr Is Nothing Then
            If Marshal.IsComObject(selmgr) Then Marshal.ReleaseComObject(selmgr)
            selmgr = Nothing
        End If
        If Not activDoc Is Nothing Then
            If Marshal.IsComObject(activDoc) Then Marshal.ReleaseComObject(activDoc)
            activDoc = Nothing
        End If
        If Not selectedView Is Nothing Then
            If Marshal.IsComObject(selectedView) Then Marshal.ReleaseComObject(selectedView)
            selectedView = Nothing
        End If
        If Not partDoc Is Nothing Then
            If Marshal.IsComObject(partDoc) Then Marshal.ReleaseComObject(partDoc)
            partDoc = Nothing
        End If
        If Not featselect Is Nothing Then
            If Marshal.IsComObject(featselect) Then Marshal.ReleaseComObject(featselect)
            featselect = Nothing
        End If
        If Not feat Is Nothing Then
            If Marshal.IsComObject(feat) Then Marshal.ReleaseComObject(feat)
            feat = Nothing
        End If
        If Not feateaattrib Is Nothing Then
            If Marshal.IsComObject(feateaattrib) Then Marshal.ReleaseComObject(feateaattrib)
            feateaattrib = Nothing
        End If
        If Not attrdef Is Nothing Then
            If Marshal.IsComObject(attrdef) Then Marshal.ReleaseComObject(attrdef)
            attrdef = Nothing
        End If
        If Not ent Is Nothing Then
            If Marshal.IsComObject(ent) Then Marshal.ReleaseComObject(ent)
            ent = Nothing
        End If
        ' Slot 0 is skipped by the Nothing test, and every collected entity from the scan is
        ' released.
        If Not infos Is Nothing Then
            For id = 0 To infos.Length - 1
                If Not infos(id) Is Nothing Then
                    If Marshal.IsComObject(infos(id)) Then Marshal.ReleaseComObject(infos(id))
                    infos(id) = Nothing
                End If
            Next
        End If
        If Not myBodies Is Nothing Then
            For id = 0 To myBodies.Length - 1
                If Not myBodies(id) Is Nothing Then
                    If Marshal.IsComObject(myBodies(id)) Then Marshal.ReleaseComObject(myBodies(id))
                    myBodies(id) = Nothing
                End If
            Next
        End If
        ' Returns the stored data string, "---" or "BREAK", as chosen above.
        Return calcData
    End Function
End Module
