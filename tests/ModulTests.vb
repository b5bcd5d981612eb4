' The calculation-module items: OpenModul starts the calculation service stand-in
' (stubs/CalcService) with the module key; data stored on the part reaches the result file.
Imports System.IO
Imports System.Xml
Imports SWSKAddin
Imports Xunit

Public Class ModulTests

    ''' <summary>The 26 menu items with their module keys; True marks the free modules (no account).</summary>
    Private Shared ReadOnly moduls() As Tuple(Of String, String, Boolean) = {
        Tuple.Create("MnuCompressionSpring", "compressionspring", False), Tuple.Create("MnuExtensionSpring", "extensionspring", False),
        Tuple.Create("MnuFeatherKey", "featherkey", False), Tuple.Create("MnuFitCalculcation", "fitcalc", True),
        Tuple.Create("MnuHardnessConversion", "hardness", True), Tuple.Create("MnuInterferenceFit", "interferencfit", False),
        Tuple.Create("MnuInvoluteSplines", "involutespline", False), Tuple.Create("Mnu_BevelGearStraight", "bevelgearstraight", False),
        Tuple.Create("Mnu_BevelGearSpiral", "bevelgearspiral", False), Tuple.Create("MnuExternalGear", "externalgear", False),
        Tuple.Create("MnuInternalGear", "internalgear", False), Tuple.Create("MnuGearRack", "gearrack", False),
        Tuple.Create("MnuBoltDim", "boltdim", True), Tuple.Create("Mnubolt", "bolt", False),
        Tuple.Create("MnuPinbolt", "pinbolt", False), Tuple.Create("MnuClampConnection", "clampconnection", False),
        Tuple.Create("MnuTimingbelt", "timingbelt", False), Tuple.Create("MnuRollerBearings", "rollerbearing", False),
        Tuple.Create("MnuSerratedShaft", "seratedshaft", False), Tuple.Create("MnuShaft", "shaft", False),
        Tuple.Create("MnuShaftDimension", "shaftdim", True), Tuple.Create("MnuSplinedShaft", "splinedshaft", False),
        Tuple.Create("MnuSpurGearPair", "spurgearpair", False), Tuple.Create("MnuPlanetaryGearTrain", "planatarygeartrain", False),
        Tuple.Create("MnuGearTrain3", "geartrain3", False), Tuple.Create("MnuGearTrain4", "geartrain4", False)}

    ''' <summary>Waits for the service started last and returns its command line.</summary>
    Private Shared Function service(ByVal addin As Global.SWSKAddin.SWSKAddin.SWSKAddin) As String
        ' A Nothing modulProcess means that no service was started at all.
        Assert.NotNull(addin.modulProcess)
        ' Waits up to 30 s for the service to exit with code 0, then returns the arguments it was
        ' started with.
        Assert.True(addin.modulProcess.WaitForExit(30000))
        Assert.Equal(0, addin.modulProcess.ExitCode)
        Return addin.modulProcess.StartInfo.Arguments
    End Function

    ''' <summary>A shaft part (Part1) built behind the licence, carrying one stored Shaft calculation.</summary>
    Private Shared Function shaftPart() As SldWorks.ModelDoc2
        File.Copy(TestHost.Data("shaft_stepped.xml"), Allgemeines.calcfile)
        Allgemeines.shaft = New ClShaft
        ' The sample serves as the result file that PartDataFile reads; swshaft then builds the
        ' part that stores the calculation.
        Assert.True(Global.SWSKAddin.data.PartDataFile("Shaft", 0, "---"))
        SW.swshaft()
        ' The result file is removed afterwards, so later checks see only what a menu item writes.
        File.Delete(Allgemeines.calcfile)
        Return App.GetOpenDocumentByName("Part1")
    End Function

    <Fact>
    Public Sub EachItemStartsItsModuleWithTheAccountUnlessFree()
        Dim addin = TestHost.Start()
        Userdata.userName = "tester"
        Userdata.password = "pw"
        For Each m In moduls
            ' CallByName invokes the menu method by its name at run time.
            CallByName(addin, m.Item1, CallType.Method)
            Dim args As String = service(addin)
            Console.WriteLine(m.Item1 & ": " & args)
            ' Every command line begins with the quoted module key and the language.
            Assert.StartsWith("""" & m.Item2 & """ -lang ""german""", args)
            Assert.Contains(" -calcfile """ & Allgemeines.calcfile & """", args)
            ' No part with stored data is open, so no data is passed.
            Assert.DoesNotContain("-data", args)
            ' The account suffix appears exactly for the modules not marked free.
            Assert.Equal(Not m.Item3, args.EndsWith(" -user ""tester"""))
        Next
        ' Starting modules leaves earegistered False.
        Assert.False(Allgemeines.earegistered)
    End Sub

    <Fact>
    Public Sub YesHandsTheStoredCalculationToTheModule()
        Dim addin = TestHost.Start()
        shaftPart()
        ' Yes answers the question whether to open the part's stored calculation.
        TestHost.Answer("Yes")
        addin.MnuShaft()
        Dim args As String = service(addin)
        Console.WriteLine(args)
        ' The stored calculation is passed with its name and index 0 and written to the result
        ' file, which is read back below.
        Assert.Contains(" -data """, args)
        Assert.Contains(" -name ""Shaft"" -index 0 ", args)
        Assert.Equal("Shaft", XML.GetCalcType())
        Dim result As New XmlDocument()
        result.Load(Allgemeines.calcfile)
        Assert.Equal("stepped shaft", result.SelectSingleNode("/Calculation/Shaft/@name").Value)
        Assert.Equal(4, result.SelectNodes("//Segment").Count)
    End Sub

    <Fact>
    Public Sub NoHandsNoData()
        Dim addin = TestHost.Start()
        shaftPart()
        TestHost.Answer("No")
        addin.MnuShaft()
        Dim args As String = service(addin)
        Assert.DoesNotContain("-data", args)
        Assert.Contains(" -name ""Shaft"" ", args)
        ' After No, no result file is written, and GetCalcType then gives "".
        Assert.False(File.Exists(Allgemeines.calcfile))
        Assert.Equal("", XML.GetCalcType())
    End Sub

    <Fact>
    Public Sub TwoStoredCalculationsWithNothingSelectedStartNothing()
        Dim addin = TestHost.Start()
        Dim part = shaftPart()
        Dim second As New XmlDocument()
        second.LoadXml("<Calculation type=""Shaft""><Shaft name=""second""/></Calculation>")
        Assert.True(part.Extension.SelectByID2("Top Plane", "PLANE", 0, 0, 0, False, 0, Nothing, 0))
        Dim plane As Object = part.SelectionManager.GetSelectedObject6(1, -1)
        ' Storing a second calculation on Top Plane gives the part two Shaft calculations.
        SW.savedatatoCAD(part, plane, second)
        ' Clearing the selection leaves nothing to pick one of the two.
        part.ClearSelection2(True)

        ' Asked whether to open the part's calculation: Yes, then the message that there are several.
        TestHost.Answer("Yes", "OK")
        addin.MnuShaft()
        ' No service is started, and the last dialog is the message about several calculations.
        Assert.Null(addin.modulProcess)
        Assert.Contains(lang.getText("msg_multishaftcalc"), TestHost.Dialogs.Last())
    End Sub

    <Fact>
    Public Sub OnlineHelpStartsTheHelpWithoutAccount()
        Dim addin = TestHost.Start()
        Userdata.userName = "tester"
        addin.Mnu_eAOnlineHelp()
        ' Help gets only its key and the language; no user is added even though a name is set.
        Assert.Equal("""help"" -lang ""german""", service(addin))
        Assert.False(Allgemeines.earegistered)
    End Sub

    <Fact>
    Public Sub MissingServiceProgramShowsAnError()
        Dim addin = TestHost.Start()
        Dim program As String = Allgemeines.calcService
        ' Points the service path at a file that does not exist; the Finally block restores it for
        ' later tests.
        Allgemeines.calcService = Path.Combine(Path.GetTempPath(), "no-such-service.exe")
        Try
            addin.MnuTimingbelt()
        Finally
            Allgemeines.calcService = program
        End Try
        ' The failed start leaves modulProcess Nothing and shows the translated error.
        Assert.Null(addin.modulProcess)
        Assert.Contains(lang.getText("err_calcservice"), TestHost.Dialogs.Last())
    End Sub

End Class
