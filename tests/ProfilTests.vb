Imports System.IO
Imports System.Xml
Imports SWSKAddin
Imports Xunit

''' <summary>
''' Serrated and splined joints (issue 8): the data read as mnuKerb1/2 and mnuProfil1/2 read them
''' after their licence check, then SW.swprofil / SW.swprofil2; the result read from the Dump.
''' </summary>
Public Class ProfilTests

    ''' <summary>Reads the joint file as the menu does and builds member nr; the new part, Nothing when the read fails.</summary>
    Private Shared Function baueTeil(ByVal name As String, ByVal typ As Short, ByVal nr As Integer) As SldWorks.ModelDoc2
        File.Copy(TestHost.Data(name), Allgemeines.calcfile, True)
        Allgemeines.profil = New ClProfil
        If Not Global.SWSKAddin.data.PartDataFile("HSJoint", typ, "---") Then Return Nothing
        If typ = 1 Then SW.swprofil(1, nr) Else SW.swprofil2(2, nr)
        Return App.ActiveDoc
    End Function

    ''' <summary>
    ''' Checks a built member: blank on its circles, a gap of lines closed by a root arc on df, a
    ''' pattern of count instances about an axis, the calculation stored on the cut.
    ''' </summary>
    Private Shared Sub pruefeTeil(ByVal part As SldWorks.ModelDoc2, ByVal kreise As String, ByVal linien As Integer, ByVal rFuss As Double, ByVal anzahl As Integer, ByVal typ As Integer)
        Dim dump As String = part.Dump()
        Console.WriteLine(dump)
        Assert.Equal(kreise, String.Join(" ", Text.RegularExpressions.Regex.Matches(ShaftTests.block(dump, "Sketch1"), "circle c=\(0,0,0\) r=([0-9.]+)").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value)))
        Assert.Contains("in=Extrude1", ShaftTests.block(dump, "Sketch1"))
        Dim luecke As String = ShaftTests.block(dump, "Sketch2")
        Assert.Contains("in=Cut-Extrude1", luecke)
        Assert.Equal(linien, Text.RegularExpressions.Regex.Matches(luecke, "\n  line ").Count)
        Assert.Matches("\n  arc c=\(0,0,0\) [^\n]* r=" & rFuss.ToString(Globalization.CultureInfo.InvariantCulture) & " dir=1", luecke)
        Assert.Contains("attribute GALBEDOR_eAssistant1 def=GWJeA GALBEDOR_eACalculation_Data=<?xml version=""1.0"" encoding=""utf-8""?><Calculation type=""HSJoint"" typ=""" & typ & """", ShaftTests.block(dump, "Cut-Extrude1"))
        Assert.Matches("feature CirPattern1 \[CirPattern\] seeds=Cut-Extrude1 axis=Axis1 count=" & anzahl & " ", dump)
    End Sub

    ''' <summary>A flank of the gap passes the point of the reference circle d at half the chord e (mm) from the y axis.</summary>
    Private Shared Sub pruefeFlankeAufD(ByVal part As SldWorks.ModelDoc2, ByVal d As Double, ByVal e As Double)
        Dim px As Double = e / 2000, py As Double = Math.Sqrt((d / 2) ^ 2 - (e / 2) ^ 2) / 1000
        Dim abstand As New List(Of Double)
        For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(ShaftTests.block(part.Dump(), "Sketch2"), "line \(([-0-9.]+),([-0-9.]+),0\)[^-(]*-\(([-0-9.]+),([-0-9.]+),0\)")
            Dim v = Enumerable.Range(1, 4).Select(Function(i) Double.Parse(m.Groups(i).Value, Globalization.CultureInfo.InvariantCulture)).ToArray()
            abstand.Add(Math.Abs((v(2) - v(0)) * (py - v(1)) - (v(3) - v(1)) * (px - v(0))) / Math.Sqrt((v(2) - v(0)) ^ 2 + (v(3) - v(1)) ^ 2))
        Next
        Assert.InRange(abstand.Min(), 0, 0.000002)
    End Sub

    <Fact>
    Public Sub SerratedShaftAndHubOfTwoJoints()
        TestHost.Start()
        pruefeTeil(baueTeil("hsjoint_serrated_1.xml", 1, 0), "0.0159", 4, 0.0146, 28, 1)
        pruefeFlankeAufD(App.ActiveDoc, 30.5, 1.75)
        pruefeTeil(baueTeil("hsjoint_serrated_1.xml", 1, 1), "0.0148 0.0225", 3, 0.0161, 28, 1)
        pruefeFlankeAufD(App.ActiveDoc, 30.5, 1.72)
        pruefeTeil(baueTeil("hsjoint_serrated_2.xml", 1, 0), "0.0256", 4, 0.0243, 42, 1)
        pruefeTeil(baueTeil("hsjoint_serrated_2.xml", 1, 1), "0.0245 0.035", 3, 0.0258, 42, 1)
    End Sub

    <Fact>
    Public Sub SplinedShaftAndHubOfTwoJoints()
        TestHost.Start()
        pruefeTeil(baueTeil("hsjoint_splined_1.xml", 2, 0), "0.014", 4, 0.0115, 6, 2)
        pruefeTeil(baueTeil("hsjoint_splined_1.xml", 2, 1), "0.0115 0.02", 3, 0.014, 6, 2)
        pruefeTeil(baueTeil("hsjoint_splined_2.xml", 2, 0), "0.018", 4, 0.016, 8, 2)
        pruefeTeil(baueTeil("hsjoint_splined_2.xml", 2, 1), "0.016 0.025", 3, 0.018, 8, 2)
    End Sub

    <Fact>
    Public Sub TheModuleMenusHandTheStoredJointToTheService()
        Dim addin = TestHost.Start()
        For Each joint In {New With {.Datei = "hsjoint_serrated_2.xml", .Typ = 1S, .Modul = "seratedshaft"},
                           New With {.Datei = "hsjoint_splined_2.xml", .Typ = 2S, .Modul = "splinedshaft"}}
            Dim part As SldWorks.ModelDoc2 = baueTeil(joint.Datei, joint.Typ, 0)
            Dim gespeichert As String = Text.RegularExpressions.Regex.Match(part.Dump(), "GALBEDOR_eACalculation_Data=(.*)").Groups(1).Value
            File.Delete(Allgemeines.calcfile)
            Dim transfer As String = Path.Combine(Path.GetTempPath(), "SWSKAddin_" & joint.Modul & ".xml")
            File.Delete(transfer)

            TestHost.Answer("Yes")
            If joint.Typ = 1 Then addin.MnuSerratedShaft() Else addin.MnuSplinedShaft()
            Assert.True(addin.modulProcess.WaitForExit(30000))

            ' The transfer file holds the stored calculation; the service stored it as its result.
            Dim uebergeben As New XmlDocument
            uebergeben.Load(transfer)
            Assert.Equal(gespeichert, uebergeben.OuterXml.Replace(vbLf, "\n"))
            Assert.Equal(File.ReadAllText(transfer), File.ReadAllText(Allgemeines.calcfile))
        Next
    End Sub

    <Fact>
    Public Sub ASerratedJointReadAsSplinedBuildsNothing()
        TestHost.Start()
        Assert.Null(baueTeil("hsjoint_serrated_1.xml", 2, 0))
        Assert.Null(App.ActiveDoc)
        Assert.Null(Allgemeines.profil.XML_Data)
    End Sub

    <Fact>
    Public Sub TheToothCountOptionLimitsThePatternToCountPlusOne()
        TestHost.Start()
        Allgemeines.useToothCount = True
        Allgemeines.toothCount = 3
        Assert.Contains(" count=4 ", baueTeil("hsjoint_splined_2.xml", 2, 1).Dump())
        Allgemeines.toothCount = 0
        Assert.Contains(" count=2 ", baueTeil("hsjoint_splined_2.xml", 2, 1).Dump())
        Allgemeines.toothCount = 20
        Assert.Contains(" count=8 ", baueTeil("hsjoint_splined_2.xml", 2, 1).Dump())
    End Sub

    <Fact>
    Public Sub SetDataKeepsTheDataUnlessTheJointFits()
        Dim joint As New ClProfil
        Dim doc As New XmlDocument
        doc.Load(TestHost.Data("hsjoint_serrated_1.xml"))
        Assert.True(joint.SetData(doc, 1S))
        Assert.Equal(28, joint.z)
        Assert.Equal(1.72, joint.nabe.e)

        Dim inhalt As String = File.ReadAllText(TestHost.Data("hsjoint_serrated_1.xml"))
        ' A flank angle not above the pitch angle leaves the hub no tooth space; a hub whose root
        ' reaches its outer diameter, and a joint without hub, don't fit either.
        For Each falsch As String In {inhalt.Replace("flankAngle=""60""", "flankAngle=""12.8"""),
                                       inhalt.Replace("dOuter=""45""", "dOuter=""32.2"""),
                                       Text.RegularExpressions.Regex.Replace(inhalt, "<Hub[^>]*>", "")}
            Dim anders As New XmlDocument
            anders.LoadXml(falsch)
            Assert.False(joint.SetData(anders, 1S))
            Assert.Same(doc, joint.XML_Data)
            Assert.Equal(60.0, joint.flankAngle)
        Next
    End Sub

End Class
