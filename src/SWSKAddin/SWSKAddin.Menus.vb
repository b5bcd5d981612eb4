' Builds the add-in's menu in the host CAD application, removes it again on unload, and holds the
' public methods that the menu items call by name. ConnectToSW stores the application and cookie,
' registers this object as the callback target, loads the settings and the language, and adds one
' copy of the menu for each document type from menuItems. DisconnectFromSW removes those copies by
' the same title and releases the COM references. Calculation handlers fetch CAD data with
' loaddataCAD where they need it and pass it to OpenModul. Part handlers check a file with
' checksum, create a new gear or shaft object, read it with PartDataFile and build geometry
' through SW, while shared fields such as activeLang, earegistered, fileError and msgboxHeadline
' carry state between the handlers and the code they call.
#Region "Imports"
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.ApplicationServices

Imports SwConst
Imports SWPublished
#End Region

Namespace SWSKAddin

    Partial Public Class SWSKAddin
        Implements SwAddin


        ''' <summary>
        ''' The menu items in their order: each name is the method the item calls and, with "mnu_"
        ''' before it, the key of its text. "" is a separator.
        ''' </summary>
        Private Shared ReadOnly menuItems() As String = {
            "MnuShaft", "MnuShaftDimension", "MnuSpurGearPair", "MnuPlanetaryGearTrain", "MnuGearTrain3", "MnuGearTrain4",
            "MnuExternalGear", "MnuInternalGear", "MnuGearRack", "Mnu_BevelGearStraight", "Mnu_BevelGearSpiral",
            "MnuInvoluteSplines", "MnuSerratedShaft", "MnuSplinedShaft", "MnuFeatherKey", "MnuFitCalculcation",
            "MnuInterferenceFit", "MnuClampConnection", "MnuCompressionSpring", "MnuExtensionSpring", "MnuBoltDim",
            "Mnubolt", "MnuPinbolt", "MnuTimingbelt", "MnuRollerBearings", "MnuHardnessConversion", "",
            "MnuPartShaft", "MnuPartSpurgear1", "MnuPartSpurgear2", "MnuPartSpurgear3", "MnuPartSpurgear4",
            "MnuPartExternalGear", "MnuPartInternalGear", "MnuPartGearRack1", "MnuPartGearRack2", "MnuPartBevelgear1",
            "MnuPartBevelgear2", "mnuZahnwelle1", "mnuZahnwelle2", "mnuKerb1", "mnuKerb2", "mnuProfil1", "mnuProfil2", "",
            "mnuprodatRad1", "mnuprodatRad2", "mnuprodatRad3", "mnuprodatRad4", "mnuprodatExternalGear",
            "mnuprodatInternalGear", "mnuprodatGearRackPinion", "mnuprodatGearRack", "mnuprodatKegelrad1",
            "mnuprodatKegelrad2", "mnuprodatZahnwelle1", "mnuprodatZahnwelle2", "",
            "mnuprodatRadAnsicht1", "mnuprodatRadAnsicht2", "mnuprodatRadAnsicht3", "mnuprodatRadAnsicht4",
            "mnuprodatExternalGearAnsicht", "mnuprodatInternalGearAnsicht", "mnuprodatGearRackPinionAnsicht",
            "mnuprodatGearRackAnsicht", "mnuprodatKegelradAnsicht1", "mnuprodatKegelradAnsicht2",
            "mnuprodatZahnwelleAnsicht1", "mnuprodatZahnwelleAnsicht2", "",
            "SetLanguageD", "SetLanguageE", "MnuUserdata", "MnuOptions", "Mnu_eAOnlineHelp", "MnuAbout", "Ende"}

        ''' <summary>
        ''' This connects the add-in: it keeps the application and the cookie, loads the settings and
        ''' the language and adds the menu for the four document types. The items that read a
        ''' drawing view are disabled outside drawings.
        ''' </summary>
        Public Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean Implements SwAddin.ConnectToSW
            ' The same title and texts are used for all four document types, so they are looked up
            ' again on each pass of the loops below.
            Dim menuTitle As String
            Dim menuText As String
            Dim updateCallback As String
            ' swDocNONE is the menu the host shows when no document is open, so the menu is there
            ' before any file is loaded; DisconnectFromSW removes exactly these four copies.
            Dim docTypes() As Integer = {swDocumentTypes_e.swDocNONE, swDocumentTypes_e.swDocPART, swDocumentTypes_e.swDocASSEMBLY, swDocumentTypes_e.swDocDRAWING}

            ' The application object is kept both on this instance and in SW.SWApp, so the helpers
            ' in SW work with the same host object that the menu code uses.
            iSwApp = ThisSW
            SW.SWApp = iSwApp
            ' The cookie is the add-in's identity with the host; every AddMenuItem2 call and
            ' SetAddinCallbackInfo pass it so that clicks are routed back to this object.
            addinID = Cookie
            ' Only the part of RevisionNumber before the first dot is kept, e.g. "30.1.0" splits
            ' into "30", "1", "0" and becomes the Short 30; a revision string whose first part is
            ' not a number makes CShort throw here.
            SW.sldwversion = CShort(iSwApp.RevisionNumber().Split("."c)(0))
            ' Registers this instance as the target of the callback names given to AddMenuItem2,
            ' which is why each non-empty entry in menuItems must match a public method of this
            ' class.
            iSwApp.SetAddinCallbackInfo(0, Me, addinID)

            ' Settings are loaded and the language set before the first lang.getText call below,
            ' so the title and item texts are read only after both steps.
            LoadSettings()
            Call XML.SetLanguage(activeLang)
            ' The same branding test as RegisterFunction.
            If System.IO.File.Exists(addinFolder() & "\MISATROConnect.dll") Then
                ' msgboxHeadline becomes the title of every MsgBox shown by the handlers in this
                ' class.
                msgboxHeadline = "MISATRO"
            Else
                msgboxHeadline = "eAssistant"
            End If

            ' DisconnectFromSW removes the menu by this title.
            If (tbkVersion) Then
                ' DisconnectFromSW removes the menu only if it derives the same text from
                ' tbkVersion and lang as this call does.
                menuTitle = lang.getText("title_TBK")
            Else
                menuTitle = lang.getText("title_SK")
            End If

            For Each docType As Integer In docTypes
                ' Passing -1 as the position appends the menu after the host's existing menus.
                iSwApp.AddMenu(docType, menuTitle, -1)
                ' The position is the index in menuItems, with the separators counted, so the host
                ' order matches the array, e.g. MnuHardnessConversion sits at 25 and the first
                ' separator at 26.
                For position As Integer = 0 To menuItems.Length - 1
                    If menuItems(position) = "" Then
                        ' A separator entry has only the menu path after "@" and no item text or
                        ' hint, so it shows as a dividing line.
                        iSwApp.AddMenuItem2(docType, addinID, "@" & menuTitle, position, "mnuSep", "", "")
                    Else
                        ' The text key is the method name with "mnu_" in front, e.g.
                        ' "mnu_MnuShaft"; the same text serves as the item label and as its hint.
                        menuText = lang.getText("mnu_" & menuItems(position))
                        If menuItems(position) = "SetLanguageD" Then
                            ' The two language items get an update callback, so the host asks on
                            ' each display which of them should carry the check mark.
                            updateCallback = "LangGermanUpdate"
                        ElseIf menuItems(position) = "SetLanguageE" Then
                            updateCallback = "LangEnglishUpdate"
                        ElseIf menuItems(position).Contains("Ansicht") And docType <> swDocumentTypes_e.swDocDRAWING Then
                            updateCallback = "MnuDisabled"
                        Else
                            updateCallback = ""
                        End If
                        ' The item path is "text@title", so the item is placed inside the menu
                        ' added above; the host calls the method named by menuItems(position) on
                        ' this object when the item is clicked.
                        iSwApp.AddMenuItem2(docType, addinID, menuText & "@" & menuTitle, position, menuItems(position), updateCallback, menuText)
                    End If
                Next
            Next
            ' True tells the host that the add-in has connected.
            Return True
        End Function

        ''' <summary>
        ''' Undoes ConnectToSW: the title is derived the same way as there, then each of the four
        ''' menu copies is removed and the COM references are dropped.
        ''' </summary>
        Public Function DisconnectFromSW() As Boolean Implements SwAddin.DisconnectFromSW
            Dim remAllMenus As Boolean
            Dim menuTitle As String

            ' The title must match the one used in ConnectToSW, because RemoveMenu finds the menu
            ' only by this text.
            If (tbkVersion) Then
                menuTitle = lang.getText("title_TBK")
            Else
                menuTitle = lang.getText("title_SK")
            End If

            ' Each document type received its own menu copy in ConnectToSW, so each is removed
            ' separately.
            remAllMenus = iSwApp.RemoveMenu(swDocumentTypes_e.swDocNONE, menuTitle, "")
            remAllMenus = iSwApp.RemoveMenu(swDocumentTypes_e.swDocPART, menuTitle, "")
            remAllMenus = iSwApp.RemoveMenu(swDocumentTypes_e.swDocASSEMBLY, menuTitle, "")
            remAllMenus = iSwApp.RemoveMenu(swDocumentTypes_e.swDocDRAWING, menuTitle, "")

            ' iSwApp is dropped before the collection below, so this instance no longer keeps the
            ' host object alive.
            iSwApp = Nothing

            'The addin _must_ call GC.Collect() here in order to retrieve all managed code pointers
            If SwApp IsNot Nothing Then
                ' ReleaseComObject is called only when SwApp really is a COM wrapper, then the
                ' reference is cleared so the collection can free what is left.
                If Marshal.IsComObject(SwApp) Then Marshal.ReleaseComObject(SwApp)
                SwApp = Nothing
            End If
            GC.Collect()

            Return True
        End Function

        ''' <summary>
        ''' set language German
        ''' </summary>
        Public Sub SetLanguageD()
            ' activeLang is the value that LangGermanUpdate and LangEnglishUpdate compare against,
            ' so after this call the German item shows the check mark.
            activeLang = "german"
            Call XML.SetLanguage(activeLang)

        End Sub

        Public Sub SetLanguageE()
            ' Mirrors SetLanguageD: after this call LangEnglishUpdate returns 3 and
            ' LangGermanUpdate returns 1.
            activeLang = "english"
            Call XML.SetLanguage(activeLang)
        End Sub


        ''' <summary>
        ''' Update callback named in ConnectToSW for the German item; the host calls it to set the
        ''' item's state each time the menu is shown.
        ''' </summary>
        Public Function LangGermanUpdate() As Integer
            Dim retValue As Integer

            If (activeLang = "german") Then
                ' In the host's menu-update convention 3 shows the item enabled and checked, 1
                ' enabled and unchecked; exactly one of the two language items is checked while
                ' activeLang holds "german" or "english".
                retValue = 3
            Else
                retValue = 1
            End If

            Return retValue
        End Function

        ''' <summary>
        ''' Update callback for the English item, built the same way as LangGermanUpdate with the
        ''' comparison against "english".
        ''' </summary>
        Public Function LangEnglishUpdate() As Integer
            Dim retValue As Integer

            If (activeLang = "english") Then
                retValue = 3
            Else
                retValue = 1
            End If

            Return retValue
        End Function

        ''' <summary>
        ''' exit and close all modules
        ''' </summary>
        Public Sub Ende()
            ' Any error while closing a form is skipped and the loop goes on with the next form,
            ' so one failing Close does not leave the rest open.
            On Error Resume Next

            Dim frm As Form
            Dim formColl As FormCollection
            Dim myEnum As IEnumerator

            'Dateimodulen freigeben
            '********************************

            formColl = Application.OpenForms
            ' A copy, since every Close takes the form out of the collection.
            myEnum = New ArrayList(formColl).GetEnumerator

            ' Each form that was open when the copy was taken is closed, including the about and
            ' options windows started from this menu.
            While myEnum.MoveNext
                frm = myEnum.Current
                frm.Close()
            End While
        End Sub



        ''' <summary>
        ''' start Modul21Online Help
        ''' </summary>
        Public Sub Mnu_eAOnlineHelp()
            ' The shared flag is True only for the duration of OpenHelp and is reset afterwards,
            ' so later module starts do not see it set by the help call.
            earegistered = True
            Call OpenHelp()
            earegistered = False
        End Sub

        ''' <summary>
        ''' show copyright
        ''' </summary>
        Public Sub MnuAbout()
            Dim modul As System.Windows.Forms.Form


            ' While SW.bAbout is set, no second about window is created.
            If (SW.bAbout) Then Exit Sub

            ' The window is shown modeless with TopMost, so it stays above the host window while
            ' the user keeps working in the host.
            modul = New about()
            modul.StartPosition = FormStartPosition.CenterParent

            modul.TopMost = True
            modul.Show()
        End Sub

        ''' <summary>
        ''' options for shaft calculation
        ''' </summary>
        Public Sub MnuOptions()
            Dim modul As System.Windows.Forms.Form

            ' As in MnuAbout, the SW.bOptions flag keeps a second options window from being
            ' opened.
            If (SW.bOptions) Then Exit Sub

            ' Shown modeless and on top, like the about window; the handler returns at once and
            ' does not wait for the form to close.
            modul = New frmOptions()
            modul.StartPosition = FormStartPosition.CenterParent
            modul.TopMost = True
            modul.Show()
        End Sub

        ''' <summary>
        ''' calculation compression spring
        ''' </summary>
        Public Sub MnuCompressionSpring()

            ' The calculations that need no CAD data pass only their module key to OpenModul, with
            ' an empty module name, empty data and index 0; the springs, feather key, interference
            ' fit, bolt, pin bolt, clamp connection and timing belt handlers all follow this
            ' pattern.
            Dim XMLPath As String = "compressionspring"
            Dim earegistriert As Boolean = False
            Dim modulename As String = ""
            Dim bdata As String = ""
            Dim index As Short = 0

            OpenModul(XMLPath, earegistriert, modulename, bdata, index)
        End Sub

        ''' <summary>
        ''' calculation extension spring
        ''' </summary>
        Public Sub MnuExtensionSpring()
            'XML-Data
            Dim XMLPath As String = "extensionspring"
            ' Same empty-data call as MnuCompressionSpring; only the key passed to OpenModul
            ' differs.
            Dim earegistriert As Boolean = False
            Dim modulename As String = ""
            Dim bdata As String = ""
            Dim index As Short = 0

            OpenModul(XMLPath, earegistriert, modulename, bdata, index)
        End Sub

        ''' <summary>
        ''' calculation feather key connection
        ''' </summary>
        Public Sub MnuFeatherKey()
            'XML-Data
            Dim XMLPath As String = "featherkey"
            ' No CAD data is fetched for this calculation, so bdata stays empty when it reaches
            ' OpenModul.
            Dim earegistriert As Boolean = False
            Dim modulename As String = ""
            Dim bdata As String = ""
            Dim index As Short = 0

            OpenModul(XMLPath, earegistriert, modulename, bdata, index)
        End Sub

        ''' <summary>
        ''' calculation fit tolerance
        ''' </summary>
        Public Sub MnuFitCalculcation()
            'XML-Data
            Dim XMLPath As String = "fitcalc"
            Dim earegistriert As Boolean = True
            Dim modulename As String = ""
            Dim bdata As String = ""
            Dim index As Short = 0

            ' OpenModul sets the shared earegistered flag back to False after this start. This
            ' module also passes earegistriert as True, as do hardness and boltdim.
            earegistered = True
            OpenModul(XMLPath, earegistriert, modulename, bdata, index)
        End Sub

        ''' <summary>
        ''' calculation hardness
        ''' </summary>
        Public Sub MnuHardnessConversion()

            'XML-Data
            Dim XMLPath As String = "hardness"
            ' Same pattern as MnuFitCalculcation: the argument is True and the shared flag is set
            ' True just before the call.
            Dim earegistriert As Boolean = True
            Dim modulename As String = ""
            Dim bdata As String = ""
            Dim index As Short = 0

            earegistered = True
            OpenModul(XMLPath, earegistriert, modulename, bdata, index)
        End Sub

        ''' <summary>
        ''' calculation interference fit
        ''' </summary>
        Public Sub MnuInterferenceFit()
            'XML-Data
            Dim XMLPath As String = "interferencfit"
            ' The key is passed unchanged to OpenModul, so it must be kept exactly as it is
            ' spelled here.
            Dim earegistriert As Boolean = False
            Dim modulename As String = ""
            Dim bdata As String = ""
            Dim index As Short = 0

            OpenModul(XMLPath, earegistriert, modulename, bdata, index)
        End Sub

        ''' <summary>
        ''' calculation involute splines
        ''' </summary>
        Public Sub MnuInvoluteSplines()


            Dim bdata As String
            ' The first name is the CAD data name given to loaddataCAD; it is reused below as
            ' modulename, while OpenModul receives the separate lower-case key set further down.
            Dim XMLPath As String = "Zahnwelle"
            Dim index As Short = 0
            Dim earegistriert As Boolean = False
            Dim AppendAsm As Boolean = False
            Dim modulename As String


            ' The data is fetched from the open model before the module starts; when loaddataCAD
            ' answers "BREAK", the handler returns and nothing is opened.
            bdata = SW.loaddataCAD(XMLPath, index, False, False)

            'Daten von CAD nicht abgeholt
            If bdata = "BREAK" Then
                Exit Sub
            End If

            ' XMLPath is reused: from here on it holds the module key for OpenModul instead of the
            ' CAD data name used above.
            XMLPath = "involutespline"
            earegistriert = False
            ' modulename repeats the CAD data name, so OpenModul receives both the module key and
            ' the name under which the data in bdata was fetched.
            modulename = "Zahnwelle"  'modulename = XML
            index = 0


            Call OpenModul(XMLPath, earegistriert, modulename, bdata, index)

        End Sub

        ''' <summary>
        ''' calculation straight bevelgear
        ''' </summary>
        Public Sub Mnu_BevelGearStraight()


            Dim bdata As String
            ' The straight and the spiral bevel gear handlers fetch the same "BevelGearPair" data;
            ' they differ only in the module key passed to OpenModul.
            Dim XMLPath As String = "BevelGearPair"
            Dim index As Short = 0
            Dim earegistriert As Boolean = False
            Dim AppendAsm As Boolean = False
            Dim modulename As String

            ' Returns "BREAK" when no data was taken over from the CAD model, in which case no
            ' module is opened.
            bdata = SW.loaddataCAD(XMLPath, index, False, False)

            'Daten von CAD nicht abgeholt
            If bdata = "BREAK" Then
                Exit Sub
            End If


            ' This key selects the straight variant; Mnu_BevelGearSpiral passes "bevelgearspiral"
            ' with otherwise identical arguments.
            XMLPath = "bevelgearstraight"
            earegistriert = False
            modulename = "BevelGearPair"  'modulename = XML
            index = 0

            Call OpenModul(XMLPath, earegistriert, modulename, bdata, index)

        End Sub

        ''' <summary>
        ''' calculation spiral bevelgear
        ''' </summary>
        Public Sub Mnu_BevelGearSpiral()


            Dim bdata As String
            Dim XMLPath As String = "BevelGearPair"
            Dim index As Short = 0
            Dim earegistriert As Boolean = False
            Dim AppendAsm As Boolean = False
            Dim modulename As String

            bdata = SW.loaddataCAD(XMLPath, index, False, False)

            'Daten von CAD nicht abgeholt
            If bdata = "BREAK" Then
                Exit Sub
            End If


            ' The only difference from Mnu_BevelGearStraight is this module key.
            XMLPath = "bevelgearspiral"
            earegistriert = False
            modulename = "BevelGearPair"  'modulename = XML
            index = 0

            Call OpenModul(XMLPath, earegistriert, modulename, bdata, index)
        End Sub

        ''' <summary>
        ''' calculation external gear
        ''' </summary>
        Public Sub MnuExternalGear()

            Dim bdata As String
            Dim XMLPath As String = "ExternalGear"
            Dim index As Short = 0
            Dim earegistriert As Boolean = False
            Dim AppendAsm As Boolean = False
            Dim modulename As String

            ' The external gear handler follows the same fetch-then-open order as the involute
            ' spline handler, with "ExternalGear" as the data and module name.
            bdata = SW.loaddataCAD(XMLPath, index, False, False)

            'Daten von CAD nicht abgeholt
            If bdata = "BREAK" Then
                Exit Sub
            End If

            XMLPath = "externalgear"
            earegistriert = False
            modulename = "ExternalGear"  'modulename = XML
            index = 0

            Call OpenModul(XMLPath, earegistriert, modulename, bdata, index)
        End Sub

        ''' <summary>
        ''' calculation internal gear
        ''' </summary>
        Public Sub MnuInternalGear()
            'XML-Data
            Dim XMLPath As String
            Dim EAregistriert As Boolean
            Dim modulename As String
            ' index and EAregistriert have no initializer, so they hold their defaults 0 and False
            ' when loaddataCAD is called, the same values the other gear handlers set explicitly.
            Dim index As Short
            Dim bdata As String
            Dim AppendAsm As Boolean = False

            ' The data name is given as a literal here instead of through XMLPath, but it is the
            ' same name that is later passed as modulename.
            bdata = SW.loaddataCAD("InternalGear", index, False, False)

            'Daten von CAD nicht abgeholt
            If bdata = "BREAK" Then
                Exit Sub
            End If

            XMLPath = "internalgear"
            EAregistriert = False
            modulename = "InternalGear"  'modulename = XML
            index = 0

            Call OpenModul(XMLPath, EAregistriert, modulename, bdata, index)
        End Sub

        ''' <summary>
        ''' calculation gear rack
        ''' </summary>
        Public Sub MnuGearRack()


            Dim bdata As String
            Dim XMLPath As String = "GearRack"
            Dim index As Short = 0
            Dim earegistriert As Boolean = False
            Dim AppendAsm As Boolean = False
            Dim modulename As String


            ' Same pattern as MnuExternalGear: a "BREAK" answer stops the handler before
            ' OpenModul.
            bdata = SW.loaddataCAD(XMLPath, index, False, False)

            'Daten von CAD nicht abgeholt
            If bdata = "BREAK" Then
                Exit Sub
            End If

            XMLPath = "gearrack"
            earegistriert = False
            modulename = "GearRack"  'modulename = XML
            index = 0

            Call OpenModul(XMLPath, earegistriert, modulename, bdata, index)

        End Sub

        ''' <summary>
        ''' calculation bolt dimensions
        ''' </summary>
        Public Sub MnuBoltDim()
            'XML-Data
            Dim XMLPath As String = "boltdim"
            ' Like the fit and hardness handlers, this calculation passes earegistriert as True
            ' and sets the shared flag just before the call.
            Dim earegistriert As Boolean = True
            Dim modulename As String = ""
            Dim bdata As String = ""
            Dim index As Short = 0


            earegistered = True
            OpenModul(XMLPath, earegistriert, modulename, bdata, index)
        End Sub

        ''' <summary>
        ''' calculation bolt
        ''' </summary>
        Public Sub Mnubolt()
            'XML-Data
            Dim XMLPath As String = "bolt"
            ' Bolt, pin bolt, clamp connection and timing belt all use the empty-data call with
            ' earegistriert False.
            Dim earegistriert As Boolean = False
            Dim modulename As String = ""
            Dim bdata As String = ""
            Dim index As Short = 0


            OpenModul(XMLPath, earegistriert, modulename, bdata, index)
        End Sub

        ''' <summary>
        ''' calculation pinbolt
        ''' </summary>
        Public Sub MnuPinbolt()
            'XML-Data
            Dim XMLPath As String = "pinbolt"
            Dim earegistriert As Boolean = False
            Dim modulename As String = ""
            Dim bdata As String = ""
            Dim index As Short = 0


            OpenModul(XMLPath, earegistriert, modulename, bdata, index)
        End Sub

        ''' <summary>
        ''' calculation clampconnection
        ''' </summary>
        Public Sub MnuClampConnection()
            'XML-Data
            Dim XMLPath As String = "clampconnection"
            Dim earegistriert As Boolean = False
            Dim modulename As String = ""
            Dim bdata As String = ""
            Dim index As Short = 0


            OpenModul(XMLPath, earegistriert, modulename, bdata, index)
        End Sub

        ''' <summary>
        ''' calculation timingbelt
        ''' </summary>
        Public Sub MnuTimingbelt()
            'XML-Data
            Dim XMLPath As String = "timingbelt"
            Dim earegistriert As Boolean = False
            Dim modulename As String = ""
            Dim bdata As String = ""
            Dim index As Short = 0


            OpenModul(XMLPath, earegistriert, modulename, bdata, index)
        End Sub

#Region "Menupush Part"
        '***************************************************
        '               Menu - Part
        '***************************************************
        ''' <summary>
        ''' create a simpel Part general (Shaft = specific)
        ''' </summary>
        Public Sub MnuPartShaft()
            ' Every part handler follows this order: fileError is reset, checksum checks the named
            ' file, a new data object is created, PartDataFile reads the data and an SW routine
            ' builds the geometry.
            Dim datei As String

            datei = "Shaft"

            ' fileError is reset before checksum, because the license message below is shown only
            ' when checksum fails and fileError has stayed False.
            fileError = False


            ' A False result from checksum ends the handler; when checksum itself set fileError to
            ' True, no message is shown here.
            If (checksum(datei)) Then
                ' shaft is replaced by a new ClShaft on every run, before PartDataFile and
                ' SW.swshaft use it.
                shaft = New ClShaft
                ' "---" is passed where the output handlers pass CAD data from loaddataCAD; when
                ' PartDataFile returns False, readErrorText is shown instead of building.
                If PartDataFile("Shaft", 0, "---") Then
                    SW.swshaft()
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If

            Else
                If (fileError = False) Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
                Exit Sub
            End If
        End Sub

        ''' <summary>
        ''' create a simpel Part general (ExternalGear)
        ''' </summary>
        Public Sub MnuPartExternalGear()
            Dim datei As String

            ' Same sequence as MnuPartShaft, but with a new ClGear assigned to gear and SW.swgear
            ' doing the build.
            datei = "ExternalGear"


            fileError = False


            If (checksum(datei)) Then
                gear = New ClGear
                ' Index 0 is passed here; MnuPartInternalGear passes 1 for its own file, and both
                ' build through SW.swgear.
                If PartDataFile("ExternalGear", 0, "---") Then
                    SW.swgear()
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If (fileError = False) Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
                Exit Sub
            End If
        End Sub

        Public Sub MnuPartInternalGear()
            Dim datei As String

            datei = "InternalGear"


            fileError = False

            If (checksum(datei)) Then
                gear = New ClGear
                ' The only differences from MnuPartExternalGear are the file name and the index 1
                ' given to PartDataFile.
                If PartDataFile("InternalGear", 1, "---") Then
                    SW.swgear()
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If
            Else
                If (fileError = False) Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
                Exit Sub
            End If
        End Sub


        Public Sub MnuPartGearRack1()
            Dim datei As String

            ' MnuPartGearRack1 and MnuPartGearRack2 check and read the same "GearRack" file; they
            ' differ in the index given to PartDataFile and in the SW routine that builds the
            ' part.
            datei = "GearRack"


            fileError = False

            If (checksum(datei)) Then
                gear = New ClGear
                ' With index 0 the part is built by SW.swgear, while MnuPartGearRack2 passes index
                ' 1 and calls SW.swGearRack.
                If PartDataFile("GearRack", 0, "---") Then
                    SW.swgear()
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If

            Else
                If (fileError = False) Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
                Exit Sub
            End If
        End Sub

        Public Sub MnuPartGearRack2()
            Dim datei As String

            datei = "GearRack"


            fileError = False

            If (checksum(datei)) Then
                gear = New ClGear
                If PartDataFile("GearRack", 1, "---") Then
                    ' This is the only handler in this class that builds through SW.swGearRack.
                    SW.swGearRack()
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If

            Else
                If (fileError = False) Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
                Exit Sub
            End If
        End Sub

        ''' <summary>
        ''' create a simpel Part general (Gear = specific)
        ''' </summary>
        Public Sub MnuPartSpurgear1()
            ' The file to check and read depends on GetCalcType; for "GearPair" the checksum name
            ' is "Gear", while PartDataFile still receives "GearPair".
            Dim datei As String

            fileError = False


            ' Each branch differs only in the checked file and the data name, e.g. for
            ' "GearTrain3" both are "GearTrain3" and index 0 is read before SW.swgear runs.
            If GetCalcType.Equals("GearPair") Then

                datei = "Gear"

                If (checksum(datei)) Then
                    gear = New ClGear
                    If PartDataFile("GearPair", 0, "---") Then
                        SW.swgear()
                    Else
                        MsgBox(readErrorText, , msgboxHeadline)
                    End If

                Else
                    If (fileError = False) Then
                        MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                    End If
                    Exit Sub
                End If

            ElseIf GetCalcType.Equals("PlanetaryGearTrain") Then
                datei = "PlanetaryGearTrain"

                If (checksum(datei)) Then
                    gear = New ClGear
                    If PartDataFile("PlanetaryGearTrain", 0, "---") Then
                        SW.swgear()
                    Else
                        MsgBox(readErrorText, , msgboxHeadline)
                    End If

                Else
                    If (fileError = False) Then
                        MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                    End If
                    Exit Sub
                End If

            ElseIf GetCalcType.Equals("GearTrain3") Then

                datei = "GearTrain3"

                If (checksum(datei)) Then
                    gear = New ClGear
                    If PartDataFile("GearTrain3", 0, "---") Then
                        SW.swgear()
                    Else
                        MsgBox(readErrorText, , msgboxHeadline)
                    End If

                Else
                    If (fileError = False) Then
                        MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                    End If
                    Exit Sub
                End If

            ElseIf GetCalcType.Equals("GearTrain4") Then

                datei = "GearTrain4"

                If (checksum(datei)) Then
                    gear = New ClGear
                    If PartDataFile("GearTrain4", 0, "---") Then
                        SW.swgear()
                    Else
                        MsgBox(readErrorText, , msgboxHeadline)
                    End If

                Else
                    If (fileError = False) Then
                        MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                    End If
                    Exit Sub
                End If
            Else
                ' Any calculation type other than the four tested above shows readErrorText, and
                ' nothing is built.
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        End Sub

        ''' <summary>
        ''' create a simpel Part general (STeering gear)
        ''' </summary>
        Public Sub MnuPartSpurgear2()
            ' Same branches as MnuPartSpurgear1, with index 1 instead of 0 in each PartDataFile
            ' call.
            Dim datei As String

            fileError = False


            ' For "GearPair" the checked file is again "Gear" while the data name stays
            ' "GearPair", as in MnuPartSpurgear1.
            If GetCalcType.Equals("GearPair") Then

                datei = "Gear"

                If (checksum(datei)) Then
                    gear = New ClGear
                    If PartDataFile("GearPair", 1, "---") Then
                        SW.swgear()
                    Else
                        MsgBox(readErrorText, , msgboxHeadline)
                    End If

                Else
                    If (fileError = False) Then
                        MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                    End If
                    Exit Sub
                End If

            ElseIf GetCalcType.Equals("PlanetaryGearTrain") Then
                datei = "PlanetaryGearTrain"

                If (checksum(datei)) Then
                    gear = New ClGear
                    If PartDataFile("PlanetaryGearTrain", 1, "---") Then
                        SW.swgear()
                    Else
                        MsgBox(readErrorText, , msgboxHeadline)
                    End If

                Else
                    If (fileError = False) Then
                        MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                    End If
                    Exit Sub
                End If

            ElseIf GetCalcType.Equals("GearTrain3") Then

                datei = "GearTrain3"

                If (checksum(datei)) Then
                    gear = New ClGear
                    If PartDataFile("GearTrain3", 1, "---") Then
                        SW.swgear()
                    Else
                        MsgBox(readErrorText, , msgboxHeadline)
                    End If

                Else
                    If (fileError = False) Then
                        MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                    End If
                    Exit Sub
                End If

            ElseIf GetCalcType.Equals("GearTrain4") Then

                datei = "GearTrain4"

                If (checksum(datei)) Then
                    gear = New ClGear
                    If PartDataFile("GearTrain4", 1, "---") Then
                        SW.swgear()
                    Else
                        MsgBox(readErrorText, , msgboxHeadline)
                    End If

                Else
                    If (fileError = False) Then
                        MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                    End If
                    Exit Sub
                End If
            Else
                ' As in MnuPartSpurgear1, an unmatched calculation type shows readErrorText.
                MsgBox(readErrorText, , msgboxHeadline)
            End If
        End Sub

        Public Sub MnuPartSpurgear3()
            ' Only the three calculation types with at least three gears are handled, each reading
            ' index 2; "GearPair" is not among them.
            Dim datei As String

            fileError = False

            If GetCalcType.Equals("PlanetaryGearTrain") Then

                datei = "PlanetaryGearTrain"


                If (checksum(datei)) Then
                    gear = New ClGear
                    If PartDataFile("PlanetaryGearTrain", 2, "---") Then
                        SW.swgear()
                    Else
                        MsgBox(readErrorText, , msgboxHeadline)
                    End If
                Else
                    If (fileError = False) Then
                        MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                    End If
                    Exit Sub
                End If

            ElseIf GetCalcType.Equals("GearTrain3") Then

                datei = "GearTrain3"

                If (checksum(datei)) Then
                    gear = New ClGear
                    If PartDataFile("GearTrain3", 2, "---") Then
                        SW.swgear()
                    Else
                        MsgBox(readErrorText, , msgboxHeadline)
                    End If

                Else
                    If (fileError = False) Then
                        MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                    End If
                    Exit Sub
                End If

            ElseIf GetCalcType.Equals("GearTrain4") Then

                datei = "GearTrain4"

                If (checksum(datei)) Then
                    gear = New ClGear
                    If PartDataFile("GearTrain4", 2, "---") Then
                        SW.swgear()
                    Else
                        MsgBox(readErrorText, , msgboxHeadline)
                    End If

                Else
                    If (fileError = False) Then
                        MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                    End If
                    Exit Sub
                End If
            Else
                ' When none of the three types matches, the license message is shown here, unless
                ' fileError is set.
                If (fileError = False) Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
                Exit Sub
            End If
        End Sub

        Public Sub MnuPartSpurgear4()
            ' GetCalcType is not consulted here: only "GearTrain4" is checked and read, with index
            ' 3, since only that type is tested for a fourth gear anywhere in this class.
            Dim datei As String

            fileError = False

            datei = "GearTrain4"

            If (checksum(datei)) Then
                gear = New ClGear
                If PartDataFile("GearTrain4", 3, "---") Then
                    SW.swgear()
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If

            Else
                If (fileError = False) Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
                Exit Sub
            End If

        End Sub
        ''' <summary>
        ''' create a simpel Part general (BevelGear = specific)
        ''' </summary>
        Public Sub MnuPartBevelgear1()
            ' Bevel gear parts use a new ClBevelgear and build through SW.swbevelgear;
            ' MnuPartBevelgear1 passes index 0 and MnuPartBevelgear2 index 1 on the same
            ' "BevelGearPair" file.
            Dim datei As String

            datei = "BevelGearPair"

            fileError = False


            If (checksum(datei)) Then
                bevelgear = New ClBevelgear
                If PartDataFile("BevelGearPair", 0, "---") Then
                    SW.swbevelgear()
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If

            Else
                If (fileError = False) Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
                Exit Sub
            End If
        End Sub

        Public Sub MnuPartBevelgear2()
            Dim datei As String

            ' Identical to MnuPartBevelgear1 except for index 1 in the PartDataFile call.
            datei = "BevelGearPair"

            fileError = False


            If (checksum(datei)) Then
                bevelgear = New ClBevelgear
                If PartDataFile("BevelGearPair", 1, "---") Then
                    SW.swbevelgear()
                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                End If

            Else
                If (fileError = False) Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
                Exit Sub
            End If
        End Sub
