' Reads a calculation XML document into public fields for one gear of a bevel gear pair, chosen by
' its number, and also reads values for both gears of the pair. SetData walks every BevelGear
' element. The first one fills the _ritzel fields and later ones fill the _rad fields. Only the
' element whose nr equals the requested number fills the gear-specific geometry, tool and tip-cone
' fields. SetData then finds that gear's ToothShape element, loads five further XML documents
' named by its children's text, and sorts their CADDATA, Patch and TipPatch node lists by profile
' index and flank side. createPoint3DArray turns each list into a thinned Point3D array. Fields
' are overwritten as parsing goes, so a failed call can leave old and new values mixed.
#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region

#Region "Imports"

Imports System.Xml

#End Region

Class ClBevelgear

    'Dat file mod
    Public Const ANZAHLPROFILE As Integer = 5
    'XML Data
    Public Const SPIRALMODULNAME As String = "SpiralBevelGearApplet"

    'Ausgabedaten aus Programm laden:
    Public bk As Double             'Fußradius der Schneide
    Public dB As Double             'Schneidenlage
    Public dR As Double             'Schneidenlage
    Public delta_aik As Double
    Public d_aik As Double
    Public innerTipCone As Double
    ''' <summary>
    ''' Set True only when the selected gear's AdendumReduction element carries a bk attribute; bk,
    ''' d_aik and delta_aik are read only in that case and otherwise keep whatever they held before.
    ''' </summary>
    Public kopfkürzung As Boolean
    Public LA As Double             'Werkzeugbreite
    Public lB As Double             'Schneidenlage
    Public lR As Double             'Schneidenlage
    Public LW As Double             'Werkzeugbreite
    Public outerTipCone As Double
    Public pitchAngle As Double
    Public tB As Double             'Kopffreischneidentiefe
    Public tBB As Double            'Halsfreischneidentiefe
    Public tE As Double             'Schneidenlage
    Public tH As Double             'Schneidenlage
    Public toothTraceName As String 'Zahnflankenform


