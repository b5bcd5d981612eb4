' Stores a shaft's line data as XML text in a SolidWorks attribute, and cuts a bore into a part by
' revolving a sketch. saveLinienXMLtoCAD finds a free instance name and registers the
' GALBEDOR_LinienXML definition. It then attaches an instance to the given feature and writes the
' XML into the instance's string parameter. makeBohrung acts only when the module-level shaft has
' a hollow segment with a nonzero diameter. It then opens a sketch on the named plane, calls
' makeSkizzeBohrung, adds a fixed construction line and revolves a cut. Both methods pick older or
' newer API calls by sldwversion and release the COM references they hold at the end.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.CompilerServices
Imports SldWorks
Imports SWSKAddin.Allgemeines
Imports SWSKAddin.c3DKomponentenV7
Imports SWSKAddin.ClConfigManager
Imports SWSKAddin.ClShaft
Imports SWSKAddin.ComponentenDB
Imports SwConst
Imports System.Xml

Partial Module SW

    ''' <summary>
    ''' swFeat is the feature the new attribute instance is attached to; objXML is stored whole as a
    ''' single string.
    ''' </summary>
    Public Sub saveLinienXMLtoCAD(ByRef SWPart As SldWorks.ModelDoc2, ByRef swFeat As Object, ByRef objXML As System.Xml.XmlDocument)
        Dim error_ As Boolean
        Dim myAttributeDef As Object
        Dim Argument_Att As String
        Dim i As Short
        Dim attRef As Object = Nothing
        myAttributeDef = Nothing
        Dim swParameter As Object = Nothing

        Dim swSelMgr As SldWorks.SelectionMgr
        Dim selObj As Object = Nothing
        Dim attVal As Object = Nothing

        swSelMgr = Nothing

        i = 0

        ' Probe GALBEDOR_eAssistant1, 2, … until selection fails, so Argument_Att ends up as the
        ' first unused name. If 1 and 2 already exist, the new attribute is named
        ' GALBEDOR_eAssistant3.
        Do
            i += 1
            Argument_Att = "GALBEDOR_eAssistant" & i
            If Val(sldwversion) < 13 Then
                error_ = SWPart.SelectByID(Argument_Att, "ATTRIBUTE", 0, 0, 0)
            Else
                error_ = SWPart.Extension.SelectByID2(Argument_Att, "ATTRIBUTE", 0, 0, 0, False, 0, Nothing, 0)
            End If
        Loop Until error_ = False

        ' The definition holds one string parameter, GALBEDOR_Linien, which receives the whole XML
        ' text.
        myAttributeDef = SWApp.DefineAttribute("GALBEDOR_LinienXML")
        error_ = myAttributeDef.AddParameter("GALBEDOR_Linien", SwConst.swParamType_e.swParamTypeString, 0.0, 0)

        error_ = myAttributeDef.register

        ' A failed register only shows a message; execution continues, so CreateInstance5 is still
        ' attempted.
        If error_ = False Then
            MsgBox(lang.getText("err_registerAttr"), , msgboxHeadline)
        End If
        ' The instance is created for all configurations under Argument_Att, which the probing
        ' loop found unused at that moment.
        attRef = myAttributeDef.CreateInstance5(SWPart, swFeat, Argument_Att, 0, SwConst.swInConfigurationOpts_e.swAllConfiguration)
        If attRef Is Nothing Then
            MsgBox(lang.getText("err_Attr_not_defined"), , msgboxHeadline)
        End If

        ' The new attribute is selected again by name; whether this selection succeeds decides
        ' below if the XML gets written.
        If Val(sldwversion) < 13 Then
            error_ = SWPart.SelectByID(Argument_Att, "ATTRIBUTE", 0, 0, 0)
        Else
            error_ = SWPart.Extension.SelectByID2(Argument_Att, "ATTRIBUTE", 0, 0, 0, False, 0, Nothing, 0)
        End If

        swSelMgr = SWPart.SelectionManager
        ' Versions before 14 use GetSelectedObject3; later ones use GetSelectedObject6 with mark
        ' -1, which ignores selection marks.
        If Val(sldwversion) < 14 Then
            selObj = swSelMgr.GetSelectedObject3(1)
        Else
            selObj = swSelMgr.GetSelectedObject6(1, -1)
        End If
        If Not selObj Is Nothing Then attVal = selObj.GetSpecificFeature
        ' The parameter is written only when the re-selection succeeded; the selection manager and
        ' the selected object are fetched again here, replacing the references taken above.
        If error_ = True Then
            swSelMgr = SWPart.SelectionManager
            If Val(sldwversion) < 14 Then
                selObj = swSelMgr.GetSelectedObject3(1)
            Else
                selObj = swSelMgr.GetSelectedObject6(1, -1)
            End If

            attVal = selObj.GetSpecificFeature
            swParameter = attVal.GetParameter("GALBEDOR_Linien")
            ' OuterXml holds the full document text, including the root element, so it can be
            ' loaded back as XML.
            swParameter.SetStringValue(objXML.OuterXml)
        End If

        ' Each reference is released only if it is a COM object and then set to Nothing, so the
        ' method drops every handle it obtained.
        If Not (selObj Is Nothing) Then
            If Marshal.IsComObject(selObj) Then Marshal.ReleaseComObject(selObj)
            selObj = Nothing
        End If
        If Not (attVal Is Nothing) Then
            If Marshal.IsComObject(attVal) Then Marshal.ReleaseComObject(attVal)
            attVal = Nothing
        End If
        If Not (swParameter Is Nothing) Then
            If Marshal.IsComObject(swParameter) Then Marshal.ReleaseComObject(swParameter)
            swParameter = Nothing
        End If
        If Not (swSelMgr Is Nothing) Then
            If Marshal.IsComObject(swSelMgr) Then Marshal.ReleaseComObject(swSelMgr)
            swSelMgr = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Ebene1 is the name of the plane the bore sketch is placed on; xmlDoc is passed unchanged to
    ''' makeSkizzeBohrung.
    ''' </summary>
    Public Sub makeBohrung(ByRef part As SldWorks.ModelDoc2, ByRef Ebene1 As String, ByRef xmlDoc As System.Xml.XmlDocument)

        Dim myCallout As SldWorks.Callout
        Dim HasHollowSegments As Boolean
        Dim mark As Integer
        Dim swModelDocExt As SldWorks.ModelDocExtension = Nothing
        myCallout = Nothing
        Dim sketchline As SldWorks.SketchLine
        Dim swSelMgr As SldWorks.SelectionMgr
        Dim myCallData As SldWorks.SelectData = Nothing

        swSelMgr = Nothing
        sketchline = Nothing

        HasHollowSegments = False
        ' A hollow segment counts only if SegD1 or SegD2 is above zero. With SegD1 = 0 and SegD2 =
        ' 0 for every segment, no sketch and no cut are made.
        If shaft.CountHollowSegments > 0 Then
            For i As Integer = 0 To shaft.CountHollowSegments - 1
                If shaft.GetHollowSegment(i).SegD1 > 0 Or shaft.GetHollowSegment(i).SegD2 > 0 Then
                    HasHollowSegments = True
                End If
            Next i
        End If

        swSelMgr = part.SelectionManager
        ' This SelectData is reused below when the construction line's endpoints are selected.
        myCallData = swSelMgr.CreateSelectData

        swModelDocExt = part.Extension

        If HasHollowSegments Then
            If Val(sldwversion) < 13 Then
                swModelDocExt.SelectByID(Ebene1, "PLANE", 0, 0, 0, False, mark, myCallout)
            Else
                swModelDocExt.SelectByID2(Ebene1, "PLANE", 0, 0, 0, False, mark, myCallout, 0)
            End If
            If Val(sldwversion) < 16 Then
                part.InsertSketch2(True)
            Else
                part.SketchManager.InsertSketch(True)
            End If
            makeSkizzeBohrung(part, xmlDoc)
            If Val(sldwversion) < 16 Then
                ' The short line runs from x = -0.01 to x = -0.005 on the sketch x axis, in the
                ' API's meter units.
                sketchline = part.CreateLine2(-0.01, 0, 0, -0.005, 0, 0)
            Else
                sketchline = part.SketchManager.CreateLine(-0.01, 0, 0, -0.005, 0, 0)
            End If
            CObj(sketchline).ConstructionGeometry = True
            ' The start point replaces the current selection and the end point is appended, so
            ' sgFIXED then fixes both endpoints.
            sketchline.GetStartPoint2.Select4(False, myCallData)
            sketchline.GetEndPoint2.Select4(True, myCallData)
            part.SketchAddConstraints("sgFIXED")

            ' 2 * Pi radians is a full 360 degree revolve; versions before 13 call the older
            ' method late-bound through CObj.
            If Val(sldwversion) < 13 Then
                CObj(part).FeatureRevolveCut(2 * Pi, 0, 0, 0)
            Else
                part.FeatureManager.FeatureRevolveCut(2 * Pi, False, 0, 0, 0, False, True)
            End If

        End If

        ' Cleanup runs whether or not a cut was made; references that were never assigned stay
        ' Nothing and are skipped.
        If Not swModelDocExt Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(swModelDocExt) Then Runtime.InteropServices.Marshal.ReleaseComObject(swModelDocExt)
            swModelDocExt = Nothing
        End If

        If Not (myCallout Is Nothing) Then
            If Runtime.InteropServices.Marshal.IsComObject(myCallout) Then Runtime.InteropServices.Marshal.ReleaseComObject(myCallout)
            myCallout = Nothing
        End If

        If Not myCallData Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(myCallData) Then Runtime.InteropServices.Marshal.ReleaseComObject(myCallData)
            myCallData = Nothing
        End If

        If Not swSelMgr Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(swSelMgr) Then Runtime.InteropServices.Marshal.ReleaseComObject(swSelMgr)
            swSelMgr = Nothing
        End If

        If Not sketchline Is Nothing Then
            If Runtime.InteropServices.Marshal.IsComObject(sketchline) Then Runtime.InteropServices.Marshal.ReleaseComObject(sketchline)
            sketchline = Nothing
        End If

    End Sub

End Module
