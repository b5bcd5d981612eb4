' Holds the shared SolidWorks application handle and session flags, together with helpers that
' work through it. makeCnote looks up a named note on the current drawing sheet and rewrites its
' text, or inserts and formats a new note. getpreftoggle and setpreftoggle bracket other work by
' switching three user preference toggles off and later restoring them. savedatatoCAD stores an
' XML document as a string parameter on a new, uniquely numbered attribute attached to a feature.
' API calls that differ between releases branch on sldwversion, and each helper releases the COM
' objects it obtained before returning.
Imports System.Math
Imports SwConst.swSketchSegments_e
Imports SwConst.swDocumentTypes_e
Imports SwConst.swSketchLineProperties_e
Imports SwConst.swSketchInferenceTypes_e

Partial Module SW
    '''''''''''''''''''''''''''''SolidWorks - options
    Public SWApp As SldWorks.SldWorks = Nothing
    Public Const SWVersion2010 As String = "2010 "
    Public Const SWVersion2017 As String = "2018 "
    Public Const sldver As Short = 26  'check GW_SW.ver for correct version
    Public Const msgdebug = False 'variable für debug message = true, sonst false

    Public klickpoint As Boolean
    ''' <summary>
    ''' Version-dependent calls in this module branch on this value: below 13 they use the older
    ''' select calls, below 14 the older selection-manager calls, and below 16 SetAddToDB on the
    ''' document.
    ''' </summary>
    Public sldwversion As Short
    Public bUserdata As Boolean
    Public bMessageGE As Boolean
    Public bfrmOffset As Boolean
    Public abbruch As Boolean

    Public bAbout As Boolean
    Public bOptions As Boolean

    Public auslauf1 As Double
    Public auslauf2 As Double
    Public fraeserRadius As Double

    Public auslaufAnfang As Boolean
    Public auslaufEnde As Boolean

    ''' <summary>
    ''' Creates or updates the note called notename on the drawing's current sheet. A matching
    ''' existing note only gets its text replaced, and its position and format stay as they are. A
    ''' new note takes angle, colour and text format from the arguments only when userstyle is True;
    ''' otherwise only its position and name are set. notetext is passed ByRef and may come back
    ''' changed.
    ''' </summary>
    Private Sub makeCnote(ByRef drawing As Object, ByRef posx As Double, ByRef posy As Double, ByRef notename As String, ByRef notetext As String, ByRef userstyle As Boolean, ByRef texth As Double, ByRef vert As Boolean, ByRef bold As Boolean, ByRef italic As Boolean, ByRef underlined As Boolean, ByRef fontName As String, ByRef fontcolor As String, ByRef CharHeightInPts As Boolean)

        Dim Status As Boolean 'boolean method result
        Dim selobj As Object = Nothing
        Dim Callout As SldWorks.Callout 'a selection container
        Dim swAnnotation As SldWorks.Annotation = Nothing
        Dim swNote As SldWorks.Note = Nothing
        Dim swModelDocExt As SldWorks.ModelDocExtension = Nothing
        Dim swSelMgr As SldWorks.SelectionMgr = Nothing
        Dim swTextFormat As SldWorks.TextFormat = Nothing

        Dim noteSelected As Boolean
        Dim sheetName As String
        Dim objtype As Integer
        Dim selection As Integer

        swAnnotation = Nothing
        swModelDocExt = Nothing
        Callout = Nothing

        ' An empty text becomes two spaces, so no note is inserted with empty text.
        If notetext = "" Then notetext = "  "
        swModelDocExt = drawing.Extension()

        ' AddToDB is switched on for the whole call, through the document below version 16 and
        ' through its SketchManager from 16 on. The clean-up at aufraeumen switches it off again
        ' on both exit paths.
        If Val(sldwversion) < 16 Then

            drawing.SetAddToDB(True)

        Else
            drawing.SketchManager.AddToDB(True)

        End If


        ' Clears any earlier selection so that the lookup below finds the named note as selection
        ' item 1.
        drawing.ClearSelection2(True)

        sheetName = drawing.GetCurrentSheet.GetName

        If Val(sldwversion) < 13 Then

            ' Notes are selected by the name form notename@sheetname, for example Title@Sheet1. A
            ' failed selection falls through to inserting a new note.
            noteSelected = swModelDocExt.SelectByID(notename & "@" & sheetName, "NOTE", 0, 0, 0, False, selection, Callout)
        Else
            noteSelected = swModelDocExt.SelectByID2(notename & "@" & sheetName, "NOTE", 0, 0, 0, False, selection, Callout, 0)
        End If

        If noteSelected Then
            swSelMgr = drawing.SelectionManager
            If Val(sldwversion) < 14 Then

                selection = swSelMgr.GetSelectedObjectCount

            Else
                selection = swSelMgr.GetSelectedObjectCount2(-1)


            End If


            ' The existing note is reused only if the first selected object is a note whose name
            ' matches exactly. Every other case goes on to insert a fresh note below.
            If selection > 0 Then

                If Val(sldwversion) < 14 Then
                    selobj = swSelMgr.GetSelectedObject2(1)

                Else

                    selobj = swSelMgr.GetSelectedObject6(1, -1)


                End If

                If Val(sldwversion) < 14 Then
                    objtype = swSelMgr.GetSelectedObjectType(1)
                Else

                    objtype = swSelMgr.GetSelectedObjectType3(1, -1)

                End If

                If objtype = SwConst.swSelectType_e.swSelNOTES Then

                    If selobj.GetName = notename Then


                        If notetext <> "" Then

                            selobj.SetText(notetext)

                        Else

                            selobj.SetText(" ")
                            selobj.Visible = False

                        End If

                        ' Goes on at the clean-up below, which also switches AddToDB off again.
                        drawing.ClearSelection2(True)

                        GoTo aufraeumen


                    End If

                End If



            End If


        End If


        swAnnotation = Nothing
        ' Reached only when no matching note was found; the note is inserted with the possibly
        ' padded text.
        swNote = drawing.InsertNote(notetext)

        If Not swNote Is Nothing Then

            If userstyle Then

                ' vert rotates the note by Pi/2 radians, which is 90 degrees, and it takes effect
                ' only together with userstyle.
                If vert Then
                    swNote.Angle = Pi / 2.0

                Else
                    swNote.Angle = 0.0

                End If

            End If


            swNote.SetBalloon(0, 0)
            ' The name is set on the note here and again on its annotation in both branches below,
            ' so later calls can find the note by notename.
            swNote.SetName(notename)
            swAnnotation = swNote.GetAnnotation


            If Not swAnnotation Is Nothing Then

                If userstyle Then
                    ' The text format at index 0 is read, changed and written back with
                    ' SetTextFormat, so any properties not set here keep their values.
                    swAnnotation.Color = fontcolor
                    Status = swAnnotation.SetPosition(posx, posy, 0)
                    swTextFormat = swAnnotation.GetTextFormat(0)

                    ' CharHeightInPts decides how texth is applied: as a point size through
                    ' CharHeightInPts, otherwise as a CharHeight value.
                    If CharHeightInPts Then
                        swTextFormat.CharHeightInPts = texth

                    Else
                        swTextFormat.CharHeight = texth

                    End If
                    swTextFormat.Bold = bold
                    swTextFormat.Italic = italic
                    swTextFormat.Underline = underlined
                    swTextFormat.TypeFaceName = fontName

                    Status = swAnnotation.SetTextFormat(0, False, swTextFormat)
                    Status = swAnnotation.SetName(notename)


                Else

                    If texth = 0.0 Then texth = swAnnotation.GetTextFormat(0).CharHeight


                    ' Without user style only position and name are applied, so the note keeps the
                    ' drawing's default text format.
                    Status = swAnnotation.SetPosition(posx, posy, 0)
                    Status = swAnnotation.SetName(notename)

                End If

            End If

        End If

' Common exit for the update path, which arrives by GoTo, and for the insert path, which falls
' through.
aufraeumen:
        drawing.ClearSelection2(True)

        If Val(sldwversion) < 16 Then

            drawing.SetAddToDB(False)

        Else

            drawing.SketchManager.AddToDB(False)

        End If


        If Not swNote Is Nothing Then
            ' Each held COM reference is released only if it is a runtime-callable wrapper and is
            ' then dropped, so the .NET side does not keep the SolidWorks objects alive.
            If System.Runtime.InteropServices.Marshal.IsComObject(swNote) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(swNote)
            swNote = Nothing

        End If

        If Not swSelMgr Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(swSelMgr) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(swSelMgr)
            swSelMgr = Nothing

        End If

        If Not selobj Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(selobj) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(selobj)
            selobj = Nothing
        End If

        If Not swTextFormat Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(swTextFormat) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(swTextFormat)
            swTextFormat = Nothing

        End If


        If Not swAnnotation Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(swAnnotation) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(swAnnotation)
            swAnnotation = Nothing

        End If

        If Not swModelDocExt Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(swModelDocExt) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(swModelDocExt)
            swModelDocExt = Nothing

        End If


        If Not Callout Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(Callout) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Callout)
            Callout = Nothing


        End If

    End Sub


    ''' <summary>
    ''' Values of preference toggles 10, 75 and 11, saved by getpreftoggle and written back by
    ''' setpreftoggle.
    ''' </summary>
    Dim swDisplayTemporaryAxestoggle, swinputdimtoggle, swsinglecommandtoggle, swfullyconstrainedtoggle As Boolean

    ''' <summary>
    ''' Switches off each of the three preferences that is currently on and records that it was on.
    ''' Call this before the work that needs them off, then call setpreftoggle afterwards.
    ''' </summary>
    Private Sub getpreftoggle()


        If SWApp IsNot Nothing Then
            Dim inputdim As Boolean = SWApp.GetUserPreferenceToggle(10)
            Dim singlecommand As Boolean = SWApp.GetUserPreferenceToggle(75)
            Dim fullyconstrained As Boolean = SWApp.GetUserPreferenceToggle(11)


            ' A toggle that is already off leaves its field untouched, so the field keeps False or
            ' whatever an earlier call stored.
            If inputdim = True Then

                swinputdimtoggle = inputdim
                SWApp.SetUserPreferenceToggle(10, False)

            End If



            If singlecommand = True Then

                swsinglecommandtoggle = singlecommand
                SWApp.SetUserPreferenceToggle(75, False)

            End If

            If fullyconstrained = True Then

                swfullyconstrainedtoggle = fullyconstrained
                SWApp.SetUserPreferenceToggle(11, False)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes the saved values back to all three preferences, so each preference that getpreftoggle
    ''' found on is turned on again.
    ''' </summary>
    Private Sub setpreftoggle()

        If SWApp IsNot Nothing Then

            SWApp.SetUserPreferenceToggle(10, swinputdimtoggle)

            SWApp.SetUserPreferenceToggle(75, swsinglecommandtoggle)

            SWApp.SetUserPreferenceToggle(11, swfullyconstrainedtoggle)

        End If

    End Sub


    Public bodyList As List(Of String)


    ''' <summary>
    ''' Attaches objXML, serialised as one string, to swFeat through a new instance of the GWJeA
    ''' attribute definition. The instance takes the first free name in the numbered series, so
    ''' instances stored earlier on the part are not overwritten.
    ''' </summary>
    Public Sub savedatatoCAD(ByRef SWPart As SldWorks.ModelDoc2, ByRef swFeat As Object, ByRef objXML As System.Xml.XmlDocument)

        Dim swAttr As Object = Nothing
        Dim attname As String
        Dim attNumber As Short
        Dim flag As Boolean
        Dim theFeat As Object = Nothing

        Dim myParameter As Object = Nothing
        Dim selection As Integer
        Dim ent As Object
        Dim swSelMgr As SldWorks.SelectionMgr = Nothing

        ' Probes names until one cannot be selected. For example, with GALBEDOR_eAssistant1 and
        ' GALBEDOR_eAssistant2 present, attname ends as GALBEDOR_eAssistant3.
        attNumber = 0
        Do
            attNumber = attNumber + 1

            attname = "GALBEDOR_eAssistant" & attNumber

            ' Probing uses SelectByID on the document below version 13 and SelectByID2 on its
            ' extension from 13 on; the same split applies to the selection after the instance is
            ' created.
            If Val(sldwversion) < 13 Then

                flag = SWPart.SelectByID(attname, "ATTRIBUTE", 0, 0, 0)
            Else
                flag = SWPart.Extension.SelectByID2(attname, "ATTRIBUTE", 0, 0, 0, False, selection, Nothing, 0)
            End If

        Loop While flag

        ' The definition holds a single string parameter, which later receives the XML.
        swAttr = SWApp.DefineAttribute("GWJeA")
        flag = swAttr.AddParameter("GALBEDOR_eACalculation_Data", SwConst.swParamType_e.swParamTypeString, 0.0, 0)
        flag = swAttr.register

        ' A failed registration only shows a message, and execution continues to CreateInstance5.
        If Not flag Then MsgBox(lang.getText("err_registerAttr"), 0, msgboxHeadline)

        ' The instance is bound to swFeat under attname and applies in all configurations.
        theFeat = swAttr.CreateInstance5(SWPart, swFeat, attname, 0, SwConst.swInConfigurationOpts_e.swAllConfiguration)

        If theFeat Is Nothing Then MsgBox(lang.getText("err_Attr_not_defined"), 0, msgboxHeadline)

        ' The new instance is then selected by its name, and the feature behind that selection is
        ' used to reach its parameter.
        If Val(sldwversion) < 13 Then

            flag = SWPart.SelectByID(attname, "ATTRIBUTE", 0, 0, 0)
        Else
            flag = SWPart.Extension.SelectByID2(attname, "ATTRIBUTE", 0, 0, 0, False, selection, Nothing, 0)
        End If

        swSelMgr = SWPart.SelectionManager

        If Val(sldwversion) < 14 Then
            ent = swSelMgr.GetSelectedObject3(1)
        Else
            ent = swSelMgr.GetSelectedObject6(1, -1)
        End If


        If Not ent Is Nothing Then theFeat = ent.GetSpecificFeature

        ' The XML is written only when that selection succeeds. OuterXml includes the root
        ' element, so the whole document goes into the parameter string.
        If flag Then

            swSelMgr = SWPart.SelectionManager

            If Val(sldwversion) < 14 Then
                ent = swSelMgr.GetSelectedObject3(1)
            Else
                ent = swSelMgr.GetSelectedObject6(1, -1)
            End If


            theFeat = ent.GetSpecificFeature
            myParameter = theFeat.GetParameter("GALBEDOR_eACalculation_Data")
            myParameter.SetStringValue(objXML.OuterXml)

        End If

        ' Releases the COM objects obtained in this method one after another, each only if it is a
        ' COM wrapper.
        If Not ent Is Nothing Then

            If System.Runtime.InteropServices.Marshal.IsComObject(ent) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(ent)

            ent = Nothing

        End If


        If Not theFeat Is Nothing Then

            If System.Runtime.InteropServices.Marshal.IsComObject(theFeat) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(theFeat)

            theFeat = Nothing

        End If


        If Not myParameter Is Nothing Then


            If System.Runtime.InteropServices.Marshal.IsComObject(myParameter) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(myParameter)

            myParameter = Nothing

        End If

        If Not swSelMgr Is Nothing Then

            If System.Runtime.InteropServices.Marshal.IsComObject(swSelMgr) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(swSelMgr)

            swSelMgr = Nothing
        End If

    End Sub


End Module
