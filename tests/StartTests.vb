Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32
Imports SWSKAddin
Imports Xunit

Public Class StartTests

    ''' <summary>
    ''' The first key is the machine-wide registration of the add-in. The second, under the current
    ''' user, makes it load at startup. Unregistering must remove both.
    ''' </summary>
    Private Const AddinKey As String = "SOFTWARE\SolidWorks\Addins\{b99b48c7-f8ff-400e-b874-ac0c5c83df8a}"
    Private Const StartupKey As String = "Software\SolidWorks\AddInsStartup\{b99b48c7-f8ff-400e-b874-ac0c5c83df8a}"

    ''' <summary>
    ''' The menu handlers that must check a licence. They are called by name with CallByName, so
    ''' each entry must match a public method of the add-in exactly.
    ''' </summary>
    Private Shared ReadOnly licensedItems() As String = {
        "MnuPartShaft", "MnuPartExternalGear", "MnuPartInternalGear", "MnuPartGearRack1", "MnuPartGearRack2",
        "MnuPartSpurgear1", "MnuPartSpurgear2", "MnuPartSpurgear3", "MnuPartSpurgear4", "MnuPartBevelgear1",
        "MnuPartBevelgear2", "mnuZahnwelle1", "mnuZahnwelle2", "mnuKerb1", "mnuKerb2", "mnuProfil1", "mnuProfil2",
        "mnuprodatExternalGear", "mnuprodatInternalGear", "mnuprodatRad1", "mnuprodatRad2", "mnuprodatRad3",
        "mnuprodatRad4", "mnuprodatGearRackPinion", "mnuprodatGearRack", "mnuprodatKegelrad1", "mnuprodatKegelrad2",
        "mnuprodatZahnwelle1", "mnuprodatZahnwelle2"}

    <Fact>
    Public Sub RegisterWritesBothKeysAndUnregisterRemovesThem()
        Dim addinType As Type = GetType(Global.SWSKAddin.SWSKAddin.SWSKAddin)
        Global.SWSKAddin.SWSKAddin.SWSKAddin.RegisterFunction(addinType)
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(AddinKey)
            Assert.Equal("eAssistant", key.GetValue("Title"))
            Assert.Equal("eAssistant CAD-PlugIn - SolidWorks", key.GetValue("Description"))
        End Using
        Assert.NotNull(Registry.CurrentUser.OpenSubKey(StartupKey))

        Global.SWSKAddin.SWSKAddin.SWSKAddin.UnregisterFunction(addinType)
        Assert.Null(Registry.LocalMachine.OpenSubKey(AddinKey))
        Assert.Null(Registry.CurrentUser.OpenSubKey(StartupKey))
    End Sub

    <Fact>
    Public Sub ConnectAddsTheMenuAndDisconnectRemovesIt()
        Dim addin = TestHost.Start()
        Dim menus As String = App.MenuListing()
        Assert.Contains("SWSK-Addin", menus)
        For Each item As String In {"MnuShaft", "MnuPartShaft", "mnuprodatRad1", "mnuprodatKegelradAnsicht2", "MnuUserdata", "Ende"}
            Assert.Contains(item, menus)
        Next
        ' The items that read a drawing view are disabled (state 0) outside drawings.
        Assert.Contains("callback=mnuprodatRadAnsicht1 state=0", menus.Substring(0, menus.IndexOf("menu drawing")))
        Assert.DoesNotContain("state=0", menus.Substring(menus.IndexOf("menu drawing")))
        Assert.Equal("eAssistant", Allgemeines.msgboxHeadline)
        Assert.Equal(26, SW.sldwversion)

        ' Disconnecting must remove the whole menu, not just its items.
        addin.DisconnectFromSW()
        Assert.DoesNotContain("SWSK-Addin", App.MenuListing())
    End Sub

    <Fact>
    Public Sub LanguageSwitchSetsTheMenuStateAndTheMessages()
        Dim addin = TestHost.Start()
        Dim calcDoc As New XmlDocument()

        addin.SetLanguageE()
        ' After a switch the chosen language's item reports 3 and the other 1. Switching back
        ' swaps the values, and the licence refusal then appears in that language.
        Assert.Equal(3, addin.LangEnglishUpdate())
        Assert.Equal(1, addin.LangGermanUpdate())
        addin.MnuPartShaft()
        Assert.Contains("There is no valid licence for this module.", Dialogs.Last())

        addin.SetLanguageD()
        Assert.Equal(1, addin.LangEnglishUpdate())
        Assert.Equal(3, addin.LangGermanUpdate())
        addin.MnuPartShaft()
        Assert.Contains("Für dieses Modul liegt keine gültige Lizenz vor.", Dialogs.Last())
    End Sub

    <Fact>
    Public Sub EndeClosesTheAddinsWindows()
        Dim addin = TestHost.Start()
        addin.MnuAbout()
        addin.MnuOptions()
        addin.MnuUserdata()
        ' The About, Options and user-data windows are each left open, giving three forms before
        ' Ende.
        Assert.Equal(3, Application.OpenForms.Count)

        addin.Ende()
        ' DoEvents processes the queued close messages, so the count reflects forms that are
        ' really closed.
        Application.DoEvents()
        Assert.Equal(0, Application.OpenForms.Count)
    End Sub

    <Fact>
    Public Sub EveryLicensedItemRefusesWithoutALicence()
        Dim addin = TestHost.Start()
        ' Two types, as the gear items branch on the type and each branch has its own check.
        For Each typ As String In {"GearTrain3", "PlanetaryGearTrain"}
            ' The gear items branch on the calculation type in the result file, and each branch
            ' has its own licence check. Both types are therefore written before the items are
            ' called.
            File.WriteAllText(Allgemeines.calcfile, "<Calculation type=""" & typ & """/>")
            For Each item As String In licensedItems
                Dialogs.Clear()
                CallByName(addin, item, CallType.Method)
                ' Single requires exactly one dialog per item, and that dialog must hold both the
                ' refusal and the support sentence.
                Assert.Contains("Für dieses Modul liegt keine gültige Lizenz vor.", Dialogs.Single())
                Assert.Contains("Bitte wenden Sie sich an den Support.", Dialogs.Single())
            Next
        Next
        ' Refused items build nothing, so no document may be open afterwards.
        Assert.Null(App.ActiveDoc)
    End Sub

    <Fact>
    Public Sub AWrongChecksumRefusesAndAnUnreadableFileShowsItsError()
        Dim addin = TestHost.Start()
        Directory.CreateDirectory(Allgemeines.licenceFolder)
        ' A licence file for the module whose checksum does not match must be refused like a
        ' missing licence.
        File.WriteAllText(Path.Combine(Allgemeines.licenceFolder, "Shaft.lic"), "module=Shaft" & vbLf & "checksum=" & Convert.ToBase64String(New Byte(255) {}))
        addin.MnuPartShaft()
        Assert.Contains("keine gültige Lizenz", Dialogs.Single())

        Dialogs.Clear()
        ' A directory under the licence file's name cannot be read as a file. The item then shows
        ' the read-error dialog and sets fileError instead of the refusal.
        Directory.CreateDirectory(Path.Combine(Allgemeines.licenceFolder, "ExternalGear.lic"))
        addin.MnuPartExternalGear()
        Assert.Contains("Die Lizenzdatei kann nicht gelesen werden:", Dialogs.Single())
        Assert.True(Allgemeines.fileError)
        Assert.Null(App.ActiveDoc)
    End Sub

    <Fact>
    Public Sub LoadXMLAndGetCalcTypeReadOnlyAResultOfTheirType()
        TestHost.Start()
        ' Without a result file written by this test, the type is empty and loading for any type
        ' gives Nothing.
        Assert.Equal("", XML.GetCalcType())
        Assert.Null(XML.LoadXML(Allgemeines.calcfile, "Shaft"))

        File.WriteAllText(Allgemeines.calcfile, "<Calculation type=""GearPair""><Geometrie beta=""12.5""/></Calculation>")
        Assert.Equal("GearPair", XML.GetCalcType())
        ' LoadXML returns a document only when the requested type equals the file's type
        ' attribute.
        Assert.Null(XML.LoadXML(Allgemeines.calcfile, "Shaft"))
        Dim doc As XmlDocument = XML.LoadXML(Allgemeines.calcfile, "GearPair")
        Dim geometrie As XmlNode = doc.GetElementsByTagName("Geometrie")(0)

        Dim culture As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' Under de-DE the comma is the decimal sign, so reading 12.5 here shows that the value is
        ' parsed with invariant rules. Finally restores the culture for later tests.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Assert.Equal(12.5, XML.getAttrValuedbl(geometrie, "beta"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' A missing attribute reads as 0.0 as a number and "" as text, not as an error.
        Assert.Equal(0.0, XML.getAttrValuedbl(geometrie, "alpha"))
        Assert.Equal("", XML.getAttrValue(geometrie, "alpha"))
    End Sub

End Class
