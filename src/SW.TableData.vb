' Turns a placeholder key from a drawing table into the display text for one gear or bevel-gear
' value, read from the module-level gear and bevelgear objects, which must already hold computed
' data before any lookup. Almost every numeric key rounds its field to nodecimalplaces digits and
' lets Option Strict Off convert the result to String implicitly, so the text follows the current
' culture's number format. Some keys show "---" or an empty string for zero or missing data,
' paired bevel-gear keys put the mating member's values in brackets, and an unknown key comes back
' unchanged.
Option Strict Off
Option Explicit On

Imports System.Math
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swcommands
Imports SolidWorks.Interop.swpublished

Partial Module SW

#Region "Methoden"

    ''' <summary>
    ''' Both parameters are ByRef, yet neither is assigned here, so a caller's variables are left as
    ''' they were; value picks the Select Case branch and typ matters only for the gear_direction
    ''' key. Inside the body, the function name used without arguments reads and writes the pending
    ''' return value rather than calling itself, which the bracket-wrapping branches further down
    ''' rely on.
    ''' </summary>
    Public Function GetTableData(ByRef value As String, ByRef typ As Integer) As String
        ' Keys are matched as whole strings in listed order and the first matching Case wins, so a
        ' new key only takes effect if it appears above Case Else.
        Select Case value
            'Zahnrad
            Case "gear_d_Fa" 'Kopfdurchmesser  
                ' Math.Round with a digit count rounds halves to even by default, so with
                ' nodecimalplaces = 2 a stored 0.125 becomes 0.12, not 0.13; for a Double field
                ' the string conversion adds no trailing zeros, so 12.5 with three places reads
                ' "12.5", not "12.500".
                GetTableData = System.Math.Round(gear.d_Fa, nodecimalplaces)
            Case "gear_d_Na" 'Fusdurchmesser   "d_Nf" wurde in "d_Na" geändert
                GetTableData = System.Math.Round(gear.d_Na, nodecimalplaces)
            Case "gear_d_Ff" 'Formkreisdurchmesser
                GetTableData = System.Math.Round(gear.d_Ff, nodecimalplaces)
            Case "gear_d_Ffmax" 'Formkreisdurchmesser max
                GetTableData = System.Math.Round(gear.d_Ffmax, nodecimalplaces)
            Case "gear_d_amin"
                GetTableData = System.Math.Round(gear.d_amin, nodecimalplaces)
            Case "gear_d_amax"
                GetTableData = System.Math.Round(gear.d_amax, nodecimalplaces)
            Case "gear_alpha_nk" 'Eingriffswinkel
                GetTableData = System.Math.Round(gear.alpha_nk, nodecimalplaces)
            Case "gear_h_ko" 'Tiefgang
                GetTableData = System.Math.Round(gear.h_ko, nodecimalplaces)
            Case "gear_F_i_ss" 'Einzelformabweichung Zahnwelle
                GetTableData = System.Math.Round(gear.F_i_ss, nodecimalplaces)
            ' This key differs from gear_F_i_ss only in letter case, so the two reach separate
            ' fields only while Select Case compares strings case-sensitively, as under the Option
            ' Compare Binary default.
            Case "gear_f_i_ss" 'Winkeigkeit Zahnwelle
                GetTableData = System.Math.Round(gear.kleinF_i_ss, nodecimalplaces)
            Case "gear_pName"
                ' Name fields are returned as stored, with no rounding and no substitution for
                ' missing text.
                GetTableData = gear.pName
            Case "gear_d_Bezug" 'Bezugsdurchmesser
                GetTableData = System.Math.Round(gear.d_Bezug, nodecimalplaces)
            Case "gear_material_type"
                GetTableData = gear.material_type
            ' The eight keys from here down to gear_Mdk_max_mG return fixed "---" text and read no
            ' gear field, so these cells show the placeholder whatever state gear holds.
            Case "gear_A_sne_mG"
                GetTableData = "---"
            Case "gear_A_sni_mG"
                GetTableData = "---"
            Case "gear_WK_min_mG"
                GetTableData = "---"
            Case "gear_WK_max_mG"
                GetTableData = "---"
            Case "gear_MdR_min_mG"
                GetTableData = "---"
            Case "gear_MdR_max_mG"
                GetTableData = "---"
            Case "gear_Mdk_min_mG"
                GetTableData = "---"
            Case "gear_Mdk_max_mG"
                GetTableData = "---"
            Case "gear_messungsart"
                GetTableData = gear.messungsart
            Case "gear_f_p_einzel" 'Teilungseinzelabweichung fp evtl Diagramm
                ' When gear.type equals "Zahnwelle" as written, the value is shown only for
                ' toleranznormID 0 and replaced by "---" for any other ID; every other type shows
                ' the rounded value unconditionally.
                If gear.type.Equals("Zahnwelle") Then
                    If gear.toleranznormID = 0 Then
                        GetTableData = System.Math.Round(gear.f_p_einzel, nodecimalplaces)
                    Else
                        GetTableData = "---"
                    End If
                Else
                    GetTableData = System.Math.Round(gear.f_p_einzel, nodecimalplaces)
                End If

            Case "gear_F_p_gesamt" 'Teilungssprungabweichung Fp evtl Diagramm
                GetTableData = System.Math.Round(gear.F_p_gesamt, nodecimalplaces)
            Case "gear_F_alpha" 'Profilformabweichung F_alpha
                GetTableData = System.Math.Round(gear.F_alpha, nodecimalplaces)
            Case "gear_F_r" 'Rundlaufabweichung F_r
                ' Same Zahnwelle and toleranznormID = 0 gate as the pitch deviation above, applied
                ' to F_r.
                If gear.type.Equals("Zahnwelle") Then
                    If gear.toleranznormID = 0 Then
                        GetTableData = System.Math.Round(gear.F_r, nodecimalplaces)
                    Else
                        GetTableData = "---"
                    End If
                Else
                    GetTableData = System.Math.Round(gear.F_r, nodecimalplaces)
                End If
            Case "gear_z" 'Zähnezahl
                ' CInt rounds halves to the nearest even integer, so a stored 20.5 would show as
                ' 20 and 21.5 as 22; the Integer then becomes text through the same implicit
                ' conversion as the rounded values.
                GetTableData = CInt(gear.z)
            Case "gear_b" 'Breite
                GetTableData = System.Math.Round(gear.b, nodecimalplaces)
            Case "gear_mn" 'Modul
                GetTableData = System.Math.Round(gear.m, nodecimalplaces)
            Case "gear_beta" 'Schraegungswinkel Teilkreis
                GetTableData = System.Math.Round(gear.beta, nodecimalplaces)
            Case "gear_direction" 'Steigungsrichtung
                ' A zero helix angle leaves no hand to report, so "---" is shown regardless of
                ' schraegungsrichtung or typ.
                If gear.beta = 0 Then
                    GetTableData = "---"
                Else
                    ' The flag is read with opposite meaning depending on typ: with typ 4, False
                    ' gives the left-hand text, while any other typ gives left for True; for
                    ' example schraegungsrichtung = True shows right when typ is 4 and left
                    ' otherwise.
                    If typ = 4 Then
                        If gear.schraegungsrichtung = False Then
                            ' The direction words are not fixed here; they come from lang.getText
                            ' with the keys "gear_direction_left" and "gear_direction_right", so
                            ' the shown wording is whatever that lookup returns.
                            GetTableData = lang.getText("gear_direction_left")
                        Else
                            GetTableData = lang.getText("gear_direction_right")
                        End If
                    Else
                        ' Normales Stirnrad
                        If gear.schraegungsrichtung = True Then
                            GetTableData = lang.getText("gear_direction_left")
                        Else
                            GetTableData = lang.getText("gear_direction_right")
                        End If
                    End If
                End If
            Case "gear_alpha_n" 'Eingriffswinkel
                GetTableData = System.Math.Round(gear.alpha_n, nodecimalplaces)
            Case "gear_p_name" 'ProfilName
                GetTableData = gear.p_name
            Case "gear_h_fp" 'Zahnhöhe (innen)
                GetTableData = System.Math.Round(gear.h_fp, nodecimalplaces)
            Case "gear_rho_ao" 'Kopfrundung
                GetTableData = System.Math.Round(gear.rho_ao, nodecimalplaces)
            Case "gear_h_ap" 'Zahnhöhe (a)
                GetTableData = System.Math.Round(gear.h_ap, nodecimalplaces)
            Case "gear_p_rpo" 'Fussrundung
                GetTableData = System.Math.Round(gear.p_rpo, nodecimalplaces)
            Case "gear_alpha_p" 'Profilwinkel
                GetTableData = System.Math.Round(gear.alpha_p, nodecimalplaces)
            Case "gear_quality" 'Qualität
                GetTableData = gear.quality
            Case "gear_x" 'Profilverschiebungsfaktor
                GetTableData = System.Math.Round(gear.x, nodecimalplaces)
            Case "gear_d" 'Teilkreisdurchmesser
                GetTableData = System.Math.Round(gear.d, nodecimalplaces)
            Case "gear_d_a" 'Kopfkreisdurchmesser
                GetTableData = System.Math.Round(gear.d_a, nodecimalplaces)
            Case "gear_d_f" 'Fusskreisdurchmesser
                GetTableData = System.Math.Round(gear.d_f, nodecimalplaces)
            Case "gear_h" 'Zahnhöhe
                ' Here a zero height yields an empty string rather than the "---" used by the
                ' other zero checks, so the cell appears blank.
                If gear.zahnhoehe_h <> 0 Then
                    GetTableData = System.Math.Round(gear.zahnhoehe_h, nodecimalplaces)
                Else
                    GetTableData = ""
                End If
            Case "gear_modification_tip_dia" 'Kopfhöhenänderung k
                GetTableData = System.Math.Round(gear.kopfhoehenaenderung, nodecimalplaces)
            Case "gear_zd_name" 'Zahndicke wss name
                GetTableData = gear.zd_name
            Case "gear_A_sne" 'Zahndicke wss
                GetTableData = System.Math.Round(gear.A_sne, nodecimalplaces)
            Case "gear_A_sni" 'Zahndicke wsi
                GetTableData = System.Math.Round(gear.A_sni, nodecimalplaces)
            Case "gear_k" 'Anzahl der Zähne k,(WZM)
                GetTableData = System.Math.Round(gear.k, nodecimalplaces)
            Case "gear_WK" 'Zahnweite Wk normal
                GetTableData = System.Math.Round(gear.WK, nodecimalplaces)
            Case "gear_WK_max" 'Zahnweite Wk nominal
                GetTableData = System.Math.Round(gear.WK_max, nodecimalplaces)
            Case "gear_WK_min" 'Zahnweite Wk min
                GetTableData = System.Math.Round(gear.WK_min, nodecimalplaces)
            Case "gear_WK_mB" 'Zahnweite Wk normal Mehrblattverzahnung
                GetTableData = System.Math.Round(gear.WK_mB, nodecimalplaces)
            Case "gear_WK_max_mB" 'Zahnweite Wk nominal Mehrblattverzahnung
                GetTableData = System.Math.Round(gear.WK_max_mB, nodecimalplaces)
            Case "gear_WK_min_mB" 'Zahnweite Wk min Mehrblattverzahnung
                GetTableData = System.Math.Round(gear.WK_min_mB, nodecimalplaces)
            Case "gear_dm" 'Durchmesser der Zähne für Zahnweite dm
                GetTableData = System.Math.Round(gear.dm, nodecimalplaces)
            Case "gear_dm1" 'Durchmesser der Zähne für Zahnweite dm Mehrblattverzahung
                GetTableData = System.Math.Round(gear.dm1, nodecimalplaces)
            Case "gear_MdR" 'Rollenmaß MdR normal
                GetTableData = System.Math.Round(gear.MdR, nodecimalplaces)
            Case "gear_MdR_max" 'Rollenmaß MdR max
                GetTableData = System.Math.Round(gear.MdR_max, nodecimalplaces)
            Case "gear_MdR_min" 'Rollenmaß MdR min
                GetTableData = System.Math.Round(gear.MdR_min, nodecimalplaces)
            Case "gear_MdR_mB" 'Rollenmaß MdR normal Mehrblattverzahnung
                GetTableData = System.Math.Round(gear.MdR_mB, nodecimalplaces)
            Case "gear_MdR_max_mB" 'Rollenmaß MdR max Mehrblattverzahnung
                GetTableData = System.Math.Round(gear.MdR_max_mB, nodecimalplaces)
            Case "gear_MdR_min_mB" 'Rollenmaß MdR min Mehrblattverzahnung
                GetTableData = System.Math.Round(gear.MdR_min_mB, nodecimalplaces)
            Case "gear_Mdk" 'Kugelmaß Mdk normal
                GetTableData = System.Math.Round(gear.Mdk, nodecimalplaces)
            Case "gear_Mdk_max" 'Kugelmaß Mdk max
                GetTableData = System.Math.Round(gear.Mdk_max, nodecimalplaces)
            Case "gear_Mdk_min" 'Kugelmaß Mdk min
                GetTableData = System.Math.Round(gear.Mdk_min, nodecimalplaces)
            Case "gear_Mdk_mB" 'Kugelmaß Mdk normal
                GetTableData = System.Math.Round(gear.Mdk_mB, nodecimalplaces)
            Case "gear_Mdk_max_mB" 'Kugelmaß Mdk max Mehrblattverzahung
                GetTableData = System.Math.Round(gear.Mdk_max_mB, nodecimalplaces)
            Case "gear_Mdk_min_mB" 'Kugelmaß Mdk min Mehrblattverzahung
                GetTableData = System.Math.Round(gear.Mdk_min_mB, nodecimalplaces)
            Case "gear_s_vq_nom" 'Zahndickenabmaß in Zahnbreitenrichtung nominal
                GetTableData = System.Math.Round(gear.s_vq_nom, nodecimalplaces)
            Case "gear_s_vq_max" 'Zahndickenabmaß in Zahnbreitenrichtung max
                GetTableData = System.Math.Round(gear.s_vq_max, nodecimalplaces)
            Case "gear_s_vq_min" 'Zahndickenabmaß in Zahnbreitenrichtung min
                GetTableData = System.Math.Round(gear.s_vq_min, nodecimalplaces)
            Case "gear_h_vq" 'Messhöhe Sone
                GetTableData = System.Math.Round(gear.h_vq, nodecimalplaces)
            Case "gear_d_Nf" 'Durchmesser unterer Eingriffspunkt
                GetTableData = System.Math.Round(gear.d_Nf, nodecimalplaces)
            Case "gear_d_Ffmax" 'Durchmesser unterer Eingriffspunkt
                GetTableData = System.Math.Round(gear.d_Ffmax, nodecimalplaces)
            Case "gear_LNf" 'Eingriffsstrecke
                ' Zero is shown as "---"; the test is on the unrounded value, so a tiny nonzero
                ' LNf such as 0.0004 with nodecimalplaces = 3 passes the check and is displayed as
                ' 0.
                If gear.LNf = 0 Then
                    GetTableData = "---"
                Else
                    GetTableData = System.Math.Round(gear.LNf, nodecimalplaces)
                End If
            Case "gear_LNf_pinion" 'Eingriffsstrecke
                ' Same zero-to-"---" rule, applied to the pinion-side value.
                If gear.LNf_pinion = 0 Then
                    GetTableData = "---"
                Else
                    GetTableData = System.Math.Round(gear.LNf_pinion, nodecimalplaces)
                End If
            Case "gear_LFf" 'Eingriffsstrecke
                ' Unlike LNf, a zero LFf gets no special case and is shown as a rounded 0.
                GetTableData = System.Math.Round(gear.LFf, nodecimalplaces)
            Case "gear_diagramlength"
                GetTableData = System.Math.Round(gear.diagrammlaenge, nodecimalplaces)
            Case "gear_a"
                ' a and a2 follow the same rule: an exact zero shows "---", anything else is
                ' rounded.
                If gear.a = 0 Then
                    GetTableData = "---"
                Else
                    GetTableData = System.Math.Round(gear.a, nodecimalplaces)
                End If
            Case "gear_a2"
                If gear.a2 = 0 Then
                    GetTableData = "---"
                Else
                    GetTableData = System.Math.Round(gear.a2, nodecimalplaces)
                End If
            Case "gear_aAe"
                GetTableData = System.Math.Round(gear.A_ae, nodecimalplaces)
            Case "gear_aAi"
                GetTableData = System.Math.Round(gear.A_ai, nodecimalplaces)
            Case "gear_z2"
                ' The first and second mating tooth counts are returned unrounded as stored, and a
                ' count of zero shows "---".
                If gear.z_GegenRad = 0 Then
                    GetTableData = "---"
                Else
                    GetTableData = gear.z_GegenRad
                End If
            Case "gear_z3"
                If gear.z_GegenRad2 = 0 Then
                    GetTableData = "---"
                Else
                    GetTableData = gear.z_GegenRad2
                End If
            Case "gear_material"
                ' Is Nothing catches only a missing reference; an empty string passes through and
                ' leaves the cell blank rather than showing "---".
                If gear.material_name Is Nothing Then
                    GetTableData = "---"
                Else
                    GetTableData = gear.material_name
                End If
            Case "gear_treatment_type"
                ' Same Nothing test, for the treatment type.
                If gear.DINTreatmentType Is Nothing Then
                    GetTableData = "---"
                Else
                    GetTableData = gear.DINTreatmentType
                End If
            Case "gear_hardness"
                ' Only the unit is tested; if a unit is set, the hardness is rounded and joined
                ' with one space, so Hardness 58.04 with nodecimalplaces = 1 and unit "HRC" gives
                ' "58 HRC", since 58.0 converts without a trailing ".0".
                If gear.Hardness_Unit Is Nothing Then
                    GetTableData = "---"
                Else
                    GetTableData = System.Math.Round(gear.Hardness, nodecimalplaces) & " " & gear.Hardness_Unit
                End If
            Case "gear_hardening_depth"
                ' EHT_H is shown only when hasEHT is True; otherwise "---" appears whatever EHT_H
                ' holds.
                If (gear.hasEHT = True) Then
                    GetTableData = System.Math.Round(gear.EHT_H, nodecimalplaces)
                Else
                    GetTableData = "---"
                End If
            Case "gear_m_t"
                ' The fields from here to the rack section follow the plain round-and-convert rule
                ' with no zero handling, so an unset value shows as 0 rather than "---".
                GetTableData = System.Math.Round(gear.m_t, nodecimalplaces)
            Case "gear_d_b"
                GetTableData = System.Math.Round(gear.d_b, nodecimalplaces)
            Case "gear_d_w"
                GetTableData = System.Math.Round(gear.d_w, nodecimalplaces)
            Case "gear_c"
                GetTableData = System.Math.Round(gear.c, nodecimalplaces)
            Case "gear_rho_F"
                GetTableData = System.Math.Round(gear.rho_F, nodecimalplaces)
            Case "gear_F_beta"
                GetTableData = System.Math.Round(gear.F_beta, nodecimalplaces)
            Case "gear_j_ti"
                GetTableData = System.Math.Round(gear.j_ti, nodecimalplaces)
            Case "gear_j_te"
                GetTableData = System.Math.Round(gear.j_te, nodecimalplaces)
            Case "gear_Kopfkantenbruch"
                GetTableData = System.Math.Round(gear.Kopfkantenbruch, nodecimalplaces)
            Case "gear_fase"
                GetTableData = System.Math.Round(gear.fase, nodecimalplaces)
            Case "gear_rauhtiefeFlanke"
                GetTableData = System.Math.Round(gear.rauhtiefeFlanke, nodecimalplaces)
            Case "gear_rauhtiefeFuss"
                GetTableData = System.Math.Round(gear.rauhtiefeFuss, nodecimalplaces)
            Case "gear_werkzeugKommentar"
                ' The tool comment is returned as stored, with no Nothing substitution, unlike the
                ' material fields above.
                GetTableData = gear.werkzeugKommentar
            Case "gear_sn_q_nom"
                GetTableData = System.Math.Round(gear.sn_q_nom, nodecimalplaces)
            Case "gear_sn_q_max"
                GetTableData = System.Math.Round(gear.sn_q_max, nodecimalplaces)
            Case "gear_sn_q_min"
                GetTableData = System.Math.Round(gear.sn_q_min, nodecimalplaces)
            Case "gear_h_aq"
                GetTableData = System.Math.Round(gear.h_aq, nodecimalplaces)
            Case "gear_j_ne"
                GetTableData = System.Math.Round(gear.j_ne, nodecimalplaces)
            Case "gear_j_ni"
                GetTableData = System.Math.Round(gear.j_ni, nodecimalplaces)
            Case "gear_radialesEinkugelMass_nom"
                GetTableData = System.Math.Round(gear.radialesEinkugelMass_nom, nodecimalplaces)
            Case "gear_radialesEinkugelMass_min"
                GetTableData = System.Math.Round(gear.radialesEinkugelMass_min, nodecimalplaces)
            Case "gear_radialesEinkugelMass_max"
                GetTableData = System.Math.Round(gear.radialesEinkugelMass_max, nodecimalplaces)
            Case "gear_radialesEinkugelMass_nom_mB"
                GetTableData = System.Math.Round(gear.radialesEinkugelMass_nom_mB, nodecimalplaces)
            Case "gear_radialesEinkugelMass_min_mB"
                GetTableData = System.Math.Round(gear.radialesEinkugelMass_min_mB, nodecimalplaces)
            Case "gear_radialesEinkugelMass_max_mB"
                GetTableData = System.Math.Round(gear.radialesEinkugelMass_max_mB, nodecimalplaces)
            Case "gear_tangentialesZweiRollenmassIMO_nom"
                GetTableData = System.Math.Round(gear.tangentialesZweiRollenmassIMO_nom, nodecimalplaces)
            Case "gear_tangentialesZweiRollenmassIMO_min"
                GetTableData = System.Math.Round(gear.tangentialesZweiRollenmassIMO_min, nodecimalplaces)
            Case "gear_tangentialesZweiRollenmassIMO_max"
                GetTableData = System.Math.Round(gear.tangentialesZweiRollenmassIMO_max, nodecimalplaces)
            Case "gear_tangentialesZweiRollenmassIMO_nom_mB"
                GetTableData = System.Math.Round(gear.tangentialesZweiRollenmassIMO_nom_mB, nodecimalplaces)
            Case "gear_tangentialesZweiRollenmassIMO_min_mB"
                GetTableData = System.Math.Round(gear.tangentialesZweiRollenmassIMO_min_mB, nodecimalplaces)
            Case "gear_tangentialesZweiRollenmassIMO_max_mB"
                GetTableData = System.Math.Round(gear.tangentialesZweiRollenmassIMO_max_mB, nodecimalplaces)
            Case "gear_zustellmassIMO_min"
                GetTableData = System.Math.Round(gear.zustellmassIMO_min, nodecimalplaces)
            Case "gear_zustellmassIMO_max"
                GetTableData = System.Math.Round(gear.zustellmassIMO_max, nodecimalplaces)
            Case "gear_zustellmassIMO_min_mB"
                GetTableData = System.Math.Round(gear.zustellmassIMO_min_mB, nodecimalplaces)
            Case "gear_zustellmassIMO_max_mB"
                GetTableData = System.Math.Round(gear.zustellmassIMO_max_mB, nodecimalplaces)
            Case "gear_kopfhoehenAenderungsfaktor"
                GetTableData = System.Math.Round(gear.kopfhoehenAenderungsfaktor, nodecimalplaces)
            Case "gear_d_v"
                GetTableData = System.Math.Round(gear.d_v, nodecimalplaces)
            Case "gear_kopfradius"
                GetTableData = System.Math.Round(gear.kopfradius, nodecimalplaces)
                'Zahnstange
            Case "gear_d_Ffmax_gearrack"
                ' Rack keys read the rack-specific fields of the same gear object and are only
                ' rounded, with no zero or placeholder handling.
                GetTableData = System.Math.Round(gear.d_Ffmax_Zahnstange, nodecimalplaces)
            Case "gear_d_Nf_gearrack"
                GetTableData = System.Math.Round(gear.d_Nf_Zahnstange, nodecimalplaces)
            Case "gear_a_gearrack"
                GetTableData = System.Math.Round(gear.a_GearRack, nodecimalplaces)
            Case "gear_d_gearrack"
                GetTableData = System.Math.Round(gear.d_Zahnstange, nodecimalplaces)
            Case "gear_d_a_gearrack"
                GetTableData = System.Math.Round(gear.d_a_Zahnstange, nodecimalplaces)
            Case "gear_d_f_gearrack"
                GetTableData = System.Math.Round(gear.d_f_Zahnstange, nodecimalplaces)
            Case "gear_d_b_gearrack"
                GetTableData = System.Math.Round(gear.d_b_Zahnstange, nodecimalplaces)
            Case "gear_d_w_gearrack"
                GetTableData = System.Math.Round(gear.d_w_Zahnstange, nodecimalplaces)
            Case "gear_LNf_gearrack"
                GetTableData = System.Math.Round(gear.LNf_Zahnstange, nodecimalplaces)
            Case "gear_LFf_gearrack"
                GetTableData = System.Math.Round(gear.LFf_Zahnstange, nodecimalplaces)
            Case "gear_hz_gearrack"
                GetTableData = System.Math.Round(gear.hoeheZahnstange, nodecimalplaces)
            Case "gear_lz_gearrack"
                GetTableData = System.Math.Round(gear.laengeZahnstange, nodecimalplaces)
            Case "bevelgear_shaftAngle"
                ' From here the keys read the module-level bevelgear object instead of gear;
                ' member-specific keys come in _ritzel and _rad versions, and isRitzel decides
                ' which member is the one being drawn.
                GetTableData = System.Math.Round(bevelgear.shaftAngle, nodecimalplaces)
            Case "bevelgear_hypoidOffset"
                GetTableData = System.Math.Round(bevelgear.hypoidOffset, nodecimalplaces)
            Case "bevelgear_meanNormalModule"
                GetTableData = System.Math.Round(bevelgear.meanNormalModule, nodecimalplaces)
            Case "bevelgear_outerTransverseModule"
                GetTableData = System.Math.Round(bevelgear.outerTransverseModule, nodecimalplaces)
            Case "bevelgear_teethCount_ritzel"
                ' The value is rounded and converted first, then wrapped, so the pinion value
                ' appears in parentheses when isRitzel is False; for example with isRitzel = True
                ' and tooth counts 13 and 37, this key yields "13" and the _rad key yields "(37)".
                GetTableData = System.Math.Round(bevelgear.teethCount_ritzel, nodecimalplaces)
                If Not bevelgear.isRitzel Then
                    GetTableData = "(" & GetTableData & ")"
                End If
            Case "bevelgear_teethCount_rad"
                ' Mirror of the pinion case: the wheel value is bracketed when isRitzel is True.
                GetTableData = System.Math.Round(bevelgear.teethCount_rad, nodecimalplaces)
                If bevelgear.isRitzel Then
                    GetTableData = "(" & GetTableData & ")"
                End If
            Case "bevelgear_pitchDiameter_outer_ritzel"
                ' Outer and mean pitch diameters use the same rule: the member that isRitzel does
                ' not select is shown in parentheses.
                GetTableData = System.Math.Round(bevelgear.pitchDiameter_outer_ritzel, nodecimalplaces)
                If Not bevelgear.isRitzel Then
                    GetTableData = "(" & GetTableData & ")"
                End If
            Case "bevelgear_pitchDiameter_outer_rad"
                GetTableData = System.Math.Round(bevelgear.pitchDiameter_outer_rad, nodecimalplaces)
                If bevelgear.isRitzel Then
                    GetTableData = "(" & GetTableData & ")"
                End If
            Case "bevelgear_pitchDiameter_mean_ritzel"
                GetTableData = System.Math.Round(bevelgear.pitchDiameter_mean_ritzel, nodecimalplaces)
                If Not bevelgear.isRitzel Then
                    GetTableData = "(" & GetTableData & ")"
                End If
            Case "bevelgear_pitchDiameter_mean_rad"
                GetTableData = System.Math.Round(bevelgear.pitchDiameter_mean_rad, nodecimalplaces)
                If bevelgear.isRitzel Then
                    GetTableData = "(" & GetTableData & ")"
                End If
            Case "bevelgear_faceWidth"
                GetTableData = System.Math.Round(bevelgear.faceWidth, nodecimalplaces)
            Case "bevelgear_helixAngle"
                GetTableData = System.Math.Round(bevelgear.helixAngle, nodecimalplaces)
            Case "bevelgear_helixAngleDirection_ritzel"
                ' The zero helix-angle check comes before the bracketing, so a straight bevel gear
                ' shows a bare "---" for both members, never "(---)".
                If bevelgear.helixAngle = 0 Then
                    GetTableData = "---"
                Else
                    ' True maps to the left-hand text for both the pinion and wheel flags, without
                    ' the typ-dependent mapping used for cylindrical gears; the text is then
                    ' bracketed if it belongs to the mating member.
                    If bevelgear.helixAngleDirection_ritzel Then
                        GetTableData = lang.getText("gear_direction_left")
                    Else
                        GetTableData = lang.getText("gear_direction_right")
                    End If
                    If Not bevelgear.isRitzel Then
                        GetTableData = "(" & GetTableData & ")"
                    End If
                End If
            Case "bevelgear_helixAngleDirection_rad"
                If bevelgear.helixAngle = 0 Then
                    GetTableData = "---"
                Else
                    If bevelgear.helixAngleDirection_rad Then
                        GetTableData = lang.getText("gear_direction_left")
                    Else
                        GetTableData = lang.getText("gear_direction_right")
                    End If
                    If bevelgear.isRitzel Then
                        GetTableData = "(" & GetTableData & ")"
                    End If
                End If
            Case "bevelgear_thicknessModificationCoefficient"
                GetTableData = System.Math.Round(bevelgear.thicknessModificationCoefficient, nodecimalplaces)
            Case "bevelgear_profileShift"
                GetTableData = System.Math.Round(bevelgear.profileShift, nodecimalplaces)
            Case "bevelgear_pressureAngle"
                GetTableData = System.Math.Round(bevelgear.pressureAngle, nodecimalplaces)
            Case "bevelgear_accuracy_grade"
                GetTableData = System.Math.Round(bevelgear.accuracy_grade, nodecimalplaces)
            Case "bevelgear_backlash_j_et_minmax"
                ' Min and max are rounded separately and joined as "min - max", so 0.08 and 0.16
                ' give "0.08 - 0.16"; ToString uses the current culture, like the implicit
                ' conversion elsewhere.
                GetTableData = System.Math.Round(bevelgear.backlash_j_et_min, nodecimalplaces).ToString & " - " & System.Math.Round(bevelgear.backlash_j_et_max, nodecimalplaces).ToString
            Case "bevelgear_numberOfBladeGroups_ritzel"
                ' Blade group counts use the same pinion/wheel bracketing as the tooth counts.
                GetTableData = System.Math.Round(bevelgear.numberOfBladeGroups_ritzel, nodecimalplaces)
                If Not bevelgear.isRitzel Then
                    GetTableData = "(" & GetTableData & ")"
                End If
            Case "bevelgear_numberOfBladeGroups_rad"
                GetTableData = System.Math.Round(bevelgear.numberOfBladeGroups_rad, nodecimalplaces)
                If bevelgear.isRitzel Then
                    GetTableData = "(" & GetTableData & ")"
                End If
            Case "bevelgear_cutterRadius"
                GetTableData = System.Math.Round(bevelgear.cutterRadius, nodecimalplaces)
            Case "bevelgear_toothTraceName"
                ' The tooth trace name is returned as stored, with neither rounding nor
                ' bracketing.
                GetTableData = bevelgear.toothTraceName
            Case "bevelgear_kopfrundungsradius_rho_ao_ritzel"
                ' The tip radius, addendum and dedendum keys below repeat the _ritzel/_rad
                ' pattern: whichever member isRitzel does not select is shown in parentheses.
                GetTableData = System.Math.Round(bevelgear.kopfrundungsradius_rho_ao_ritzel, nodecimalplaces)
                If Not bevelgear.isRitzel Then
                    GetTableData = "(" & GetTableData & ")"
                End If
            Case "bevelgear_kopfrundungsradius_rho_ao_rad"
                GetTableData = System.Math.Round(bevelgear.kopfrundungsradius_rho_ao_rad, nodecimalplaces)
                If bevelgear.isRitzel Then
                    GetTableData = "(" & GetTableData & ")"
                End If
            Case "bevelgear_kopfhoehe_h_aP_ritzel"
                GetTableData = System.Math.Round(bevelgear.kopfhoehe_h_aP_ritzel, nodecimalplaces)
                If Not bevelgear.isRitzel Then
                    GetTableData = "(" & GetTableData & ")"
                End If
            Case "bevelgear_kopfhoehe_h_aP_rad"
                GetTableData = System.Math.Round(bevelgear.kopfhoehe_h_aP_rad, nodecimalplaces)
                If bevelgear.isRitzel Then
                    GetTableData = "(" & GetTableData & ")"
                End If
            Case "bevelgear_fusshoehe_h_fP_ritzel"
                GetTableData = System.Math.Round(bevelgear.fusshoehe_h_fP_ritzel, nodecimalplaces)
                If Not bevelgear.isRitzel Then
                    GetTableData = "(" & GetTableData & ")"
                End If
            Case "bevelgear_fusshoehe_h_fP_rad"
                GetTableData = System.Math.Round(bevelgear.fusshoehe_h_fP_rad, nodecimalplaces)
                If bevelgear.isRitzel Then
                    GetTableData = "(" & GetTableData & ")"
                End If

            Case Else
                ' An unrecognised key is echoed back unchanged, so a misspelled or unsupported
                ' placeholder shows its own key text in the table; no branch raises an error for
                ' unknown input.
                GetTableData = value
        End Select
    End Function

#End Region

End Module
