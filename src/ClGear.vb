#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region

#Region "Imports"

Imports System.Xml

#End Region

''' <summary>
''' Holds one spur gear, internal gear, rack or involute spline (shaft or hub) as read by SetData
''' from the calculation XML: one Gear element per gear, chosen by its nr. Lengths are in mm,
''' angles in degrees. z is negative for an internal gear or a hub. The tooth gap point lists lie
''' symmetric about the y axis and open towards +y.
''' </summary>
Class ClGear

#Region "XMl-Variablen"
    'Berechnungsart (Calculation/@type)
    Public type As String

    'Geometrie
    Public z As Double                      'Zähnezahl, < 0 Innenverzahnung
    ''' <summary>
    ''' Read through CInt, so a fractional count in the XML is rounded to a whole number when the
    ''' gear is loaded.
    ''' </summary>
    Public z_GegenRad As Integer            'Zähnezahl Gegenrad
    Public z_GegenRad2 As Integer           'Zähnezahl zweites Gegenrad
    Public m As Double                      'Normalmodul
    Public m_t As Double                    'Stirnmodul
    Public beta As Double                   'Schrägungswinkel
    Public schraegungsrichtung As Boolean   'True = links
    Public b As Double                      'Zahnbreite
    Public x As Double                      'Profilverschiebungsfaktor
    Public d As Double                      'Teilkreisdurchmesser
    Public d_a As Double                    'Kopfkreisdurchmesser
    Public d_f As Double                    'Fußkreisdurchmesser
    Public d_b As Double                    'Grundkreisdurchmesser
    Public d_w As Double                    'Wälzkreisdurchmesser
    Public d_v As Double
    Public p_x As Double                    'Axialteilung
    Public stirnteilung As Double
    Public zahnhoehe_h As Double
    Public c As Double                      'Kopfspiel
    Public kopfhoehenaenderung As Double
    Public kopfhoehenAenderungsfaktor As Double
    Public Innendurchmesser As Double       'Bohrung, bei Innenverzahnung Außendurchmesser des Rings
    Public A_da_userDefined As Double       'Kopfkreisabmaß in µm
    Public hasWidthModifications As Boolean
    Public a As Double                      'Achsabstand
    Public a2 As Double                     'zweiter Achsabstand
    Public A_ae As Double                   'Achsabstandsabmaße
    Public A_ai As Double
    Public rho_F As Double                  'Fußrundungsradius
    Public d_Nf As Double
    Public d_Ffmax As Double
    Public d_Na As Double
    Public d_Fa As Double
    Public d_Ff As Double
    Public d_amin As Double
    Public d_amax As Double
    Public d_Bezug As Double                'Bezugsdurchmesser (Zahnwelle)

    'Bezugsprofil
    Public p_name As String
    Public pName As String
    Public alpha_n As Double
    Public alpha_p As Double
    Public alpha_nk As Double
    Public h_ap As Double
    Public h_fp As Double
    Public h_ko As Double
    Public rho_ao As Double                 'Kopfrundungsfaktor des Werkzeugs (mal m)
    Public p_rpo As Double

    'Zahndicke
    Public zd_name As String
    Public A_sne As Double
    Public A_sni As Double
    Public s_vq_nom As Double
    Public s_vq_max As Double
    Public s_vq_min As Double
    Public h_vq As Double
    Public sn_q_nom As Double
    Public sn_q_max As Double
    Public sn_q_min As Double
    Public h_aq As Double
    Public j_ne As Double
    Public j_ni As Double
    Public j_te As Double
    Public j_ti As Double

    'Prüfmaße
    Public messungsart As String
    Public k As Double
    Public WK As Double
    Public WK_max As Double
    Public WK_min As Double
    Public WK_mB As Double
    Public WK_max_mB As Double
    Public WK_min_mB As Double
    Public dm As Double
    Public dm1 As Double
    Public MdR As Double
    Public MdR_max As Double
    Public MdR_min As Double
    Public MdR_mB As Double
    Public MdR_max_mB As Double
    Public MdR_min_mB As Double
    Public Mdk As Double
    Public Mdk_max As Double
    Public Mdk_min As Double
    Public Mdk_mB As Double
    Public Mdk_max_mB As Double
    Public Mdk_min_mB As Double
    Public radialesEinkugelMass_nom As Double
    Public radialesEinkugelMass_max As Double
    Public radialesEinkugelMass_min As Double
    Public radialesEinkugelMass_nom_mB As Double
    Public radialesEinkugelMass_max_mB As Double
    Public radialesEinkugelMass_min_mB As Double
    Public tangentialesZweiRollenmassIMO_nom As Double
    Public tangentialesZweiRollenmassIMO_max As Double
    Public tangentialesZweiRollenmassIMO_min As Double
    Public tangentialesZweiRollenmassIMO_nom_mB As Double
    Public tangentialesZweiRollenmassIMO_max_mB As Double
    Public tangentialesZweiRollenmassIMO_min_mB As Double
    Public zustellmassIMO_max As Double
    Public zustellmassIMO_min As Double
    Public zustellmassIMO_max_mB As Double
    Public zustellmassIMO_min_mB As Double

    'Toleranzen
    Public quality As String
    ''' <summary>
    ''' Stored as an Integer after rounding the attribute read as a Double.
    ''' </summary>
    Public toleranznormID As Integer
    Public f_p_einzel As Double
    Public F_p_gesamt As Double
    Public F_alpha As Double
    Public F_beta As Double
    Public F_r As Double
    Public F_i_ss As Double
    Public kleinF_i_ss As Double

    'Eingriff
    Public LNf As Double
    Public LNf_pinion As Double
    Public LFf As Double
    Public diagrammlaenge As Double

    'Werkstoff
    Public material_name As String
    Public material_type As String
    Public DINTreatmentType As String
    Public Hardness As Double
    Public Hardness_Unit As String
    Public hasEHT As Boolean
    Public EHT_H As Double

    'Werkzeug
    Public tool_index As Integer
    Public kopfradius As Double
    Public werkzeugKommentar As String
    Public rauhtiefeFlanke As Double
    Public rauhtiefeFuss As Double

    'Kopfkante
    Public KK As Boolean                    'Kopfkantenbruch vorhanden
    Public Kopfkantenbruch As Double
    Public fase As Double
    ''' <summary>
    ''' When set, SetData requires KR1 with at least three points, or the whole read fails.
    ''' </summary>
    Public hasKopfkantenrundung As Boolean

    'Zahnstange
    Public radiusOrHoehe As Boolean         'True = Rundstange, False = Flachstange
    Public d_a_Zahnstange As Double         'Durchmesser bzw. Höhe des Rohlings
    Public laengeZahnstange As Double
    Public hoeheZahnstange As Double
    Public a_GearRack As Double             'Höhe der Profilbezugslinie über dem Rücken der Zahnstange
    Public d_Zahnstange As Double
    Public d_f_Zahnstange As Double
    Public d_b_Zahnstange As Double
    Public d_w_Zahnstange As Double
    Public d_Nf_Zahnstange As Double
    Public d_Ffmax_Zahnstange As Double
    Public LNf_Zahnstange As Double
    Public LFf_Zahnstange As Double

    'Zahnlücke (mm)
    Public KK1array() As Point3D            'Kopfkantenbruch 1: (0) am Kopfkreis, (1) = FL1array(0)
    Public FL1array() As Point3D            'Flanke 1 vom Kopf zum Fuß
    ''' <summary>
    ''' Equal to FL1array.Length right after a successful SetData. The same holds for FUlength and
    ''' FL2length with their arrays.
    ''' </summary>
    Public FL1length As Integer
    Public FUarray() As Point3D             'Fuß, FUarray(FUlength / 2) in der Mitte
    Public FUlength As Integer
    Public FL2array() As Point3D            'Flanke 2 vom Fuß zum Kopf
    Public FL2length As Integer
    Public KK2array() As Point3D            'Kopfkantenbruch 2: (0) = FL2array(last), (1) am Kopfkreis
    Public KR1array() As Point3D            'Kopfkantenrundung 1: (0) am Kopfkreis, (1) Mitte, (2) = FL1array(0)
    ''' <summary>
    ''' Both involute points are Nothing unless the Zahnluecke section supplies them. Their z is
    ''' always 0.
    ''' </summary>
    Public StartKonstruierteEvolvente As Point3D
    Public EndeKonstruierteEvolvente As Point3D

    ''' <summary>
    ''' Assigned only at the very end of a successful SetData, so a non-Nothing value shows that at
    ''' least one read completed. It does not show that the other fields still belong to that read.
    ''' </summary>
    Public XML_Data As XmlDocument          'XML-Daten als LoadXML