#Region "XMl-Variablen"
    ''' <summary>
    ''' Fields ending in _ritzel come from the first BevelGear element in document order and fields
    ''' ending in _rad from every later one, so with more than two BevelGear elements the last one
    ''' wins; both sides are read whatever gearnr is.
    ''' </summary>
    Public teethCount_ritzel As Integer
    Public teethCount_rad As Integer

    Public shaftAngle As Double
    Public hypoidOffset As Double
    'Bezugsprofildaten
    Public meanNormalModule As Double
    Public outerTransverseModule As Double
    ' Zahnradgeometrie 
    Public isRitzel As Boolean
    Public pitchDiameter_outer_ritzel As Double
    Public pitchDiameter_outer_rad As Double
    Public pitchDiameter_mean_ritzel As Double
    Public pitchDiameter_mean_rad As Double
    Public faceWidth As Double
    Public helixAngle As Double
    Public helixAngleDirection_ritzel As Boolean
    Public helixAngleDirection_rad As Boolean
    Public thicknessModificationCoefficient As Double
    Public profileShift As Double
    Public pressureAngle As Double
    'Genauigkeit
    Public accuracy_grade As Integer
    Public backlash_j_et_min As Double
    Public backlash_j_et_max As Double
    'Maschinendaten
    Public numberOfBladeGroups_ritzel As Integer
    Public numberOfBladeGroups_rad As Integer
    Public cutterRadius As Double

    'Punkte/Flankenformdaten
    Public kopfabrundungLeftPunkteArray(ClBevelgear.ANZAHLPROFILE - 1)() As Point3D
    Public protuberanzgeradeLeftPunkteArray(ClBevelgear.ANZAHLPROFILE - 1)() As Point3D
    Public hauptschneideLeftPunkteArray(ClBevelgear.ANZAHLPROFILE - 1)() As Point3D

    ''' <summary>
    ''' Right-flank arrays come from CADDATA elements whose parent has side "right", the left ones
    ''' from side "left".
    ''' </summary>
    Public kopfabrundungRightPunkteArray(ClBevelgear.ANZAHLPROFILE - 1)() As Point3D
    Public protuberanzgeradeRightPunkteArray(ClBevelgear.ANZAHLPROFILE - 1)() As Point3D
    Public hauptschneideRightPunkteArray(ClBevelgear.ANZAHLPROFILE - 1)() As Point3D
    'Profilpatch
    Public tipPatchPunkteArray(ClBevelgear.ANZAHLPROFILE - 1)() As Point3D
    Public patchPunkteArray(ClBevelgear.ANZAHLPROFILE - 1)() As Point3D

    ''' <summary>
    ''' Assigned only as the last step of a successful SetData, so after an early exit or exception
    ''' it still holds the previous document.
    ''' </summary>
    Public XML_Data As XmlDocument                    'XML-Daten als LoadXML

    'Datendatei:
    Public modulName As String

    'Bezugsprofil
    Public kopfrundungsradius_rho_ao_ritzel As Double
    Public kopfhoehe_h_aP_ritzel As Double
    Public fusshoehe_h_fP_ritzel As Double
    Public kopfrundungsradius_rho_ao_rad As Double
    Public kopfhoehe_h_aP_rad As Double
    Public fusshoehe_h_fP_rad As Double
    Public bohrungsdurchmesser As Double
#End Region

    ''' <summary>
    ''' Fills the fields for gear gearnr from objCalcXML and returns True only when every step
    ''' succeeded, including all five tooth-shape documents. It returns False without a message when
    ''' no ToothShape element exists, or when none belongs to gearnr and has children. It also
    ''' returns False on any exception, for example a BevelGear or ToothShape parent without nr, no
    ''' userInfo element, fewer than five tooth-shape children or a missing flank list. Fields read
    ''' before the failure stay overwritten.
    ''' </summary>
    Public Function SetData(ByRef objCalcXML As XmlDocument, ByRef gearnr As Short) As Boolean
        Try

            Dim bevelgearNodeList As XmlNodeList
            Dim bevelgearChildNodes As XmlNodeList
            Dim resultChildNodes As XmlNodeList
            Dim MouldingBodyChildNodes As XmlNodeList
            Dim ToothShapeNodeList As XmlNodeList
            Dim ToothShapeChildNodes As XmlNodeList
            Dim PatchNodeList As XmlNodeList
            Dim CADDATANodeList As XmlNodeList
            Dim CADDATANodeList2 As XmlNodeList
            Dim PunkteNodeList(ClBevelgear.ANZAHLPROFILE - 1) As XmlNodeList
            Dim PunkteNodeList2(ClBevelgear.ANZAHLPROFILE - 1) As XmlNodeList
            Dim PunkteNodeList3(ClBevelgear.ANZAHLPROFILE - 1) As XmlNodeList
            Dim RightPunkteNodeList(ClBevelgear.ANZAHLPROFILE - 1) As XmlNodeList
            Dim RightPunkteNodeList2(ClBevelgear.ANZAHLPROFILE - 1) As XmlNodeList
            Dim RightPunkteNodeList3(ClBevelgear.ANZAHLPROFILE - 1) As XmlNodeList
            Dim PatchPunkteNodeList(ClBevelgear.ANZAHLPROFILE - 1) As XmlNodeList
            Dim TipPatchPunkteNodeList(ClBevelgear.ANZAHLPROFILE - 1) As XmlNodeList
            'variablen zum Durchsuchen der XMl-Datei
            Dim Index1BevelGear As Integer
            Dim Index1ResultElement As Integer
            Dim Index1PitchDiameter As Integer
            Dim Index1MachineData As Integer
            Dim Index1MachineData2 As Integer
            Dim Index1MouldingBody As Integer
            Dim Index1AdendumReduction As Integer
            Dim Index1TipCone As Integer
            Dim Index1ToothShape As Integer
            Dim Index1ToothShapeChildern As Integer
            Dim Index1CADDATAElement As Integer
            Dim Index1CADDATAElement2 As Integer
            'Node für aktuelle Verzahnungsstufe
            Dim toothShapeNode As XmlNode = Nothing
            'XML-Daten als LoadXML
            Dim objToothXML As XmlDocument

            ' GetElementsByTagName searches the whole document in document order, so BevelGear
            ' elements at any depth take part in the index-based side assignment below.
            bevelgearNodeList = objCalcXML.GetElementsByTagName("BevelGear")
            If gearnr = 0 Then
                isRitzel = True
            Else
                isRitzel = False
            End If
            For Index1BevelGear = 0 To bevelgearNodeList.Count - 1
                If Index1BevelGear = 0 Then
                    ' teethCount is read as a Double and rounded by CInt, which rounds halves to
                    ' even, so 16.5 would give 16 and 17.5 would give 18.
                    teethCount_ritzel = CInt(XML.getAttrValuedbl(bevelgearNodeList(Index1BevelGear), "teethCount"))
                    helixAngleDirection_ritzel = CBool(XML.getAttrValue(bevelgearNodeList(Index1BevelGear), "helixAngleDirection"))
                Else
                    teethCount_rad = CInt(XML.getAttrValuedbl(bevelgearNodeList(Index1BevelGear), "teethCount"))
                    helixAngleDirection_rad = CBool(XML.getAttrValue(bevelgearNodeList(Index1BevelGear), "helixAngleDirection"))
                End If

                bevelgearChildNodes = bevelgearNodeList(Index1BevelGear).ChildNodes
                For Index1ResultElement = 0 To bevelgearChildNodes.Count - 1
                    ' Result, MachineData and ReferenceProfile children are read for every gear
                    ' into its own side's fields; the selected gear's Result and MachineData are
                    ' scanned again below for further values.
                    If bevelgearChildNodes(Index1ResultElement).Name = "Result" Then
                        resultChildNodes = bevelgearChildNodes(Index1ResultElement).ChildNodes
                        For Index1PitchDiameter = 0 To resultChildNodes.Count - 1
                            If resultChildNodes(Index1PitchDiameter).Name = "PitchDiameter" Then
                                If Index1BevelGear = 0 Then
                                    pitchDiameter_mean_ritzel = XML.getAttrValuedbl(resultChildNodes(Index1PitchDiameter), "mean")
                                    pitchDiameter_outer_ritzel = XML.getAttrValuedbl(resultChildNodes(Index1PitchDiameter), "outer")
                                Else
                                    pitchDiameter_mean_rad = XML.getAttrValuedbl(resultChildNodes(Index1PitchDiameter), "mean")
                                    pitchDiameter_outer_rad = XML.getAttrValuedbl(resultChildNodes(Index1PitchDiameter), "outer")
                                End If
                            End If
                        Next
                    End If
                    If bevelgearChildNodes(Index1ResultElement).Name = "MachineData" Then
                        resultChildNodes = bevelgearChildNodes(Index1ResultElement).ChildNodes
                        For Index1MachineData = 0 To resultChildNodes.Count - 1
                            If resultChildNodes(Index1MachineData).Name = "MillingHead" Then
                                If Index1BevelGear = 0 Then
                                    numberOfBladeGroups_ritzel = CInt(XML.getAttrValuedbl(resultChildNodes(Index1MachineData), "numberOfBladeGroups"))
                                Else
                                    numberOfBladeGroups_rad = CInt(XML.getAttrValuedbl(resultChildNodes(Index1MachineData), "numberOfBladeGroups"))
                                End If
                            End If
                        Next
                    End If

                    If bevelgearChildNodes(Index1ResultElement).Name = "ReferenceProfile" Then
                        If Index1BevelGear = 0 Then
                            kopfrundungsradius_rho_ao_ritzel = XML.getAttrValuedbl(bevelgearChildNodes(Index1ResultElement), "kopfrundungsradius_rho_ao")
                            kopfhoehe_h_aP_ritzel = XML.getAttrValuedbl(bevelgearChildNodes(Index1ResultElement), "kopfhoehe_h_aP")
                            fusshoehe_h_fP_ritzel = XML.getAttrValuedbl(bevelgearChildNodes(Index1ResultElement), "fusshoehe_h_fP")
                        Else
                            kopfrundungsradius_rho_ao_rad = XML.getAttrValuedbl(bevelgearChildNodes(Index1ResultElement), "kopfrundungsradius_rho_ao")
                            kopfhoehe_h_aP_rad = XML.getAttrValuedbl(bevelgearChildNodes(Index1ResultElement), "kopfhoehe_h_aP")
                            fusshoehe_h_fP_rad = XML.getAttrValuedbl(bevelgearChildNodes(Index1ResultElement), "fusshoehe_h_fP")
                        End If
                    End If

                Next
                ' Only the BevelGear whose nr attribute, converted with CDbl, equals gearnr
                ' supplies the gear-specific fields; an element without nr makes GetNamedItem
                ' return Nothing and the Value access throws, ending SetData with False.
                If CDbl(bevelgearNodeList(Index1BevelGear).Attributes.GetNamedItem("nr").Value) = gearnr Then
                    toothTraceName = XML.getAttrValue(bevelgearNodeList(Index1BevelGear), "toothTraceName")
                    meanNormalModule = XML.getAttrValuedbl(bevelgearNodeList(Index1BevelGear), "meanNormalModule")
                    pressureAngle = XML.getAttrValuedbl(bevelgearNodeList(Index1BevelGear), "pressureAngle")
                    helixAngle = XML.getAttrValuedbl(bevelgearNodeList(Index1BevelGear), "helixAngle")
                    faceWidth = XML.getAttrValuedbl(bevelgearNodeList(Index1BevelGear), "faceWidth")
                    thicknessModificationCoefficient = XML.getAttrValuedbl(bevelgearNodeList(Index1BevelGear), "thicknessModificationCoefficient")
                    profileShift = XML.getAttrValuedbl(bevelgearNodeList(Index1BevelGear), "profileShift")
                    ' Reassigned to the same element's children so the scan below covers the
                    ' selected gear only.
                    bevelgearChildNodes = bevelgearNodeList(Index1BevelGear).ChildNodes
                    For Index1MouldingBody = 0 To bevelgearChildNodes.Count - 1
                        If bevelgearChildNodes(Index1MouldingBody).Name = "MouldingBody" Then
                            LA = XML.getAttrValuedbl(bevelgearChildNodes(Index1MouldingBody), "LA")
                            LW = XML.getAttrValuedbl(bevelgearChildNodes(Index1MouldingBody), "LW")
                            tB = XML.getAttrValuedbl(bevelgearChildNodes(Index1MouldingBody), "tB")
                            tBB = XML.getAttrValuedbl(bevelgearChildNodes(Index1MouldingBody), "tBB")
                            MouldingBodyChildNodes = bevelgearChildNodes(Index1MouldingBody).ChildNodes
                            For Index1AdendumReduction = 0 To MouldingBodyChildNodes.Count - 1
                                ' GearBody and AdendumReduction are looked up only as children of
                                ' MouldingBody; elsewhere they are ignored.
                                If MouldingBodyChildNodes(Index1AdendumReduction).Name = "GearBody" Then
                                    dB = XML.getAttrValuedbl(MouldingBodyChildNodes(Index1AdendumReduction), "dB")
                                    dR = XML.getAttrValuedbl(MouldingBodyChildNodes(Index1AdendumReduction), "dR")
                                    lB = XML.getAttrValuedbl(MouldingBodyChildNodes(Index1AdendumReduction), "lB")
                                    lR = XML.getAttrValuedbl(MouldingBodyChildNodes(Index1AdendumReduction), "lR")
                                    tE = XML.getAttrValuedbl(MouldingBodyChildNodes(Index1AdendumReduction), "tE")
                                    tH = XML.getAttrValuedbl(MouldingBodyChildNodes(Index1AdendumReduction), "tH")
                                    bohrungsdurchmesser = XML.getAttrValuedbl(MouldingBodyChildNodes(Index1AdendumReduction), "B")
                                    ' A negative B is stored as 0, so -2.5 becomes 0.0 while 40.0
                                    ' is kept.
                                    If bohrungsdurchmesser < 0.0 Then bohrungsdurchmesser = 0.0
                                End If
                                If MouldingBodyChildNodes(Index1AdendumReduction).Name = "AdendumReduction" Then
                                    Dim ele As XmlElement = CType(MouldingBodyChildNodes(Index1AdendumReduction), XmlElement)
                                    ' The presence of bk, not its value, decides kopfkürzung; the
                                    ' cast to XmlElement above gives access to HasAttribute.
                                    If ele.HasAttribute("bk") Then
                                        kopfkürzung = True
                                        bk = XML.getAttrValuedbl(MouldingBodyChildNodes(Index1AdendumReduction), "bk")
                                        d_aik = XML.getAttrValuedbl(MouldingBodyChildNodes(Index1AdendumReduction), "d_aik")
                                        delta_aik = XML.getAttrValuedbl(MouldingBodyChildNodes(Index1AdendumReduction), "delta_aik")
                                    Else
                                        kopfkürzung = False
                                    End If
                                End If
                            Next
                        End If
                        ' pitchAngle, outerTransverseModule and the TipCone limits come only from
                        ' the selected gear's Result; several TipCone children leave the last
                        ' one's values.
                        If bevelgearChildNodes(Index1MouldingBody).Name = "Result" Then
                            pitchAngle = XML.getAttrValuedbl(bevelgearChildNodes(Index1MouldingBody), "pitchAngle")
                            outerTransverseModule = XML.getAttrValuedbl(bevelgearChildNodes(Index1MouldingBody), "outerTransverseModule")
                            MouldingBodyChildNodes = bevelgearChildNodes(Index1MouldingBody).ChildNodes
                            For Index1TipCone = 0 To MouldingBodyChildNodes.Count - 1
                                If MouldingBodyChildNodes(Index1TipCone).Name = "TipCone" Then
                                    innerTipCone = XML.getAttrValuedbl(MouldingBodyChildNodes(Index1TipCone), "inner")
                                    outerTipCone = XML.getAttrValuedbl(MouldingBodyChildNodes(Index1TipCone), "outer")
                                End If
                            Next
                        End If
                        If bevelgearChildNodes(Index1MouldingBody).Name = "Accuracy" Then
                            accuracy_grade = CInt(XML.getAttrValuedbl(bevelgearChildNodes(Index1MouldingBody), "grade"))
                        End If
                        ' cutterRadius comes from the selected gear's MillingHead, while
                        ' numberOfBladeGroups was read above for both sides.
                        If bevelgearChildNodes(Index1MouldingBody).Name = "MachineData" Then
                            MouldingBodyChildNodes = bevelgearChildNodes(Index1MouldingBody).ChildNodes
                            For Index1MachineData2 = 0 To MouldingBodyChildNodes.Count - 1
                                If MouldingBodyChildNodes(Index1MachineData2).Name = "MillingHead" Then
                                    cutterRadius = XML.getAttrValuedbl(MouldingBodyChildNodes(Index1MachineData2), "cutterRadius")
                                End If
                            Next
                        End If

                    Next
                End If
            Next
            ' Only the first BevelGearPair and the first Backlash_j_et element are read; when one
            ' is absent its fields keep their previous values instead of failing.
            bevelgearNodeList = objCalcXML.GetElementsByTagName("BevelGearPair")
            If Not bevelgearNodeList.Item(0) Is Nothing Then
                shaftAngle = XML.getAttrValuedbl(bevelgearNodeList.Item(0), "shaftAngle")
                hypoidOffset = XML.getAttrValuedbl(bevelgearNodeList.Item(0), "hypoidOffset")
            End If

            bevelgearNodeList = objCalcXML.GetElementsByTagName("Backlash_j_et")
            If Not bevelgearNodeList.Item(0) Is Nothing Then
                backlash_j_et_min = XML.getAttrValuedbl(bevelgearNodeList.Item(0), "min")
                backlash_j_et_max = XML.getAttrValuedbl(bevelgearNodeList.Item(0), "max")
            End If


            ' A userInfo element with a modulName attribute is required: without it the Nothing
            ' node or attribute throws and SetData returns False.
            bevelgearNodeList = objCalcXML.GetElementsByTagName("userInfo")
            modulName = bevelgearNodeList(0).Attributes.GetNamedItem("modulName").Value

            ToothShapeNodeList = objCalcXML.GetElementsByTagName("ToothShape")
            If Not ToothShapeNodeList.Item(0) Is Nothing Then
                For Index1ToothShape = 0 To ToothShapeNodeList.Count - 1
                    ' Every ToothShape's parent needs an nr attribute; among the matches that have
                    ' children, the last one in document order is kept.
                    If CDbl(ToothShapeNodeList(Index1ToothShape).ParentNode.Attributes.GetNamedItem("nr").Value) = gearnr And ToothShapeNodeList(Index1ToothShape).HasChildNodes Then
                        toothShapeNode = ToothShapeNodeList(Index1ToothShape)
                    End If
                Next Index1ToothShape
            Else
                ' Exit Function without Return leaves the Boolean result False; the scalar fields
                ' are already overwritten while the point arrays and XML_Data keep their old
                ' contents.
                Exit Function
            End If
            If Not toothShapeNode Is Nothing Then
                ToothShapeChildNodes = toothShapeNode.ChildNodes
                If Not ToothShapeChildNodes(0) Is Nothing Then
                    ' The literal 4 equals ANZAHLPROFILE - 1, as does the array-building loop
                    ' further down, so both must change together with the constant. Fewer than
                    ' five children makes the indexer return Nothing and InnerText throw, so
                    ' SetData returns False; extra children are ignored.
                    For Index1ToothShapeChildern = 0 To 4 'maximale Anzahl der Profile
                        objToothXML = New XmlDocument()
                        ' With no resolver set, external DTDs and entities referenced by each
                        ' profile document are not fetched.
                        objToothXML.XmlResolver = Nothing
                        ' Load treats the child's text as a file path or URI, not as markup, so
                        ' each profile comes from its own document.
                        objToothXML.Load(ToothShapeChildNodes(Index1ToothShapeChildern).InnerText)

                        ' Every CADDATA is sorted by its parent's side; a later CADDATA for the
                        ' same side overwrites the lists taken from an earlier one.
                        CADDATANodeList = objToothXML.GetElementsByTagName("CADDATA") 'rechte Flanke Patchdaten, linke Konstruktionsdaten
                        If Not CADDATANodeList.Item(0) Is Nothing Then
                            For Index1CADDATAElement = 0 To CADDATANodeList.Count - 1
                                CADDATANodeList2 = CADDATANodeList(Index1CADDATAElement).ChildNodes
                                ' A parent without a side attribute throws; side values other than
                                ' left and right are skipped.
                                If CADDATANodeList(Index1CADDATAElement).ParentNode.Attributes.GetNamedItem("side").Value = "left" Then
                                    For Index1CADDATAElement2 = 0 To CADDATANodeList2.Count - 1
                                        ' Only these three child names are kept; any other child
                                        ' is ignored, and a repeated name leaves the last list.
                                        Select Case CADDATANodeList2(Index1CADDATAElement2).Name
                                            Case "Kopfabrundung"
                                                PunkteNodeList(Index1ToothShapeChildern) = CADDATANodeList2(Index1CADDATAElement2).ChildNodes
                                            Case "Protuberanzgerade"
                                                PunkteNodeList2(Index1ToothShapeChildern) = CADDATANodeList2(Index1CADDATAElement2).ChildNodes
                                            Case "Hauptschneide"
                                                PunkteNodeList3(Index1ToothShapeChildern) = CADDATANodeList2(Index1CADDATAElement2).ChildNodes

                                        End Select
                                    Next
                                    'die Konstruktionsdaten gehen bis zur y-Achse und zeigen in die negative y-Richtung
                                ElseIf CADDATANodeList(Index1CADDATAElement).ParentNode.Attributes.GetNamedItem("side").Value = "right" Then
                                    For Index1CADDATAElement2 = 0 To CADDATANodeList2.Count - 1
                                        Select Case CADDATANodeList2(Index1CADDATAElement2).Name
                                            Case "Kopfabrundung"
                                                RightPunkteNodeList(Index1ToothShapeChildern) = CADDATANodeList2(Index1CADDATAElement2).ChildNodes
                                            Case "Protuberanzgerade"
                                                RightPunkteNodeList2(Index1ToothShapeChildern) = CADDATANodeList2(Index1CADDATAElement2).ChildNodes
                                            Case "Hauptschneide"
                                                RightPunkteNodeList3(Index1ToothShapeChildern) = CADDATANodeList2(Index1CADDATAElement2).ChildNodes
                                        End Select
                                    Next

                                End If
                            Next
                        End If
                        PatchNodeList = objToothXML.GetElementsByTagName("Patch") 'rechte Flanke Patchdaten, linke Konstruktionsdaten
                        ' Only the first Patch in this document is used; when it is absent the
                        ' slot stays Nothing and the array loop below then fails.
                        If Not PatchNodeList(0) Is Nothing Then
                            PatchPunkteNodeList(Index1ToothShapeChildern) = PatchNodeList(0).ChildNodes
                        End If

                        PatchNodeList = objToothXML.GetElementsByTagName("TipPatch") 'rechte Flanke Patchdaten, linke Konstruktionsdaten
                        If Not PatchNodeList(0) Is Nothing Then
                            TipPatchPunkteNodeList(Index1ToothShapeChildern) = PatchNodeList(0).ChildNodes
                        End If
                    Next
                End If
            Else
                Exit Function
            End If
            ' All eight lists must exist for every profile: createPoint3DArray reads Count on a
            ' Nothing list, which throws and makes SetData return False after earlier slots were
            ' already replaced.
            For Index1ToothShapeChildern = 0 To 4
                kopfabrundungLeftPunkteArray(Index1ToothShapeChildern) = createPoint3DArray(PunkteNodeList(Index1ToothShapeChildern))
                protuberanzgeradeLeftPunkteArray(Index1ToothShapeChildern) = createPoint3DArray(PunkteNodeList2(Index1ToothShapeChildern))
                hauptschneideLeftPunkteArray(Index1ToothShapeChildern) = createPoint3DArray(PunkteNodeList3(Index1ToothShapeChildern))

                kopfabrundungRightPunkteArray(Index1ToothShapeChildern) = createPoint3DArray(RightPunkteNodeList(Index1ToothShapeChildern))
                protuberanzgeradeRightPunkteArray(Index1ToothShapeChildern) = createPoint3DArray(RightPunkteNodeList2(Index1ToothShapeChildern))
                hauptschneideRightPunkteArray(Index1ToothShapeChildern) = createPoint3DArray(RightPunkteNodeList3(Index1ToothShapeChildern))

                patchPunkteArray(Index1ToothShapeChildern) = createPoint3DArray(PatchPunkteNodeList(Index1ToothShapeChildern))
                tipPatchPunkteArray(Index1ToothShapeChildern) = createPoint3DArray(TipPatchPunkteNodeList(Index1ToothShapeChildern))
            Next
            XML_Data = objCalcXML
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Converts a node list into a Point3D array, reading x, y and z from each point element and
    ''' skipping any other node. Points closer than accuracy to the last kept point are dropped, but
    ''' the last point read always ends the array. A single kept point is padded to two entries. A
    ''' list without point elements returns Nothing.
    ''' </summary>
    Private Function createPoint3DArray(ByRef punkteNodeList As XmlNodeList) As Point3D()
        Dim punkteNode1 As XmlNode
        Dim countNoParallelPunkte As Short
        Dim actPoint As Point3D
        Dim punkteArray() As Point3D = Nothing
        Dim lastPoint As Point3D = Nothing
        Dim lastReadPoint As Point3D = Nothing
        countNoParallelPunkte = 0
        For Index1PunkteElement2 As Integer = 0 To punkteNodeList.Count - 1
            punkteNode1 = punkteNodeList.Item(Index1PunkteElement2)
            If punkteNode1.Name = "point" Then
                actPoint = New Point3D(XML.getAttrValuedbl(punkteNode1, "x"), _
                XML.getAttrValuedbl(punkteNode1, "y"), XML.getAttrValuedbl(punkteNode1, "z"))
                ' A local declared in a VB loop body keeps its value between iterations; it starts
                ' False, so the first point is always kept, and it is recomputed for every later
                ' point.
                Dim parallel As Boolean
                If Not lastPoint Is Nothing Then
                    ' Distance is measured to the last kept point, not the previous one read, so
                    ' small steps add up: with accuracy 0.01 and points at x = 0, 0.004, 0.008,
                    ' 0.012, only 0 and 0.012 are kept.
                    If actPoint.distance(lastPoint) < accuracy Then
                        parallel = True
                    Else
                        parallel = False
                    End If

                End If
                ' The final point is never dropped: when it lies within accuracy of the last kept
                ' point it takes over that slot, so kept [A, B] plus a close final C gives [A, C].
                If Index1PunkteElement2 = (punkteNodeList.Count - 1) Then
                    If parallel = False Then 'letzter Punkt kann parallel sein zum ersten
                        lastPoint = actPoint
                        ' ReDim Preserve grows the array by one slot and copies it each time a
                        ' point is kept.
                        ReDim Preserve punkteArray(countNoParallelPunkte)

                        punkteArray(countNoParallelPunkte) = actPoint
                        ' The counter is a Short, so more than 32767 kept points throws an
                        ' OverflowException.
                        countNoParallelPunkte = CShort(countNoParallelPunkte + 1)
                    Else
                        punkteArray(countNoParallelPunkte - 1) = actPoint
                    End If
                Else
                    If parallel = False Then
                        lastPoint = actPoint
                        ReDim Preserve punkteArray(countNoParallelPunkte)
                        punkteArray(countNoParallelPunkte) = actPoint
                        countNoParallelPunkte = CShort(countNoParallelPunkte + 1)

                    End If
                End If
                ' This is overwritten on every point, so after the loop lastReadPoint holds the last
                ' point read.
                lastReadPoint = actPoint
            End If
        Next
        If Not punkteArray Is Nothing Then
            ' One kept point is padded to two: [A] becomes [A, lastReadPoint], which is [A, A]
            ' when A was the only point read.
            If punkteArray.Length < 2 Then
                ReDim Preserve punkteArray(1)
                punkteArray(countNoParallelPunkte) = lastReadPoint
            ElseIf punkteArray(countNoParallelPunkte - 1) Is lastReadPoint = False Then
                punkteArray(countNoParallelPunkte - 1) = lastReadPoint
            End If
        End If
        ' Assigning to the function name sets the return value, which is Nothing when no point was
        ' kept.
        createPoint3DArray = punkteArray
    End Function

End Class
