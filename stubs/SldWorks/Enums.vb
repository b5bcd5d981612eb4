' Stand-in for the CAD host (not the real product, no geometry kernel): the SwConst enums the add-in uses.
' Values are the stand-in's own. Fixed by the add-in's literal comparisons: swDocPART = 1, swIsometricView = 7,
' swSelSKETCHES = 9 (a sketch feature), swSelNOTES = 15 (a note), swSelBODYFEATURES = 22 (a body feature),
' swEndCondBlind = 0 and swEndCondThroughAll = 1, swDwgPaperAsize = 0 (where other callers pass 0).
Namespace SwConst

    Public Enum swBodyType_e
        swAllBodies = -1
    End Enum

    Public Enum swDocumentTypes_e
        swDocNONE = 0
        swDocPART = 1
        swDocASSEMBLY = 2
        swDocDRAWING = 3
    End Enum

    Public Enum swDwgPaperSizes_e
        swDwgPaperAsize = 0
    End Enum

    Public Enum swEndConditions_e
        swEndCondBlind = 0
        swEndCondThroughAll = 1
    End Enum

    Public Enum swInConfigurationOpts_e
        swAllConfiguration = 2
    End Enum

    Public Enum swParamType_e
        swParamTypeString = 3
    End Enum

    Public Enum swRefPlaneReferenceConstraint_e
        swRefPlaneReferenceConstraint_Distance = 8
    End Enum

    ''' <summary>Selection types returned by SelectionMgr.GetSelectedObjectType*; the SelectByID2 type strings map onto them.</summary>
    Public Enum swSelectType_e
        swSelNOTHING = 0
        swSelEDGES = 1
        swSelFACES = 2
        swSelDATUMPLANES = 4
        swSelDATUMAXES = 5
        swSelSKETCHES = 9
        swSelSKETCHSEGS = 10
        swSelSKETCHPOINTS = 11
        swSelDRAWINGVIEWS = 12
        swSelDIMENSIONS = 14
        swSelNOTES = 15
        swSelSHEETS = 16
        swSelBODYFEATURES = 22
        swSelREFCURVES = 23
        swSelATTRIBUTES = 30
        swSelEXTSKETCHPOINTS = 31
    End Enum

    Public Enum swSketchInferenceTypes_e
        swSketchInferenceNone = 0
    End Enum

    Public Enum swSketchLineProperties_e
        swSketchLineConstruction = 1
    End Enum

    Public Enum swSketchSegments_e
        swSketchLINE = 0
    End Enum

    Public Enum swStandardViews_e
        swIsometricView = 7
    End Enum

    Public Enum swStartConditions_e
        swStartSketchPlane = 0
    End Enum

    Public Enum swTangencyType_e
        swTangencyNone = 0
    End Enum

    Public Enum swTwistControlType_e
        swTwistControlKeepNormalConstant = 1
    End Enum

    Public Enum swUserPreferenceStringValue_e
        swDefaultTemplatePart = 8
        swDefaultTemplateDrawing = 10
    End Enum

    Public Enum swUserPreferenceToggle_e
        swDisplayTemporaryAxes = 43
    End Enum

End Namespace

Namespace SWPublished

    ''' <summary>The add-in interface the host loads: ConnectToSW on start, DisconnectFromSW on unload.</summary>
    Public Interface SwAddin
        Function ConnectToSW(ThisSW As Object, Cookie As Integer) As Boolean
        Function DisconnectFromSW() As Boolean
    End Interface

End Namespace