#End Region

    ''' <summary>
    ''' Reads the Gear element whose nr equals gearnr. Returns False when there is none, when it
    ''' lacks Geometrie or one of the lists FL1, FU, FL2, when KK is set without two points in KK1
    ''' and KK2, when hasKopfkantenrundung is set without three points in KR1, when tool_index 2
    ''' lacks the start or end of the constructed involute, and on any exception. XML_Data is
    ''' assigned only after everything was read; fields read before a failure keep their new values.
    ''' </summary>
    Public Function SetData(ByRef objCalcXML As XmlDocument, ByRef gearnr As Short) As Boolean
        ' Everything below runs inside one Try, so any exception, such as a CInt overflow, ends in
        ' False. Fields that were already overwritten by then keep their new values.
        Try
            Dim gearNodeList As XmlNodeList
            ' These start as Nothing so that the checks after the loops can tell a missing gear or
            ' section from a found one.
            Dim gearNode As XmlNode = Nothing
            Dim geometrieNode As XmlNode = Nothing
            Dim lueckeNode As XmlNode = Nothing
            Dim childNode As XmlNode
            Dim Index1Gear As Integer

            ' GetElementsByTagName searches the whole document at any depth, in document order. A
            ' Gear nested anywhere is a candidate.
            gearNodeList = objCalcXML.GetElementsByTagName("Gear")
            ' The first Gear whose nr matches wins because of Exit For. A later duplicate with the
            ' same nr is never read.
            For Index1Gear = 0 To gearNodeList.Count - 1
                ' A Gear without a nr text is skipped before any number conversion is tried.
                If XML.getAttrValue(gearNodeList(Index1Gear), "nr") <> "" Then
                    ' nr is compared as a Double with the widened gearnr. For example nr="2" or
                    ' nr="2.0" both match gearnr 2, while nr="2.5" matches nothing.
                    If XML.getAttrValuedbl(gearNodeList(Index1Gear), "nr") = gearnr Then
                        gearNode = gearNodeList(Index1Gear)
                        Exit For
                    End If
                End If
            Next
            ' No matching gear returns before any field is touched, so the data of an earlier call
            ' stay intact.
            If gearNode Is Nothing Then Return False

            ' The first pass only locates the two required sections; if one appears twice, the
            ' later one is kept. Nothing is written yet, so a gear lacking either section leaves
            ' all fields unchanged.
            For Each childNode In gearNode.ChildNodes
                Select Case childNode.Name
                    Case "Geometrie"
                        geometrieNode = childNode
                    Case "Zahnluecke"
                        lueckeNode = childNode
                End Select
            Next
            ' Geometrie and Zahnluecke are the only sections that are checked for. Every other
            ' section may be absent.
            If geometrieNode Is Nothing Or lueckeNode Is Nothing Then Return False

            ' type comes from the first Calculation element of the whole document, not from the
            ' gear, so all gears of one file share it.
            type = XML.getAttrValue(objCalcXML.GetElementsByTagName("Calculation")(0), "type")

            ' In the second pass, a section missing from this gear leaves its fields with the
            ' values of the previous SetData call. A section that repeats is read again, so its
            ' last occurrence wins.
            For Each childNode In gearNode.ChildNodes
                Select Case childNode.Name
                    Case "Geometrie"
                        ' z stays a Double and keeps its sign, so an internal gear or hub arrives
                        ' negative here without rounding.
                        z = XML.getAttrValuedbl(childNode, "z")
                        ' CInt rounds a fractional value to the nearest whole number, with halves
                        ' going to even. For example 2.5 gives 2 and 3.5 gives 4. A value beyond
                        ' the Integer range throws and makes SetData return False.
                        z_GegenRad = CInt(XML.getAttrValuedbl(childNode, "z_GegenRad"))
                        z_GegenRad2 = CInt(XML.getAttrValuedbl(childNode, "z_GegenRad2"))
                        m = XML.getAttrValuedbl(childNode, "m")
                        m_t = XML.getAttrValuedbl(childNode, "m_t")
                        beta = XML.getAttrValuedbl(childNode, "beta")
                        ' Flags go through getAttrBool, so only "1" or any casing of "true" sets
                        ' them. Every other text leaves them False.
                        schraegungsrichtung = getAttrBool(childNode, "schraegungsrichtung")
                        b = XML.getAttrValuedbl(childNode, "b")
                        x = XML.getAttrValuedbl(childNode, "x")
                        d = XML.getAttrValuedbl(childNode, "d")
                        d_a = XML.getAttrValuedbl(childNode, "d_a")
                        d_f = XML.getAttrValuedbl(childNode, "d_f")
                        d_b = XML.getAttrValuedbl(childNode, "d_b")
                        d_w = XML.getAttrValuedbl(childNode, "d_w")
                        d_v = XML.getAttrValuedbl(childNode, "d_v")
                        p_x = XML.getAttrValuedbl(childNode, "p_x")
                        stirnteilung = XML.getAttrValuedbl(childNode, "stirnteilung")
                        zahnhoehe_h = XML.getAttrValuedbl(childNode, "zahnhoehe_h")
                        c = XML.getAttrValuedbl(childNode, "c")
                        kopfhoehenaenderung = XML.getAttrValuedbl(childNode, "kopfhoehenaenderung")
                        kopfhoehenAenderungsfaktor = XML.getAttrValuedbl(childNode, "kopfhoehenAenderungsfaktor")
                        Innendurchmesser = XML.getAttrValuedbl(childNode, "Innendurchmesser")
                        A_da_userDefined = XML.getAttrValuedbl(childNode, "A_da_userDefined")
                        hasWidthModifications = getAttrBool(childNode, "hasWidthModifications")
                        a = XML.getAttrValuedbl(childNode, "a")
                        a2 = XML.getAttrValuedbl(childNode, "a2")
                        A_ae = XML.getAttrValuedbl(childNode, "A_ae")
                        A_ai = XML.getAttrValuedbl(childNode, "A_ai")
                        rho_F = XML.getAttrValuedbl(childNode, "rho_F")
                        d_Nf = XML.getAttrValuedbl(childNode, "d_Nf")
                        d_Ffmax = XML.getAttrValuedbl(childNode, "d_Ffmax")
                        d_Na = XML.getAttrValuedbl(childNode, "d_Na")
                        d_Fa = XML.getAttrValuedbl(childNode, "d_Fa")
                        d_Ff = XML.getAttrValuedbl(childNode, "d_Ff")
                        d_amin = XML.getAttrValuedbl(childNode, "d_amin")
                        d_amax = XML.getAttrValuedbl(childNode, "d_amax")
                        d_Bezug = XML.getAttrValuedbl(childNode, "d_Bezug")
                    Case "Bezugsprofil"
                        ' The two name attributes p_name and pName are read independently from
                        ' differently named attributes. Neither one falls back to the other.
                        p_name = XML.getAttrValue(childNode, "p_name")
                        pName = XML.getAttrValue(childNode, "pName")
                        alpha_n = XML.getAttrValuedbl(childNode, "alpha_n")
                        alpha_p = XML.getAttrValuedbl(childNode, "alpha_p")
                        alpha_nk = XML.getAttrValuedbl(childNode, "alpha_nk")
                        h_ap = XML.getAttrValuedbl(childNode, "h_ap")
                        h_fp = XML.getAttrValuedbl(childNode, "h_fp")
                        h_ko = XML.getAttrValuedbl(childNode, "h_ko")
                        rho_ao = XML.getAttrValuedbl(childNode, "rho_ao")
                        p_rpo = XML.getAttrValuedbl(childNode, "p_rpo")
                    Case "Zahndicke"
                        zd_name = XML.getAttrValue(childNode, "zd_name")
                        A_sne = XML.getAttrValuedbl(childNode, "A_sne")
                        A_sni = XML.getAttrValuedbl(childNode, "A_sni")
                        s_vq_nom = XML.getAttrValuedbl(childNode, "s_vq_nom")
                        s_vq_max = XML.getAttrValuedbl(childNode, "s_vq_max")
                        s_vq_min = XML.getAttrValuedbl(childNode, "s_vq_min")
                        h_vq = XML.getAttrValuedbl(childNode, "h_vq")
                        sn_q_nom = XML.getAttrValuedbl(childNode, "sn_q_nom")
                        sn_q_max = XML.getAttrValuedbl(childNode, "sn_q_max")
                        sn_q_min = XML.getAttrValuedbl(childNode, "sn_q_min")
                        h_aq = XML.getAttrValuedbl(childNode, "h_aq")
                        j_ne = XML.getAttrValuedbl(childNode, "j_ne")
                        j_ni = XML.getAttrValuedbl(childNode, "j_ni")
                        j_te = XML.getAttrValuedbl(childNode, "j_te")
                        j_ti = XML.getAttrValuedbl(childNode, "j_ti")
                    Case "Pruefmasse"
                        messungsart = XML.getAttrValue(childNode, "messungsart")
                        k = XML.getAttrValuedbl(childNode, "k")
                        WK = XML.getAttrValuedbl(childNode, "WK")
                        WK_max = XML.getAttrValuedbl(childNode, "WK_max")
                        WK_min = XML.getAttrValuedbl(childNode, "WK_min")
                        WK_mB = XML.getAttrValuedbl(childNode, "WK_mB")
                        WK_max_mB = XML.getAttrValuedbl(childNode, "WK_max_mB")
                        WK_min_mB = XML.getAttrValuedbl(childNode, "WK_min_mB")
                        dm = XML.getAttrValuedbl(childNode, "dm")
                        dm1 = XML.getAttrValuedbl(childNode, "dm1")
                        MdR = XML.getAttrValuedbl(childNode, "MdR")
                        MdR_max = XML.getAttrValuedbl(childNode, "MdR_max")
                        MdR_min = XML.getAttrValuedbl(childNode, "MdR_min")
                        MdR_mB = XML.getAttrValuedbl(childNode, "MdR_mB")
                        MdR_max_mB = XML.getAttrValuedbl(childNode, "MdR_max_mB")
                        MdR_min_mB = XML.getAttrValuedbl(childNode, "MdR_min_mB")
                        Mdk = XML.getAttrValuedbl(childNode, "Mdk")
                        Mdk_max = XML.getAttrValuedbl(childNode, "Mdk_max")
                        Mdk_min = XML.getAttrValuedbl(childNode, "Mdk_min")
                        Mdk_mB = XML.getAttrValuedbl(childNode, "Mdk_mB")
                        Mdk_max_mB = XML.getAttrValuedbl(childNode, "Mdk_max_mB")
                        Mdk_min_mB = XML.getAttrValuedbl(childNode, "Mdk_min_mB")
                        radialesEinkugelMass_nom = XML.getAttrValuedbl(childNode, "radialesEinkugelMass_nom")
                        radialesEinkugelMass_max = XML.getAttrValuedbl(childNode, "radialesEinkugelMass_max")
                        radialesEinkugelMass_min = XML.getAttrValuedbl(childNode, "radialesEinkugelMass_min")
                        radialesEinkugelMass_nom_mB = XML.getAttrValuedbl(childNode, "radialesEinkugelMass_nom_mB")
                        radialesEinkugelMass_max_mB = XML.getAttrValuedbl(childNode, "radialesEinkugelMass_max_mB")
                        radialesEinkugelMass_min_mB = XML.getAttrValuedbl(childNode, "radialesEinkugelMass_min_mB")
                        tangentialesZweiRollenmassIMO_nom = XML.getAttrValuedbl(childNode, "tangentialesZweiRollenmassIMO_nom")
                        tangentialesZweiRollenmassIMO_max = XML.getAttrValuedbl(childNode, "tangentialesZweiRollenmassIMO_max")
                        tangentialesZweiRollenmassIMO_min = XML.getAttrValuedbl(childNode, "tangentialesZweiRollenmassIMO_min")
                        tangentialesZweiRollenmassIMO_nom_mB = XML.getAttrValuedbl(childNode, "tangentialesZweiRollenmassIMO_nom_mB")
                        tangentialesZweiRollenmassIMO_max_mB = XML.getAttrValuedbl(childNode, "tangentialesZweiRollenmassIMO_max_mB")
                        tangentialesZweiRollenmassIMO_min_mB = XML.getAttrValuedbl(childNode, "tangentialesZweiRollenmassIMO_min_mB")
                        zustellmassIMO_max = XML.getAttrValuedbl(childNode, "zustellmassIMO_max")
                        zustellmassIMO_min = XML.getAttrValuedbl(childNode, "zustellmassIMO_min")
                        zustellmassIMO_max_mB = XML.getAttrValuedbl(childNode, "zustellmassIMO_max_mB")
                        zustellmassIMO_min_mB = XML.getAttrValuedbl(childNode, "zustellmassIMO_min_mB")
                    Case "Toleranz"
                        quality = XML.getAttrValue(childNode, "quality")
                        ' toleranznormID is rounded by CInt in the same way as the tooth counts.
                        toleranznormID = CInt(XML.getAttrValuedbl(childNode, "toleranznormID"))
                        f_p_einzel = XML.getAttrValuedbl(childNode, "f_p_einzel")
                        F_p_gesamt = XML.getAttrValuedbl(childNode, "F_p_gesamt")
                        F_alpha = XML.getAttrValuedbl(childNode, "F_alpha")
                        F_beta = XML.getAttrValuedbl(childNode, "F_beta")
                        F_r = XML.getAttrValuedbl(childNode, "F_r")
                        F_i_ss = XML.getAttrValuedbl(childNode, "F_i_ss")
                        kleinF_i_ss = XML.getAttrValuedbl(childNode, "kleinF_i_ss")
                    Case "Eingriff"
                        LNf = XML.getAttrValuedbl(childNode, "LNf")
                        LNf_pinion = XML.getAttrValuedbl(childNode, "LNf_pinion")
                        LFf = XML.getAttrValuedbl(childNode, "LFf")
                        diagrammlaenge = XML.getAttrValuedbl(childNode, "diagrammlaenge")
                    Case "Werkstoff"
                        ' Missing texts stay Nothing, which the production table shows as "---".
                        material_name = getAttrText(childNode, "material_name")
                        material_type = XML.getAttrValue(childNode, "material_type")
                        DINTreatmentType = getAttrText(childNode, "DINTreatmentType")
                        Hardness = XML.getAttrValuedbl(childNode, "Hardness")
                        Hardness_Unit = getAttrText(childNode, "Hardness_Unit")
                        hasEHT = getAttrBool(childNode, "hasEHT")
                        EHT_H = XML.getAttrValuedbl(childNode, "EHT_H")
                    Case "Werkzeug"
                        ' tool_index decides later whether the constructed involute points are
                        ' required. Only the value 2 makes them mandatory.
                        tool_index = CInt(XML.getAttrValuedbl(childNode, "tool_index"))
                        kopfradius = XML.getAttrValuedbl(childNode, "kopfradius")
                        werkzeugKommentar = XML.getAttrValue(childNode, "werkzeugKommentar")
                        rauhtiefeFlanke = XML.getAttrValuedbl(childNode, "rauhtiefeFlanke")
                        rauhtiefeFuss = XML.getAttrValuedbl(childNode, "rauhtiefeFuss")
                    Case "Kopfkante"
                        ' KK and hasKopfkantenrundung control which optional gap lists are
                        ' required further down. If this gear has no Kopfkante section, the flags
                        ' from the previous call still apply to it.
                        KK = getAttrBool(childNode, "KK")
                        Kopfkantenbruch = XML.getAttrValuedbl(childNode, "Kopfkantenbruch")
                        fase = XML.getAttrValuedbl(childNode, "fase")
                        hasKopfkantenrundung = getAttrBool(childNode, "hasKopfkantenrundung")
                    Case "Zahnstange"
                        ' radiusOrHoehe picks how d_a_Zahnstange is meant: True for a round bar
                        ' diameter, False for a flat bar height.
                        radiusOrHoehe = getAttrBool(childNode, "radiusOrHoehe")
                        d_a_Zahnstange = XML.getAttrValuedbl(childNode, "d_a_Zahnstange")
                        laengeZahnstange = XML.getAttrValuedbl(childNode, "laengeZahnstange")
                        hoeheZahnstange = XML.getAttrValuedbl(childNode, "hoeheZahnstange")
                        a_GearRack = XML.getAttrValuedbl(childNode, "a_GearRack")
                        d_Zahnstange = XML.getAttrValuedbl(childNode, "d_Zahnstange")
                        d_f_Zahnstange = XML.getAttrValuedbl(childNode, "d_f_Zahnstange")
                        d_b_Zahnstange = XML.getAttrValuedbl(childNode, "d_b_Zahnstange")
                        d_w_Zahnstange = XML.getAttrValuedbl(childNode, "d_w_Zahnstange")
                        d_Nf_Zahnstange = XML.getAttrValuedbl(childNode, "d_Nf_Zahnstange")
                        d_Ffmax_Zahnstange = XML.getAttrValuedbl(childNode, "d_Ffmax_Zahnstange")
                        LNf_Zahnstange = XML.getAttrValuedbl(childNode, "LNf_Zahnstange")
                        LFf_Zahnstange = XML.getAttrValuedbl(childNode, "LFf_Zahnstange")
                End Select
            Next

            'Zahnlücke
            KK1array = Nothing
            KK2array = Nothing
            KR1array = Nothing
            StartKonstruierteEvolvente = Nothing
            EndeKonstruierteEvolvente = Nothing
            FL1array = Nothing
            FUarray = Nothing
            FL2array = Nothing
            ' A list element that appears twice replaces the first. Elements with other names are
            ' ignored.
            For Each childNode In lueckeNode.ChildNodes
                Select Case childNode.Name
                    Case "KK1"
                        ' createPointArray returns Nothing for an element with no point children,
                        ' so an empty list counts as missing in the checks below.
                        KK1array = createPointArray(childNode)
                    Case "FL1"
                        FL1array = createPointArray(childNode)
                    Case "FU"
                        FUarray = createPointArray(childNode)
                    Case "FL2"
                        FL2array = createPointArray(childNode)
                    Case "KK2"
                        KK2array = createPointArray(childNode)
                    Case "KR1"
                        KR1array = createPointArray(childNode)
                    Case "StartKonstruierteEvolvente"
                        ' Only x and y are read for the involute points. z is fixed at 0, unlike
                        ' the gap lists, which read a z as well.
                        StartKonstruierteEvolvente = New Point3D(XML.getAttrValuedbl(childNode, "x"), XML.getAttrValuedbl(childNode, "y"), 0)
                    Case "EndeKonstruierteEvolvente"
                        EndeKonstruierteEvolvente = New Point3D(XML.getAttrValuedbl(childNode, "x"), XML.getAttrValuedbl(childNode, "y"), 0)
                End Select
            Next
            ' The three main lists are mandatory whatever the flags say. A gap needs flank 1, the
            ' root and flank 2 to be drawn.
            If FL1array Is Nothing Or FUarray Is Nothing Or FL2array Is Nothing Then Return False
            ' The lengths are cached from the arrays just read. They are only kept in step with
            ' the arrays here, inside SetData.
            FL1length = FL1array.Length
            FUlength = FUarray.Length
            FL2length = FL2array.Length
            ' KK is checked after the lists so that it tests the arrays of this gear. A chamfer
            ' needs at least two points per side, so a KK1 with a single point fails the read.
            If KK Then
                If KK1array Is Nothing Or KK2array Is Nothing Then Return False
                If KK1array.Length < 2 Or KK2array.Length < 2 Then Return False
            End If
            ' A tip rounding needs at least three points, per the field comment: one at the tip
            ' circle, one in the middle and one at the start of flank 1. Extra points are
            ' accepted.
            If hasKopfkantenrundung Then
                If KR1array Is Nothing Then Return False
                If KR1array.Length < 3 Then Return False
            End If
            ' For tool_index 2 both ends of the constructed involute must be present. For any
            ' other tool they are optional and may stay Nothing.
            If tool_index = 2 Then
                If StartKonstruierteEvolvente Is Nothing Or EndeKonstruierteEvolvente Is Nothing Then Return False
            End If

            ' XML_Data is assigned only after all reading succeeded.
            XML_Data = objCalcXML
            Return True
        Catch ex As Exception
            ' The exception itself is dropped. Callers see only False and cannot tell it apart
            ' from a missing section.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The point children (x, y in mm; z optional) of one list element in their order, Nothing
    ''' when it has none.
    ''' </summary>
    Private Function createPointArray(ByVal listNode As XmlNode) As Point3D()
        ' Points are collected in a List first because their count is not known until all children
        ' have been scanned.
        Dim punkte As New List(Of Point3D)
        ' Child nodes of other names, including comments and whitespace text nodes, are skipped,
        ' so the array holds the point elements only, in document order.
        For Each punkteNode As XmlNode In listNode.ChildNodes
            If punkteNode.Name = "point" Then
                ' z is read for each point like x and y. The gap lists are described as lying in
                ' the plane, with y pointing towards the open side of the gap.
                punkte.Add(New Point3D(XML.getAttrValuedbl(punkteNode, "x"), XML.getAttrValuedbl(punkteNode, "y"), XML.getAttrValuedbl(punkteNode, "z")))
            End If
        Next
        ' Returning Nothing rather than an empty array is what lets SetData treat a list without
        ' points the same as an absent list.
        If punkte.Count = 0 Then Return Nothing
        Return punkte.ToArray()
    End Function

    ''' <summary>
    ''' An xs:boolean attribute: "true" or "1" give True, anything else or a missing one False.
    ''' </summary>
    Private Function getAttrBool(ByVal node As XmlNode, ByVal name As String) As Boolean
        ' The attribute text is fetched once and then tested in two ways below.
        Dim value As String = XML.getAttrValue(node, name)
        ' The comparison is exact apart from case. For example "TRUE" gives True, while "yes", "0"
        ' or " 1" with a leading space give False.
        Return value = "1" Or value.ToLowerInvariant() = "true"
    End Function

    ''' <summary>
    ''' The attribute's text, Nothing when it is missing.
    ''' </summary>
    Private Function getAttrText(ByVal node As XmlNode, ByVal name As String) As String
        ' GetNamedItem tells a missing attribute apart from an empty one. Missing gives Nothing,
        ' while present but empty goes on to XML.getAttrValue.
        If node.Attributes.GetNamedItem(name) Is Nothing Then Return Nothing
        ' Only attributes that really exist reach XML.getAttrValue, so a missing material text
        ' reaches the caller as Nothing rather than as whatever that helper returns for a missing
        ' attribute.
        Return XML.getAttrValue(node, name)
    End Function

End Class