#End Region

#Region "Menu Produt Dateiausgabe"

        '***************************************************
        '     Menu - produce File - Gear
        '***************************************************

        Public Sub mnuprodatExternalGear()
            ' Unlike the part handlers, this one reads the model data first and passes it to
            ' PartDataFile instead of "---", then writes product properties instead of building
            ' geometry.
            Dim datei As String

            Dim bdata As String
            Dim XMLPath As String
            Dim index As Short
            Dim earegistriert As Boolean
            Dim AppendAsm As Boolean

            datei = "ExternalGear"

            ' Reset before checksum for the same reason as in the part handlers: a failed check
            ' stays silent once fileError has been set.
            fileError = False


            If (checksum(datei)) Then
                gear = New ClGear
                ' loaddataCAD is called here with True as its last argument, where the calculation
                ' handlers pass False, and its result goes straight into PartDataFile below.
                bdata = loaddataCAD("ExternalGear", 0, False, True)

                ' The data from loaddataCAD takes the place of the "---" placeholder that the part
                ' handlers pass.
                If PartDataFile("ExternalGear", 0, bdata) Then

                    ' SetProdProperty runs only after PartDataFile has succeeded; a failed read
                    ' shows readErrorText and returns before it.
                    SetProdProperty(3)

                Else
                    MsgBox(readErrorText, , msgboxHeadline)
                    Exit Sub
                End If

            Else
                If (fileError = False) Then
                    MsgBox(lang.getText("txt_lizenz_ungueltig") & vbNewLine & lang.getText("txt_lizenz_support"), , msgboxHeadline)
                End If
                Exit Sub
            End If

        End Sub


#End Region

    End Class

End Namespace
