' Bevel gears: the part jobs of MnuPartBevelgear1/2 behind the licence, and the rules of
' ClBevelgear.SetData. Data: tests/data/bevel, a straight and a spiral pair whose profile paths start
' with the placeholder $(BevelData).
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml
Imports SWSKAddin
Imports Xunit

Public Class BevelTests

    ''' <summary>A sample pair's calculation text with absolute profile paths; profile1 replaces the pinion's first profile.</summary>
    Private Shared Function pairText(ByVal pair As String, Optional ByVal profile1 As String = Nothing) As String
        Dim file As String = Data(Path.Combine("bevel", pair & ".xml"))
        Dim text As String = IO.File.ReadAllText(file)
        If profile1 IsNot Nothing Then text = text.Replace("$(BevelData)/" & pair & "-pinion-1.xml", profile1)
        Return text.Replace("$(BevelData)", Path.GetDirectoryName(file))
    End Function

    ''' <summary>
    ''' The menu job after its licence check (pair as result file, PartDataFile, swbevelgear, the notice
    ''' closed with OK) with the tooth count limited to limit (0: not limited); checks what every bevel
    ''' part has and returns its print.
    ''' </summary>
    Private Shared Function build(ByVal pair As String, ByVal nr As Short, Optional ByVal limit As Integer = 0) As String
        TestHost.Start()
        Allgemeines.useToothCount = limit > 0
        Allgemeines.toothCount = limit
        IO.File.WriteAllText(Allgemeines.calcfile, pairText(pair))
        Allgemeines.bevelgear = New ClBevelgear
        Assert.True(PartDataFile("BevelGearPair", nr, "---"))
        Dim notice As String = Nothing
        TestHost.Answer(New Action(Of Form)(Sub(f)
                                               notice = CType(f, frmMessageGE).lblFertigung.Text
                                               CType(f, frmMessageGE).OKButton.PerformClick()
                                           End Sub))
        SW.swbevelgear()
        Assert.Equal(lang.getText("msg_keineFertigung"), notice)
        Assert.False(SW.bMessageGE)
        Dim dump As String = App.ActiveDoc.Dump()
        Assert.Contains("[Revolution] sketch=Sketch1 axis=", dump)
        Assert.Equal(5, Regex.Matches(dump, "\[ProfileFeature\] plane=Plane\d in=Cut-Loft1").Count)
        Assert.Matches("Cut-Loft1 \[BlendCut\] .*guides=3DSketch6,3DSketch7,3DSketch8,3DSketch9", dump)
        Assert.Contains("[CirPattern] seeds=Cut-Loft1 axis=Axis1", dump)
        Assert.Contains("GALBEDOR_eACalculation_Data=<?xml version=""1.0"" encoding=""utf-8""?><Calculation type=""BevelGearPair"">", dump)
        Assert.Contains("bodies=1", dump)
        Return dump
    End Function

    Private Shared Function profileCurves(ByVal dump As String) As Integer
        Return Regex.Matches(dump, "\{sgONEDGE\}").Count
    End Function

    <Fact>
    Public Sub StraightPinion()
        Dim dump As String = build("straight", 0)
        Assert.Contains("line (0.013188,0.04966,0)-(0.025185,0.04366,0)", dump)   'Rückenkegel zur Ferse
        Assert.Contains("line (0.025185,0.04366,0)-(0.018175,0.03151,0)", dump)   'Kopfkegel zur Zehe
        Assert.Equal(30, profileCurves(dump))                                     '6 Kurven je Profil, ohne Protuberanz
        Assert.Contains("count=15 spacing=0.418879", dump)
        Assert.Contains("circle c=(0,0,0) r=0.005", dump)
    End Sub

    <Fact>
    Public Sub StraightWheel()
        Dim dump As String = build("straight", 1)
        Assert.Contains("line (0.042,0.03385,0)-(0.042,0.02835,0)", dump)         'Bund dB, lB
        Assert.Equal(30, profileCurves(dump))
        Assert.Contains("count=30 spacing=0.20944", dump)
        Assert.Contains("circle c=(0,0,0) r=0.015", dump)
    End Sub

    <Fact>
    Public Sub SpiralPinion()
        Dim dump As String = build("spiral", 0)
        Assert.Contains("line (0.015,0.07524,0)-(0.015,0.07,0)", dump)             'Absatz dR, lR
        Assert.Contains("line (0.025795,0.06723,0)-(0.020689,0.051918,0)", dump)
        Assert.Contains("line (0.020689,0.051918,0)-(0.01907,0.04826,0)", dump)   'Kopfkürzung bis d_aik
        Assert.Equal(40, profileCurves(dump))                                     'mit Protuberanzgeraden
        Assert.Contains("count=13 spacing=0.483322", dump)
        Assert.DoesNotContain("[Cut]", dump)                                      'keine Bohrung
    End Sub

    <Fact>
    Public Sub SpiralWheelWithLimitedToothCount()
        Dim dump As String = build("spiral", 1, 5)
        Assert.Contains("line (0.068795,0.02111,0)-(0.049825,0.01479,0)", dump)   'ohne bk keine Kopfkürzung
        Assert.Equal(40, profileCurves(dump))
        Assert.Contains("count=6 spacing=0.161107", dump)                         'toothCount + 1, Teilung 2π/39
        Assert.Contains("circle c=(0,0,0) r=0.025", dump)
    End Sub

    <Fact>
    Public Sub PinionColumnsGoByPositionTheRestByNr()
        TestHost.Start()
        Dim text As String = pairText("straight")
        Allgemeines.bevelgear = New ClBevelgear
        Assert.True(PartDataFile("BevelGearPair", 1, text))
        With Allgemeines.bevelgear
            Assert.False(.isRitzel)
            Assert.Equal({15, 30}, {.teethCount_ritzel, .teethCount_rad})
            Assert.Equal(63.43, .pitchAngle, 2)
            Assert.Equal(30.0, .bohrungsdurchmesser)
            Assert.Equal(32.97, .hauptschneideLeftPunkteArray(0)(1).x, 2)         'Profile des Rads
        End With
        ' The wheel listed first fills the _ritzel columns; pitch angle, body and profiles still follow nr.
        Dim doc As New XmlDocument()
        doc.LoadXml(text)
        Dim pinion As XmlNode = doc.GetElementsByTagName("BevelGear")(0)
        doc.DocumentElement.InsertBefore(doc.GetElementsByTagName("BevelGear")(1), pinion)
        Allgemeines.bevelgear = New ClBevelgear
        Assert.True(PartDataFile("BevelGearPair", 0, doc.OuterXml))
        With Allgemeines.bevelgear
            Assert.True(.isRitzel)
            Assert.Equal({30, 15}, {.teethCount_ritzel, .teethCount_rad})
            Assert.Equal(90.0, .pitchDiameter_outer_ritzel)
            Assert.Equal(26.57, .pitchAngle, 2)
            Assert.Equal(10.0, .bohrungsdurchmesser)
            Assert.Equal(18.57, .hauptschneideLeftPunkteArray(0)(1).x, 2)
        End With
    End Sub

    <Fact>
    Public Sub AdendumReductionOnlyWithBk()
        TestHost.Start()
        Dim text As String = pairText("spiral")
        Allgemeines.bevelgear = New ClBevelgear
        Assert.True(PartDataFile("BevelGearPair", 0, text))
        Assert.True(Allgemeines.bevelgear.kopfkürzung)
        Assert.Equal({4.0, 38.14, 23.88}, {Allgemeines.bevelgear.bk, Allgemeines.bevelgear.d_aik, Allgemeines.bevelgear.delta_aik})
        ' The wheel's AdendumReduction has no bk: no reduction; bk, d_aik and delta_aik keep their values.
        Assert.True(PartDataFile("BevelGearPair", 1, text))
        Assert.False(Allgemeines.bevelgear.kopfkürzung)
        Assert.Equal(4.0, Allgemeines.bevelgear.bk)
    End Sub

    <Fact>
    Public Sub NearDuplicatePointsAreDroppedAndSinglePointsDoubled()
        TestHost.Start()
        Allgemeines.accuracy = 0.001
        Dim profile As New XmlDocument()
        profile.Load(Data(Path.Combine("bevel", "straight-pinion-1.xml")))
        Dim left As XmlNode = profile.SelectSingleNode("//Flank[@side='left']/CADDATA")
        left.SelectSingleNode("Hauptschneide").InnerXml = "<point x=""10"" y=""20"" z=""0""/><point x=""10.0005"" y=""20"" z=""0""/>" &
            "<point x=""12"" y=""20"" z=""0""/><point x=""12"" y=""20.0004"" z=""0""/>"
        left.SelectSingleNode("Kopfabrundung").InnerXml = "<point x=""9"" y=""21"" z=""0""/>"
        Dim file As String = Path.Combine(Path.GetDirectoryName(Allgemeines.calcfile), "profile.xml")
        profile.Save(file)
        Allgemeines.bevelgear = New ClBevelgear
        Assert.True(PartDataFile("BevelGearPair", 0, pairText("straight", file)))
        With Allgemeines.bevelgear
            ' A point within accuracy of the kept one is dropped; the last one replaces its neighbour.
            Assert.Equal({10.0, 20.0, 12.0, 20.0004}, {.hauptschneideLeftPunkteArray(0)(0).x, .hauptschneideLeftPunkteArray(0)(0).y,
                                                     .hauptschneideLeftPunkteArray(0)(1).x, .hauptschneideLeftPunkteArray(0)(1).y})
            Assert.Equal(2, .hauptschneideLeftPunkteArray(0).Length)
            Assert.Equal(2, .kopfabrundungLeftPunkteArray(0).Length)
            Assert.Same(.kopfabrundungLeftPunkteArray(0)(0), .kopfabrundungLeftPunkteArray(0)(1))
            Assert.Null(.protuberanzgeradeLeftPunkteArray(0))                     'leere Liste: keine Kurve
        End With
    End Sub

    <Fact>
    Public Sub MissingUserInfoOrProfileFileReadsNothing()
        TestHost.Start()
        Dim text As String = pairText("straight")
        For Each broken As String In {text.Replace("<userInfo modulName=""StraightBevelGearApplet""/>", ""),
                                      text.Replace("straight-wheel-3.xml", "missing.xml")}
            Assert.NotEqual(text, broken)
            Allgemeines.bevelgear = New ClBevelgear
            Assert.False(PartDataFile("BevelGearPair", 1, broken))
            Assert.Null(Allgemeines.bevelgear.XML_Data)
        Next
        Assert.Equal(lang.getText("txt_readError"), Allgemeines.readErrorText)      'was das Menü dann zeigt
        Assert.Empty(Dialogs)
    End Sub

End Class
