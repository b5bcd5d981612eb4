Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Namespace SWSKAddin
Partial Public Class SWSKAddin
    Implements SWPublished.SwAddin



    ''' <summary>
    ''' Menu handler for the internal gear. It checks the "InternalGear" licence, asks for a data
    ''' file, reads it as variant 1 and then applies product property set 3. A failed read shows
    ''' readErrorText. A failed licence check shows the licence text unless fileError is set.
    ''' </summary>
    Public Sub mnuprodatInternalGear()
        ' Reset on every call so a fileError value left from an earlier menu action cannot hide
        ' the licence message below.
        fileError = False


        ' Lizenzdatei überprüfen
        If (Not Not XML.checksum("InternalGear")) Then
            'Wenn Lizenzdatei vorhanden und mit korrekter 
            'Prüfsumme dann...
            gear = New ClGear 'neue Instanz öffnen
            ' typ and name hold the same string but go to different calls: name to loaddataCAD for
            ' the file choice, typ to PartDataFile for reading.
            Dim typ As String = "InternalGear" 'Taskpanespeicherort
            ' Variant 1 is also what mnuprodatInternalGearAnsicht reads, so both paths load the
            ' same part of the file.
            Dim variante As Short = 1 'NavigatorNr (Variante)
            Dim name As String = "InternalGear" 'XML Dateiname/Dokumententyp
            Dim select_ As Short = 0 'Index der selektierten Datei
            Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
            Dim fixeTaskpane As Boolean = True 'Taskpane immer sichtbar geöffnet oder ausklappbar?
            'XML Datei aufrufen und Pfad abspeichern
            Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
            'JETZT Daten einlesen. Übergabe von Dateityp und 
            'Nummer der Variante sowie Pfad zu CAD-Datei.

            If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                'Pro/DATA-Datei einlesen. Wenn erfolgreich, dann...
                SW.SetProdProperty(3)
            Else
                'Sonst Fehlermeldung ausgeben.
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)

            End If
        Else 'Fehlermeldung ausgeben
            ' The licence message appears only while fileError is still False after the checksum
            ' call. When fileError is True, nothing is shown from here.
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Menu handler for gear 1. The calculation type stored in the XML picks the branch, each
    ''' branch checks its own licence, and every branch reads variant 0 of its type. Gear 1 exists
    ''' in every supported type, so all four types are offered.
    ''' </summary>
    Public Sub mnuprodatRad1()
        fileError = False

        'Code für getypte Bauteile-MenüPunkt Zahnrad1

        If XML.GetCalcType.Equals("GearPair") Then
            ' Gear pairs are licensed under "Gear", but their data is read under "GearPair". The
            ' licence name and the data type are not the same string here.
            If XML.checksum("Gear") Then
                gear = New ClGear
                Dim typ As String = "GearPair" 'Taskpanespeicherort
                ' The variant is the zero-based gear number within the pair or train: 0 for gear
                ' 1, 1 for gear 2, 2 for gear 3 and 3 for gear 4.
                Dim variante As Short = 0 'Variantennummer
                Dim name As String = "GearPair" 'XML Dateiname/Dokumententyp
                Dim select_ As Short = 0 'Index der selektierten Datei
                Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
                Dim fixeTaskpane As Boolean = True 'Taskpane immer sichtbar geöffnet oder ausklappbar?
                'Aufruf und Speicherung in Sring "pfad"
                Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
                ' Product properties are applied only after PartDataFile returns True. A False
                ' return skips SetProdProperty and shows readErrorText instead.
                If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                    ' Gear pairs and planetary trains share property set 0. The multi-stage trains
                    ' GearTrain3 and GearTrain4 use set 6.
                    SW.SetProdProperty(0)
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            Else
                If Not fileError Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
            'Code für getypte Bauteile-menüPunkt Zahnrad1
        ElseIf XML.GetCalcType.Equals("PlanetaryGearTrain") Then
            ' Unlike gear pairs, planetary and multi-stage trains are licensed under the same name
            ' as their data type.
            If (XML.checksum("PlanetaryGearTrain")) Then
                gear = New ClGear

                Dim typ As String = "PlanetaryGearTrain" 'Taskpanespeicherort
                Dim variante As Short = 0 'Variantennummer
                Dim name As String = "PlanetaryGearTrain" 'XML Dateiname/Dokumententyp
                Dim select_ As Short = 0 'Index der selektierten Datei
                Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
                Dim fixeTaskpane As Boolean = True 'Taskpane immer sichtbar geöffnet oder ausklappbar?
                'Aufruf und Speicherung in Sring "pfad"
                Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
                If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                    SW.SetProdProperty(0)
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            Else
                If Not fileError Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
        ElseIf XML.GetCalcType.Equals("GearTrain3") Then
            'Code für getypte Bauteile-menüPunkt Zahnrad1
            If (XML.checksum("GearTrain3")) Then
                gear = New ClGear

                Dim typ As String = "GearTrain3" 'Taskpanespeicherort
                Dim variante As Short = 0 'Variantennummer
                Dim name As String = "GearTrain3" 'XML Dateiname/Dokumententyp
                Dim select_ As Short = 0 'Index der selektierten Datei
                Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
                ' Multi-stage trains pass False, so their taskpane is collapsible. Every other
                ' type in this file passes True.
                Dim fixeTaskpane As Boolean = False 'Taskpane immer sichtbar geöffnet oder ausklappbar?
                'Aufruf und Speicherung in Sring "pfad"
                Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
                If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                    SW.SetProdProperty(6)
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            Else
                If Not fileError Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
            'Code für getypte Bauteile-menüPunkt Zahnrad1
        ElseIf XML.GetCalcType.Equals("GearTrain4") Then
            If (XML.checksum("GearTrain4")) Then
                gear = New ClGear

                Dim typ As String = "GearTrain4" 'Taskpanespeicherort
                Dim variante As Short = 0 'Variantennummer
                Dim name As String = "GearTrain4" 'XML Dateiname/Dokumententyp
                Dim select_ As Short = 0 'Index der selektierten Datei
                Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
                Dim fixeTaskpane As Boolean = False 'Taskpane immer sichtbar geöffnet oder ausklappbar?
                'Aufruf und Speicherung in Sring "pfad"
                Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
                If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                    SW.SetProdProperty(6)
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            Else
                If Not fileError Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
        Else
            ' An unknown calculation type gets the read error text. No licence is checked and no
            ' file is requested.
            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
        End If


    End Sub

    ''' <summary>
    ''' Menu handler for gear 2. It has the same branches, licences and property sets as gear 1, but
    ''' each branch reads variant 1.
    ''' </summary>
    Public Sub mnuprodatRad2()
        fileError = False

        'Code für getypte Bauteile-MenüPunkt Zahnrad2

        If XML.GetCalcType.Equals("GearPair") Then
            If XML.checksum("Gear") Then
                gear = New ClGear

                Dim typ As String = "GearPair" 'Taskpanespeicherort
                Dim variante As Short = 1 'Variantennummer
                Dim name As String = "GearPair" 'XML Dateiname/Dokumententyp
                Dim select_ As Short = 0 'Index der selektierten Datei
                Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
                Dim fixeTaskpane As Boolean = True 'Taskpane immer sichtbar geöffnet oder ausklappbar?
                'Aufruf und Speicherung in Sring "pfad"
                Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
                If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                    SW.SetProdProperty(0)
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            Else
                If Not fileError Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
            'Code für getypte Bauteile-Menüpunkt Zahnrad2
        ElseIf XML.GetCalcType.Equals("PlanetaryGearTrain") Then
            If (XML.checksum("PlanetaryGearTrain")) Then
                gear = New ClGear

                Dim typ As String = "PlanetaryGearTrain" 'Taskpanespeicherort
                Dim variante As Short = 1 'Variantennummer
                Dim name As String = "PlanetaryGearTrain" 'XML Dateiname/Dokumententyp
                Dim select_ As Short = 0 'Index der selektierten Datei
                Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
                Dim fixeTaskpane As Boolean = True 'Taskpane immer sichtbar geöffnet oder ausklappbar?
                'Aufruf und Speicherung in Sring "pfad"
                Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
                If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                    SW.SetProdProperty(0)
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)

                End If
            Else
                If Not fileError Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
        ElseIf XML.GetCalcType.Equals("GearTrain3") Then
            'Code für getypte Bauteile-Menüpunkt Zahnrad2
            If (XML.checksum("GearTrain3")) Then
                gear = New ClGear

                Dim typ As String = "GearTrain3" 'Taskpanespeicherort
                Dim variante As Short = 1 'Variantennummer
                Dim name As String = "GearTrain3" 'XML Dateiname/Dokumententyp
                Dim select_ As Short = 0 'Index der selektierten Datei
                Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
                Dim fixeTaskpane As Boolean = False 'Taskpane immer sichtbar geöffnet oder ausklappbar?
                'Aufruf und Speicherung in Sring "pfad"
                Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
                If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                    SW.SetProdProperty(6)
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)

                End If
            Else
                If Not fileError Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
        ElseIf XML.GetCalcType.Equals("GearTrain4") Then
            'Code für getypte Bauteile-Menüpunkt Zahnrad2
            If (XML.checksum("GearTrain4")) Then
                gear = New ClGear

                Dim typ As String = "GearTrain4" 'Taskpanespeicherort
                Dim variante As Short = 1 'Variantennummer
                Dim name As String = "GearTrain4" 'XML Dateiname/Dokumententyp
                Dim select_ As Short = 0 'Index der selektierten Datei
                Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
                Dim fixeTaskpane As Boolean = False 'Taskpane immer sichtbar geöffnet oder ausklappbar?
                'Aufruf und Speicherung in Sring "pfad"
                Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
                If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                    SW.SetProdProperty(6)
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)

                End If
            Else
                If Not fileError Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
        Else
            ' An unknown calculation type gets the read error text, as for gear 1.
            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
        End If


    End Sub

    ''' <summary>
    ''' Menu handler for gear 3. A gear pair has only two gears, so GearPair is not offered here.
    ''' The other types read variant 2.
    ''' </summary>
    Public Sub mnuprodatRad3()
        fileError = False
        'Code für getypte Bauteile-Menüpunkt Zahnrad3
        If XML.GetCalcType.Equals("PlanetaryGearTrain") Then

            If (XML.checksum("PlanetaryGearTrain")) Then
                gear = New ClGear

                Dim typ As String = "PlanetaryGearTrain" 'Taskpanespeicherort
                Dim variante As Short = 2 'Variantennummer
                Dim name As String = "PlanetaryGearTrain" 'XML Dateiname/Dokumententyp
                Dim select_ As Short = 0 'Index der selektierten Datei
                Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
                Dim fixeTaskpane As Boolean = True 'Taskpane immer sichtbar geöffnet oder ausklappbar?
                'Aufruf und Speicherung in Sring "pfad"
                Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
                If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                    SW.SetProdProperty(0)
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)

                End If
            Else
                If Not fileError Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
        ElseIf XML.GetCalcType.Equals("GearTrain3") Then
            'Code für getypte Bauteile-menüpunkt Zahnrad3
            If (XML.checksum("GearTrain3")) Then
                gear = New ClGear

                Dim typ As String = "GearTrain3" 'Taskpanespeicherort
                Dim variante As Short = 2 'Variantennummer
                Dim name As String = "GearTrain3" 'XML Dateiname/Dokumententyp
                Dim select_ As Short = 0 'Index der selektierten Datei
                Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
                Dim fixeTaskpane As Boolean = False 'Taskpane immer sichtbar geöffnet oder ausklappbar?
                'Aufruf und Speicherung in Sring "pfad"
                Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
                If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                    SW.SetProdProperty(6)
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            Else
                If Not fileError Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
        ElseIf XML.GetCalcType.Equals("GearTrain4") Then
            'Code für getypte Bauteile-menüpunkt Zahnrad3
            If (XML.checksum("GearTrain4")) Then
                gear = New ClGear

                Dim typ As String = "GearTrain4" 'Taskpanespeicherort
                Dim variante As Short = 2 'Variantennummer
                Dim name As String = "GearTrain4" 'XML Dateiname/Dokumententyp
                Dim select_ As Short = 0 'Index der selektierten Datei
                Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
                Dim fixeTaskpane As Boolean = False 'Taskpane immer sichtbar geöffnet oder ausklappbar?
                'Aufruf und Speicherung in Sring "pfad"
                Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
                If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                    SW.SetProdProperty(6)
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            Else
                If Not fileError Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
        Else
            ' A GearPair calculation type also lands here and gets the read error text.
            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
        End If

    End Sub
    ''' <summary>
    ''' Menu handler for gear 4. Only four-gear trains have a fourth gear, so the calculation type
    ''' is not consulted. Only the "GearTrain4" licence decides, and variant 3 is read.
    ''' </summary>
    Public Sub mnuprodatRad4()
        fileError = False
        'Code für getypte Bauteile-menüpunkt Zahnrad4
        If (XML.checksum("GearTrain4")) Then
            gear = New ClGear
            Dim typ As String = "GearTrain4" 'Taskpanespeicherort
            Dim variante As Short = 3 'Variantennummer
            Dim name As String = "GearTrain4" 'XML Dateiname/Dokumententyp
            Dim select_ As Short = 0 'Index der selektierten Datei
            Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
            Dim fixeTaskpane As Boolean = False 'Taskpane immer sichtbar geöffnet oder ausklappbar?
            'Aufruf und Speicherung in Sring "pfad"
            Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
            If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                SW.SetProdProperty(6)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Menu handler for the rack pinion. It shares the "GearRack" licence and data type with
    ''' mnuprodatGearRack and differs only in variant 0 and property set 5.
    ''' </summary>
    Public Sub mnuprodatGearRackPinion()
        fileError = False


        ' Lizenzdatei überprüfen
        If (Not Not XML.checksum("GearRack")) Then
            'Wenn Lizenzdatei vorhanden und mit korrekter 
            'Prüfsumme dann...
            gear = New ClGear 'neue Instanz öffnen
            Dim typ As String = "GearRack" 'Taskpanespeicherort
            Dim variante As Short = 0 'NavigatorNr (Variante)
            Dim name As String = "GearRack" 'XML Dateiname/Dokumententyp
            Dim select_ As Short = 0 'Index der selektierten Datei
            Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
            Dim fixeTaskpane As Boolean = True 'Taskpane immer sichtbar geöffnet oder ausklappbar?
            'XML Datei aufrufen und Pfad abspeichern
            Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
            'JETZT Daten einlesen. Übergabe von Dateityp und 
            'Nummer der Variante sowie Pfad zu CAD-Datei.

            If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                'Pro/DATA-Datei einlesen. Wenn erfolgreich, dann...
                SW.SetProdProperty(5)
            Else
                'Sonst Fehlermeldung ausgeben.
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)

            End If
        Else 'Fehlermeldung ausgeben
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Counterpart of mnuprodatGearRackPinion, using variant 1 and property set 4 under the same
    ''' "GearRack" licence and data type.
    ''' </summary>
    Public Sub mnuprodatGearRack()
        fileError = False


        ' Lizenzdatei überprüfen
        If (Not Not XML.checksum("GearRack")) Then
            'Wenn Lizenzdatei vorhanden und mit korrekter 
            'Prüfsumme dann...
            gear = New ClGear 'neue Instanz öffnen
            Dim typ As String = "GearRack" 'Taskpanespeicherort
            Dim variante As Short = 1 'NavigatorNr (Variante)
            Dim name As String = "GearRack" 'XML Dateiname/Dokumententyp
            Dim select_ As Short = 0 'Index der selektierten Datei
            Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
            Dim fixeTaskpane As Boolean = True 'Taskpane immer sichtbar geöffnet oder ausklappbar?
            'XML Datei aufrufen und Pfad abspeichern
            Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
            'JETZT Daten einlesen. Übergabe von Dateityp und 
            'Nummer der Variante sowie Pfad zu CAD-Datei.

            If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                'Pro/DATA-Datei einlesen. Wenn erfolgreich, dann...
                SW.SetProdProperty(4)
            Else
                'Sonst Fehlermeldung ausgeben.
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else 'Fehlermeldung ausgeben
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Bevel gear 1 stores its instance in bevelgear as a ClBevelgear, not in gear. It reads
    ''' variant 0 and applies property set 2.
    ''' </summary>
    Public Sub mnuprodatKegelrad1()
        fileError = False

        ' Lizenzdatei überprüfen
        If (Not Not XML.checksum("BevelGearPair")) Then
            'Wenn Lizenzdatei vorhanden und mit korrekter 
            'Prüfsumme dann...
            bevelgear = New ClBevelgear 'neue Instanz öffnen

            Dim typ As String = "BevelGearPair" 'Taskpanespeicherort
            Dim variante As Short = 0 'NavigatorNr (Variante)
            Dim name As String = "BevelGearPair" 'XML Dateiname/Dokumententyp
            Dim select_ As Short = 0 'Index der selektierten Datei
            Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
            Dim fixeTaskpane As Boolean = True 'Taskpane immer sichtbar geöffnet oder ausklappbar?
            'XML Datei aufrufen und Pfad abspeichern
            Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
            'JETZT Daten einlesen. Übergabe von Dateityp und 
            'Nummer der Variante sowie Pfad zu CAD-Datei.
            If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                'Pro/DATA-Datei einlesen. Wenn erfolgreich, dann...
                SW.SetProdProperty(2)
            Else
                'Sonst Fehlermeldung ausgeben.
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else 'Fehlermeldung ausgeben
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Bevel gear 2 uses the same licence, instance field and property set as bevel gear 1, but
    ''' reads variant 1.
    ''' </summary>
    Public Sub mnuprodatKegelrad2()
        fileError = False

        ' Lizenzdatei überprüfen
        If (Not Not XML.checksum("BevelGearPair")) Then
            'Wenn Lizenzdatei vorhanden und mit korrekter 
            'Prüfsumme dann...
            bevelgear = New ClBevelgear 'neue Instanz öffnen

            Dim typ As String = "BevelGearPair" 'Taskpanespeicherort
            Dim variante As Short = 1 'NavigatorNr (Variante)
            Dim name As String = "BevelGearPair" 'XML Dateiname/Dokumententyp
            Dim select_ As Short = 0 'Index der selektierten Datei
            Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
            Dim fixeTaskpane As Boolean = True 'Taskpane immer sichtbar geöffnet oder ausklappbar?
            'XML Datei aufrufen und Pfad abspeichern
            Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
            'JETZT Daten einlesen. Übergabe von Dateityp und 
            'Nummer der Variante sowie Pfad zu CAD-Datei.
            If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                'Pro/DATA-Datei einlesen. Wenn erfolgreich, dann...
                SW.SetProdProperty(2)
            Else
                'Sonst Fehlermeldung ausgeben.
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else 'Fehlermeldung ausgeben
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Zahnwelle 1 reads variant 0 under the "Zahnwelle" licence and data type, then applies
    ''' property set 1.
    ''' </summary>
    Public Sub mnuprodatZahnwelle1()
        fileError = False

        ' Lizenzdatei überprüfen

        If (Not Not XML.checksum("Zahnwelle")) Then
            'Wenn Lizenzdatei vorhanden und mit korrekter 
            'Prüfsumme dann...
            gear = New ClGear 'neue Instanz öffnen

            Dim typ As String = "Zahnwelle" 'Taskpanespeicherort
            Dim variante As Short = 0 'NavigatorNr (Variante)
            Dim name As String = "Zahnwelle" 'XML Dateiname/Dokumententyp
            Dim select_ As Short = 0 'Index der selektierten Datei
            Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
            Dim fixeTaskpane As Boolean = True 'Taskpane immer sichtbar geöffnet oder ausklappbar?

            'XML Datei aufrufen und Pfad abspeichern
            Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
            'JETZT Daten einlesen. Übergabe von Dateityp und 
            'Nummer der Variante sowie Pfad zu CAD-Datei.
            If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                'Pro/DATA-Datei einlesen. Wenn erfolgreich, dann...
                SW.SetProdProperty(1)
            Else
                'Sonst Fehlermeldung ausgeben.
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else 'Fehlermeldung ausgeben
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Zahnwelle 2 reads variant 1 and applies the same property set 1 as Zahnwelle 1.
    ''' </summary>
    Public Sub mnuprodatZahnwelle2()
        fileError = False

        ' Lizenzdatei überprüfen
        If (Not Not XML.checksum("Zahnwelle")) Then
            'Wenn Lizenzdatei vorhanden und mit korrekter 
            'Prüfsumme dann...
            gear = New ClGear 'neue Instanz öffnen

            Dim typ As String = "Zahnwelle" 'Taskpanespeicherort
            Dim variante As Short = 1 'NavigatorNr (Variante)
            Dim name As String = "Zahnwelle" 'XML Dateiname/Dokumententyp
            Dim select_ As Short = 0 'Index der selektierten Datei
            Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
            Dim fixeTaskpane As Boolean = True 'Taskpane immer sichtbar geöffnet oder ausklappbar?

            'XML Datei aufrufen und Pfad abspeichern
            Dim pfad As String = SW.loaddataCAD(name, select_, button_abbruch, fixeTaskpane)
            'JETZT Daten einlesen. Übergabe von Dateityp und 
            'Nummer der Variante sowie Pfad zu CAD-Datei.
            If (Not Not data.PartDataFile(typ, variante, pfad)) Then
                'Pro/DATA-Datei einlesen. Wenn erfolgreich, dann...

                SW.SetProdProperty(1)
            Else
                'Sonst Fehlermeldung ausgeben.
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else 'Fehlermeldung ausgeben
            If Not fileError Then
                MsgBox(lang.getText("txt_lizenz_ungueltig") + System.Environment.NewLine + lang.getText("txt_lizenz_support"), MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' View handler. There is no licence check and no fileError reset. A path of "BREAK" ends the
    ''' call without reading. Any other path is read as "ExternalGear" variant 0 and gets property
    ''' set 3, the same set used for internal gears.
    ''' </summary>
    Public Sub mnuprodatExternalGearAnsicht()
        Dim typ As String = "ExternalGear" 'Taskpanespeicherort
        Dim variante As Short = 0 'Nummer der Selektion
        Dim fixeTaskpane As Boolean = True 'Taskpane immer sichtbar geöffnet oder ausklappbar?
        Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
        'Aufruf und Speicherung in String "pfad"
        Dim pfad As String = SW.loaddataCAD(typ, variante, fixeTaskpane, button_abbruch)
        ' The new ClGear replaces gear before the "BREAK" check. Even when the call ends without
        ' reading, gear therefore holds a fresh instance.
        gear = New ClGear 'neue Instanz öffnen
        If (pfad = "BREAK") Then
            Exit Sub
        End If

        ' The data type and variant are literals here rather than typ and variante, so changing
        ' those variables does not change what is read.
        If (Not Not data.PartDataFile("ExternalGear", 0, pfad)) Then
            'Pro/DATA-Datei einlesen. Wenn erfolgreich, dann...
            SW.SetProdProperty(3)
        Else
            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
        End If

    End Sub

    ''' <summary>
    ''' Works like the external gear view, except the file is read as variant 1 while the selection
    ''' used variant 0.
    ''' </summary>
    Public Sub mnuprodatInternalGearAnsicht()
        Dim typ As String = "InternalGear" 'Taskpanespeicherort
        Dim variante As Short = 0 'Nummer der Selektion
        Dim fixeTaskpane As Boolean = True 'Taskpane immer sichtbar geöffnet oder ausklappbar?
        Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?
        'Aufruf und Speicherung in String "pfad"
        Dim pfad As String = SW.loaddataCAD(typ, variante, fixeTaskpane, button_abbruch)
        gear = New ClGear 'neue Instanz öffnen
        If (pfad = "BREAK") Then
            Exit Sub
        End If

        ' Variant 1 matches what mnuprodatInternalGear reads for the same data type.
        If (Not Not data.PartDataFile("InternalGear", 1, pfad)) Then
            'Pro/DATA-Datei einlesen. Wenn erfolgreich, dann...
            SW.SetProdProperty(3)
        Else
            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
        End If

    End Sub
    ''' <summary>
    ''' View handler for gear pairs and trains. A result of "BREAK" or "---" moves on to the next
    ''' type in this order: GearPair, PlanetaryGearTrain, GearTrain3, GearTrain4. The first other
    ''' result is read as variant 0 of the type that produced it.
    ''' </summary>
    Public Sub mnuprodatRadAnsicht1()
        Dim typ As String = "GearPair" 'Taskpanespeicherort
        Dim variante As Short = 0 'Nummer des Taskpanenpunktes
        Dim fixeTaskpane As Boolean = True 'Taskpane immer sichtbar geöffnet oder ausklappbar?
        Dim button_abbruch As Boolean = False 'Abbruchbutton sichtbar?

        'Aufruf und Speicherung in String "pfad"
        Dim pfad As String = SW.loaddataCAD(typ, variante, fixeTaskpane, button_abbruch)
        ' As in the other views, gear is replaced before any path is checked, so it is replaced
        ' even when nothing is read.
        gear = New ClGear 'neue Instanz öffnen
        If (pfad = "BREAK" Or pfad = "---") Then
            ' Each step sets all four arguments again, so the next loaddataCAD call receives the
            ' values this step intends.
            typ = "PlanetaryGearTrain" : variante = 0
            fixeTaskpane = True : button_abbruch = False
            'Aufruf und Speicherung in String "pfad"
            pfad = SW.loaddataCAD(typ, variante, fixeTaskpane, button_abbruch)
            If (pfad = "BREAK" Or pfad = "---") Then
                typ = "GearTrain3" : variante = 0
                fixeTaskpane = True : button_abbruch = False
                'Aufruf und Speicherung in String "pfad"
                pfad = SW.loaddataCAD(typ, variante, fixeTaskpane, button_abbruch)
                If (pfad = "BREAK" Or pfad = "---") Then
                    typ = "GearTrain4" : variante = 0
                    fixeTaskpane = True : button_abbruch = False
                    'Aufruf und Speicherung in String "pfad"
                    pfad = SW.loaddataCAD(typ, variante, fixeTaskpane, button_abbruch)
                    ' At the last type, only "BREAK" ends the call. Any other result, "---"
                    ' included, is passed to PartDataFile.
                    If (pfad = "BREAK") Then
                        Exit Sub
                    End If
                    If (Not Not data.PartDataFile("GearTrain4", 0, pfad)) Then
                        ' Multi-stage trains found by this search get property set 6, the same set
                        ' the gear menu handlers use for them.
                        SW.SetProdProperty(6)
                    Else
                        MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                    End If

                Else
                    If (pfad = "BREAK") Then
                        Exit Sub
                    End If
                    If (Not Not data.PartDataFile("GearTrain3", 0, pfad)) Then
                        SW.SetProdProperty(6)
                    Else
                        MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                    End If
                End If
            Else
                If (pfad = "BREAK") Then
                    Exit Sub
                End If
                If (Not Not data.PartDataFile("PlanetaryGearTrain", 0, pfad)) Then
                    ' A planetary train found by this search gets property set 0, the same set the
                    ' gear menu handlers use for it.
                    SW.SetProdProperty(0)
                Else
                    MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                End If
            End If
        Else
            ' A path returned for GearPair on the first call is read directly, without trying the
            ' other types.
            If (Not Not data.PartDataFile("GearPair", 0, pfad)) Then
                'Pro/DATA-Datei einlesen. Wenn erfolgreich, dann...
                SW.SetProdProperty(0)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If

    End Sub


End Class
End Namespace
