' Menu handlers of the add-in class that load saved part data and then hand it to SW or to
' OpenModul. The view handlers ask SW.loaddataCAD for a data string and stop when it returns
' "BREAK". Otherwise they load that string through data.PartDataFile at a fixed position and set a
' numeric product property. The spur-gear view handlers fall through a chain of gear modules
' whenever a module returns "BREAK" or "---". The licence-checked handlers run XML.checksum,
' replace the shared gear or profil object, load with the "---" string and then build geometry,
' while the Mnu handlers pass the loaded string to OpenModul.
Imports System.Windows.Forms
Imports SWPublished

Namespace SWSKAddin
Partial Public Class SWSKAddin
    Implements SwAddin

    ''' <summary>
    ''' The chain tries GearPair, then PlanetaryGearTrain, GearTrain3 and GearTrain4, always
    ''' querying at position 0 and loading at position 1. For example, if GearPair returns "---" and
    ''' PlanetaryGearTrain returns a file string, that string is loaded as PlanetaryGearTrain
    ''' position 1 and property code 0 is set.
    ''' </summary>
    Sub mnuprodatRadAnsicht2()
        Dim name As String
        name = "GearPair"
        Dim lpos As Short = 0
        Dim gpah As Boolean = True
        Dim gplr As Boolean = False
        Dim s As String
        s = SW.loaddataCAD(name, lpos, gpah, gplr)
        ' The gear object is replaced after the first query but before any Return, so even a
        ' cancelled selection leaves a new ClGear in the shared field.
        gear = New ClGear
        If s = "BREAK" Or s = "---" Then
            name = "PlanetaryGearTrain"
            lpos = 0
            gplr = True
            gpah = False
            ' The values and the argument order are both swapped, so the third argument is True
            ' and the fourth False, just as in the first call.
            s = SW.loaddataCAD(name, lpos, gplr, gpah)
            If s = "BREAK" Or s = "---" Then
                name = "GearTrain3"
                lpos = 0
                gplr = True
                gpah = False
                s = SW.loaddataCAD(name, lpos, gplr, gpah)
                If s = "BREAK" Or s = "---" Then
                    name = "GearTrain4"
                    lpos = 0
                    gplr = True
                    gpah = False
                    s = SW.loaddataCAD(name, lpos, gplr, gpah)
                    ' Only "BREAK" stops here, so a "---" from the last module is passed straight
                    ' to PartDataFile as the data string.
                    If s = "BREAK" Then
                        Return
                    Else
                        name = "GearTrain4"
                        lpos = 1
                        ' When PartDataFile returns False, only the read error message is shown
                        ' and no product property is set.
                        If data.PartDataFile(name, lpos, s) = True Then
                            ' GearTrain3 and GearTrain4 set property code 6, while GearPair and
                            ' PlanetaryGearTrain set code 0.
                            SW.SetProdProperty(6)
                        Else
                            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                        End If
                    End If
                Else
                    If s = "BREAK" Then
                        Return
                    Else
                        name = "GearTrain3"
                        lpos = 1
                        If data.PartDataFile(name, lpos, s) = True Then
                            SW.SetProdProperty(6)
                        Else
                            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                        End If
                    End If
                End If
            Else
                If s = "BREAK" Then
                    Return
                Else
                    name = "PlanetaryGearTrain"
                    lpos = 1
                    If data.PartDataFile(name, lpos, s) = True Then
                        SW.SetProdProperty(0)
                    Else
                        MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                    End If
                End If
            End If
        Else
            name = "GearPair"
            lpos = 1
            If data.PartDataFile(name, lpos, s) = True Then
                SW.SetProdProperty(0)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This is the same fallback chain, but it starts at PlanetaryGearTrain and loads at position
    ''' 2, so GearPair is never queried. A planetary hit sets code 0, and a GearTrain3 or GearTrain4
    ''' hit sets code 6.
    ''' </summary>
    Sub mnuprodatRadAnsicht3()
        Dim name As String
        name = "PlanetaryGearTrain"
        Dim lpos As Short = 0
        Dim gpah As Boolean = True
        Dim gplr As Boolean = False
        Dim s As String
        s = SW.loaddataCAD(name, lpos, gpah, gplr)
        gear = New ClGear
        If s = "BREAK" Or s = "---" Then
            name = "GearTrain3"
            lpos = 0
            gplr = True
            gpah = False
            s = SW.loaddataCAD(name, lpos, gplr, gpah)
            If s = "BREAK" Or s = "---" Then
                name = "GearTrain4"
                lpos = 0
                gplr = True
                gpah = False
                s = SW.loaddataCAD(name, lpos, gplr, gpah)
                If s = "BREAK" Then
                    Return
                Else
                    name = "GearTrain4"
                    lpos = 2
                    If data.PartDataFile(name, lpos, s) = True Then
                        SW.SetProdProperty(6)
                    Else
                        MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                    End If
                End If
            Else
                If s = "BREAK" Then
                    Return
                Else
                    name = "GearTrain3"
                    lpos = 2
                    If data.PartDataFile(name, lpos, s) = True Then
                        SW.SetProdProperty(6)
                    Else
                        MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
                    End If
                End If
            End If
        Else
            name = "PlanetaryGearTrain"
            lpos = 2
            If data.PartDataFile(name, lpos, s) = True Then
                SW.SetProdProperty(0)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only GearTrain4 is queried, and the data is loaded at position 3 with code 6. There is no
    ''' fallback here, and a "---" result still reaches PartDataFile.
    ''' </summary>
    Sub mnuprodatRadAnsicht4()
        gear = New ClGear
        Dim name As String
        name = "GearTrain4"
        Dim lpos As Short = 0
        Dim fromDrawing As Boolean = True
        Dim herstelldaten As Boolean = False
        Dim s As String
        s = SW.loaddataCAD(name, lpos, fromDrawing, herstelldaten)
        If s = "BREAK" Then
            Return
        Else
            name = "GearTrain4"
            lpos = 3
            If data.PartDataFile(name, lpos, s) = True Then
                SW.SetProdProperty(6)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The rack-pinion view and the rack view run the same GearRack query at position 0. They
    ''' differ only in the load position and property code: position 0 with code 5 here, and
    ''' position 1 with code 4 in mnuprodatGearRackAnsicht.
    ''' </summary>
    Sub mnuprodatGearRackPinionAnsicht()
        Dim name As String
        name = "GearRack"
        Dim lpos As Short = 0
        Dim fromDrawing As Boolean = True
        Dim herstelldaten As Boolean = False
        Dim s As String
        s = SW.loaddataCAD(name, lpos, fromDrawing, herstelldaten)
        ' The shared gear is reset after the query but before the BREAK check, so it is replaced
        ' on every path.
        gear = New ClGear
        If s = "BREAK" Then
            Return
        Else
            name = "GearRack"
            lpos = 0
            If data.PartDataFile(name, lpos, s) = True Then
                SW.SetProdProperty(5)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    Sub mnuprodatGearRackAnsicht()
        Dim name As String
        name = "GearRack"
        Dim lpos As Short = 0
        Dim fromDrawing As Boolean = True
        Dim herstelldaten As Boolean = False
        Dim s As String
        s = SW.loaddataCAD(name, lpos, fromDrawing, herstelldaten)
        gear = New ClGear
        If s = "BREAK" Then
            Return
        Else
            name = "GearRack"
            lpos = 1
            If data.PartDataFile(name, lpos, s) = True Then
                SW.SetProdProperty(4)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both bevel views reset the shared bevelgear before querying and set code 2. Ansicht1 loads
    ''' BevelGearPair at position 0 and Ansicht2 at position 1.
    ''' </summary>
    Sub mnuprodatKegelradAnsicht1()
        bevelgear = New ClBevelgear
        Dim name As String
        name = "BevelGearPair"
        Dim lpos As Short = 0
        Dim fromDrawing As Boolean = True
        Dim herstelldaten As Boolean = False
        Dim s As String
        s = SW.loaddataCAD(name, lpos, fromDrawing, herstelldaten)
        If s = "BREAK" Then
            Return
        Else
            name = "BevelGearPair"
            lpos = 0
            If data.PartDataFile(name, lpos, s) = True Then
                SW.SetProdProperty(2)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    Sub mnuprodatKegelradAnsicht2()
        bevelgear = New ClBevelgear
        Dim name As String
        name = "BevelGearPair"
        Dim lpos As Short = 0
        Dim fromDrawing As Boolean = True
        Dim herstelldaten As Boolean = False
        Dim s As String
        s = SW.loaddataCAD(name, lpos, fromDrawing, herstelldaten)
        If s = "BREAK" Then
            Return
        Else
            name = "BevelGearPair"
            lpos = 1
            If data.PartDataFile(name, lpos, s) = True Then
                SW.SetProdProperty(2)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both Zahnwelle views set code 1. They differ only in load position, 0 here and 1 in
    ''' mnuprodatZahnwelleAnsicht2.
    ''' </summary>
    Sub mnuprodatZahnwelleAnsicht1()
        gear = New ClGear
        Dim name As String
        name = "Zahnwelle"
        Dim lpos As Short = 0
        Dim fromDrawing As Boolean = True
        Dim herstelldaten As Boolean = False
        Dim s As String
        s = SW.loaddataCAD(name, lpos, fromDrawing, herstelldaten)
        If s = "BREAK" Then
            Return
        Else
            name = "Zahnwelle"
            lpos = 0
            If data.PartDataFile(name, lpos, s) = True Then
                SW.SetProdProperty(1)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    Sub mnuprodatZahnwelleAnsicht2()
        gear = New ClGear
        Dim name As String
        name = "Zahnwelle"
        Dim lpos As Short = 0
        Dim fromDrawing As Boolean = True
        Dim herstelldaten As Boolean = False
        Dim s As String
        s = SW.loaddataCAD(name, lpos, fromDrawing, herstelldaten)
        If s = "BREAK" Then
            Return
        Else
            name = "Zahnwelle"
            lpos = 1
            If data.PartDataFile(name, lpos, s) = True Then
                SW.SetProdProperty(1)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Data is loaded and SW.swgear runs only after XML.checksum accepts the Zahnwelle name. If the
    ''' check fails, the licence message appears instead and gear stays untouched.
    ''' </summary>
    Sub mnuZahnwelle1()
        ' The flag is cleared before the check, so a value left by an earlier menu call cannot
        ' hide the licence message below.
        fileError = False
        'Lizenzprüfung
        Dim name As String
        name = "Zahnwelle"
        If XML.checksum(name) = True Then
            gear = New ClGear
            name = "Zahnwelle"
            Dim lpos As Short = 0
            ' No file selection happens here; PartDataFile gets the same "---" string that the
            ' view handlers compare against.
            Dim s As String = "---"
            'PAS-Datei überprüfen...
            If data.PartDataFile(name, lpos, s) = True Then
                ' The gear is built only after a successful load, so swgear always follows a fresh
                ' ClGear and a PartDataFile call that returned True.
                SW.swgear()
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            'Testversion
            If fileError = False Then
                ' The licence message shows only while fileError is still False after the checksum
                ' call.
                Dim dummy As String
                dummy = lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support")
                MsgBox(dummy, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This is identical to mnuZahnwelle1 except that the data is loaded at position 1 instead of
    ''' 0.
    ''' </summary>
    Sub mnuZahnwelle2()
        fileError = False
        'Lizenzprüfung
        Dim name As String
        name = "Zahnwelle"
        If XML.checksum(name) = True Then
            gear = New ClGear
            name = "Zahnwelle"
            Dim lpos As Short = 1
            Dim s As String = "---"
            If data.PartDataFile(name, lpos, s) = True Then
                SW.swgear()
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            'Testversion
            If fileError = False Then
                Dim dummy As String
                dummy = lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support")
                MsgBox(dummy, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' mnuKerb1 and mnuKerb2 both load HSJoint position 1 into a new ClProfil. They differ only in
    ''' the second swprofil argument, 0 here and 1 in mnuKerb2.
    ''' </summary>
    Sub mnuKerb1()
        fileError = False
        'Lizenzprüfung
        Dim name As String
        name = "HSJoint"
        If XML.checksum(name) = True Then
            profil = New ClProfil
            name = "HSJoint"
            Dim lpos As Short = 1
            Dim s As String = "---"
            If data.PartDataFile(name, lpos, s) = True Then
                SW.swprofil(1, 0)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            'Testversion
            If fileError = False Then
                Dim dummy As String
                dummy = lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support")
                MsgBox(dummy, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    Sub mnuKerb2()
        fileError = False
        'Lizenzprüfung
        Dim name As String
        name = "HSJoint"
        If XML.checksum(name) = True Then
            profil = New ClProfil
            name = "HSJoint"
            Dim lpos As Short = 1
            Dim s As String = "---"
            If data.PartDataFile(name, lpos, s) = True Then
                SW.swprofil(1, 1)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            'Testversion
            If fileError = False Then
                Dim dummy As String
                dummy = lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support")
                MsgBox(dummy, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The profile handlers load HSJoint position 2 and call swprofil2 with 2 as the first
    ''' argument, which matches the load position just as swprofil(1, …) matches position 1.
    ''' mnuProfil1 passes 0 as the second argument and mnuProfil2 passes 1.
    ''' </summary>
    Sub mnuProfil1()
        fileError = False
        'Lizenzprüfung
        Dim name As String
        name = "HSJoint"
        If XML.checksum(name) = True Then
            profil = New ClProfil
            name = "HSJoint"
            Dim lpos As Short = 2
            Dim s As String = "---"
            If data.PartDataFile(name, lpos, s) = True Then
                SW.swprofil2(2, 0)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            'Testversion
            If fileError = False Then
                Dim dummy As String
                dummy = lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support")
                MsgBox(dummy, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    Sub mnuProfil2()
        fileError = False
        'Lizenzprüfung
        Dim name As String
        name = "HSJoint"
        If XML.checksum(name) = True Then
            profil = New ClProfil
            name = "HSJoint"
            Dim lpos As Short = 2
            Dim s As String = "---"
            If data.PartDataFile(name, lpos, s) = True Then
                SW.swprofil2(2, 1)
            Else
                MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        Else
            'Testversion
            If fileError = False Then
                Dim dummy As String
                dummy = lang.getText("txt_lizenz_ungueltig") & vbCrLf & lang.getText("txt_lizenz_support")
                MsgBox(dummy, MsgBoxStyle.OkOnly, msgboxHeadline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The roller bearing module starts without a data query, using an empty name, an empty data
    ''' string and position 0.
    ''' </summary>
    Sub MnuRollerBearings()
        OpenModul("rollerbearing", False, "", "", 0)
    End Sub

    ''' <summary>
    ''' The query position 1 is the same as the last OpenModul argument. A "BREAK" ends the handler
    ''' before the module is opened, and any other result, including "---", is passed on.
    ''' </summary>
    Sub MnuSerratedShaft()
        Dim w As String
        w = SW.loaddataCAD("HSJoint", 1, False, False)
        If w = "BREAK" Then Exit Sub
        OpenModul("seratedshaft", False, "HSJoint", w, 1)
    End Sub

    ''' <summary>
    ''' This follows the same pattern at position 0, with "Shaft" used as both the query name and
    ''' the name passed to OpenModul.
    ''' </summary>
    Sub MnuShaft()
        Dim w As String
        w = SW.loaddataCAD("Shaft", 0, False, False)
        If w = "BREAK" Then Exit Sub
        OpenModul("shaft", False, "Shaft", w, 0)
    End Sub

    ''' <summary>
    ''' This is the only handler that passes True as the second OpenModul argument. It also starts
    ''' without a data query.
    ''' </summary>
    Sub MnuShaftDimension()
        ' OpenModul sets the flag back to False after this start.
        earegistered = True 'lizenzabfrage entfällt
        OpenModul("shaftdim", True, "", "", 0)
    End Sub

    ''' <summary>
    ''' The query and OpenModul use HSJoint position 2, where the serrated shaft uses position 1.
    ''' </summary>
    Sub MnuSplinedShaft()
        Dim w As String
        w = SW.loaddataCAD("HSJoint", 2, False, False)
        If w = "BREAK" Then Exit Sub
        OpenModul("splinedshaft", False, "HSJoint", w, 2)
    End Sub

    ''' <summary>
    ''' Each gear module handler queries its own name at position 0 and passes the same name, the
    ''' returned string and 0 to OpenModul. They differ only in the module key.
    ''' </summary>
    Sub MnuSpurGearPair()
        Dim w As String
        w = SW.loaddataCAD("GearPair", 0, False, False)
        If w = "BREAK" Then Exit Sub
        OpenModul("spurgearpair", False, "GearPair", w, 0)
    End Sub

    Sub MnuPlanetaryGearTrain()
        Dim w As String
        w = SW.loaddataCAD("PlanetaryGearTrain", 0, False, False)
        If w = "BREAK" Then Exit Sub
        OpenModul("planatarygeartrain", False, "PlanetaryGearTrain", w, 0)
    End Sub

    Sub MnuGearTrain3()
        Dim w As String
        w = SW.loaddataCAD("GearTrain3", 0, False, False)
        If w = "BREAK" Then Exit Sub
        OpenModul("geartrain3", False, "GearTrain3", w, 0)
    End Sub

    Sub MnuGearTrain4()
        Dim w As String
        w = SW.loaddataCAD("GearTrain4", 0, False, False)
        If w = "BREAK" Then Exit Sub
        OpenModul("geartrain4", False, "GearTrain4", w, 0)
    End Sub


    ''' <summary>
    ''' The SW.bUserdata flag guards the form, so a new Userdata form is created only while the flag
    ''' is False.
    ''' </summary>
    Sub MnuUserdata()
        If SW.bUserdata = False Then
            Dim userdat As New Userdata
            userdat.TopMost = True
            userdat.StartPosition = FormStartPosition.CenterParent
            ' Show is modeless, so the handler returns at once while the form stays on top of
            ' other windows.
            userdat.Show()
        End If
    End Sub

    ''' <summary>
    ''' Every call returns the integer 0 boxed as an Object.
    ''' </summary>
    Function MnuDisabled() As Object
        Return 0 'Menü ist gesperrt
    End Function

    ''' <summary>
    ''' The body is empty, so selecting this entry has no effect.
    ''' </summary>
    Sub mnuSep()

    End Sub

End Class


End Namespace
