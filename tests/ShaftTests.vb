Imports System.IO
Imports System.Xml
Imports SWSKAddin
Imports Xunit

''' <summary>
''' Part shaft (issue 6): the data read as MnuPartShaft reads them after its licence check, then
''' SW.swshaft; the result read from the part's Dump.
''' </summary>
Public Class ShaftTests

    ''' <summary>Writes the result file, reads it as MnuPartShaft does and builds; False when the read fails.</summary>
    Private Shared Function baueWelle(ByVal xml As String) As Boolean
        File.WriteAllText(Allgemeines.calcfile, xml)
        Allgemeines.shaft = New ClShaft
        If Not Global.SWSKAddin.data.PartDataFile("Shaft", 0, "---") Then Return False
        SW.swshaft()
        Return True
    End Function

    Private Shared Function datei(ByVal name As String) As String
        Return File.ReadAllText(TestHost.Data(name))
    End Function

    ''' <summary>The lines of a feature in a Dump: its own line up to the next feature.</summary>
    Friend Shared Function block(ByVal dump As String, ByVal feature As String) As String
        ' The search text ends in " [", so "Sketch1" cannot match the header of a feature such as
        ' "Sketch10"; a missing feature fails the test with its name as the message.
        Dim start As Integer = dump.IndexOf("feature " & feature & " [")
        Assert.True(start >= 0, feature)
        ' The block ends only where a new line starts with "feature ", so indented lines of the
        ' block that mention a feature do not cut it short.
        Dim ende As Integer = dump.IndexOf(vbLf & "feature ", start)
        ' The last feature runs to the end of the Dump. Otherwise the length includes the line
        ' feed before the next header: with start 10 and ende 40 it takes 31 characters.
        Return If(ende < 0, dump.Substring(start), dump.Substring(start, ende - start + 1))
    End Function

    ''' <summary>The lines of a Dump text as "start-end" in order, separated by blanks.</summary>
    Friend Shared Function linien(ByVal dump As String) As String
        ' Each indented "line" entry gives its two bracketed points, and [^-]* skips to the dash
        ' between them. An entry from (0,0,0) to (0,0.0125,0) becomes "(0,0,0)-(0,0.0125,0)", so a
        ' whole sketch can be compared as one string.
        Return String.Join(" ", Text.RegularExpressions.Regex.Matches(dump, "  line (\([^)]*\))[^-]*-(\([^)]*\))").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value & "-" & m.Groups(2).Value))
    End Function

    Private Shared Function teil(ByVal titel As String) As SldWorks.ModelDoc2
        ' Parts are found by title, Part1 and Part2 in the order they were made, so Nothing shows
        ' that no further part was opened.
        Return App.GetOpenDocumentByName(titel)
    End Function

    ''' <summary>The hollow shaft with new lengths and diameters but the same lines.</summary>
    Private Shared Function hohlwelleNeu() As String
        ' Only lengths and diameters change and the segment and hollow-segment elements stay, so
        ' every stored line keeps a counterpart. The in-place update depends on this.
        Return datei("shaft_hollow.xml").Replace("length=""40"" diameter_1=""50"" diameter_2=""50""", "length=""45"" diameter_1=""52"" diameter_2=""52""") _
            .Replace("length=""20"" diameter_1=""50""", "length=""20"" diameter_1=""52""") _
            .Replace("length=""60"" diameter_1=""20"" diameter_2=""20""", "length=""55"" diameter_1=""22"" diameter_2=""22""")
    End Function

    ''' <summary>Selects the shaft's revolve, as a click on it in the tree.</summary>
    Private Shared Sub waehleRevolve(ByVal part As SldWorks.ModelDoc2)
        ' Clears any earlier selection so that only Revolve1 is selected when the next build runs.
        part.ClearSelection2(True)
        Assert.True(part.Extension.SelectByID2("Revolve1", "BODYFEATURE", 0, 0, 0, False, 0, Nothing, 0))
    End Sub

    <Fact>
    Public Sub NewPartOnTwoShaftsRevolvesTheHalfSectionAndCutsTheBore()
        TestHost.Start()
        ' Nothing is selected, so each build opens its own part: the stepped shaft becomes Part1
        ' and the hollow shaft Part2.
        Assert.True(baueWelle(datei("shaft_stepped.xml")))
        Assert.True(baueWelle(datei("shaft_hollow.xml")))

        Dim stufen As String = teil("Part1").Dump()
        Console.WriteLine(stufen)
        ' End face, outline, cone 25 -> 35, step, outline, step down, outline, end face, axis.
        Assert.StartsWith("(0,0,0)-(0,0.0125,0) (0,0.0125,0)-(0.03,0.0125,0) (0.03,0.0125,0)-(0.04,0.0175,0) (0.04,0.0175,0)-(0.04,0.02,0) " &
                          "(0.04,0.02,0)-(0.09,0.02,0) (0.09,0.02,0)-(0.09,0.015,0) (0.09,0.015,0)-(0.11,0.015,0) (0.11,0.015,0)-(0.11,0,0) " &
                          "(0.11,0,0)-(0,0,0) (-0.01,0,0)-(-0.005,0,0)", linien(block(stufen, "Sketch1")))
        ' The stepped sample has no hollow segment, so no cut feature may appear.
        Assert.DoesNotContain("[RevCut]", stufen)
        Assert.Contains("GALBEDOR_eACalculation_Data=<?xml", stufen)
        ' The line list maps sketch lines to ids and kinds: Line1 is the end face and Line2 the
        ' outline.
        Assert.Contains("GALBEDOR_Linien=<?xml version=""1.0"" encoding=""ISO-8859-1""?><Segmente><Skizze art=""Welle"" name=""Sketch1"">" &
                        "<Linie name=""Line1"" id=""1"" typ=""Stirn"" /><Linie name=""Line2"" id=""1"" typ=""Mantel"" />", stufen)

        Dim hohl As String = teil("Part2").Dump()
        Console.WriteLine(hohl)
        ' Coordinates are in metres and radius = diameter / 2000. The 20 mm cone after the 40 mm
        ' segment runs from radius 0.025 at x = 0.04 to 0.015 at x = 0.06.
        Assert.Contains("(0.04,0.025,0)-(0.06,0.015,0)", linien(block(hohl, "Sketch1")))
        Assert.Contains("in=Cut-Revolve1", block(hohl, "Sketch2"))
        ' The bore, 60 mm long and 20 mm across, gives the closed half section up to x = 0.06 and
        ' radius 0.01.
        Assert.StartsWith("(0,0,0)-(0,0.01,0) (0,0.01,0)-(0.06,0.01,0) (0.06,0.01,0)-(0.06,0,0) (0.06,0,0)-(0,0,0) ", linien(block(hohl, "Sketch2")))
        ' Both attributes sit on the revolve.
        Assert.Contains("attribute GALBEDOR_eAssistant1 def=GWJeA GALBEDOR_eACalculation_Data=<?xml", block(hohl, "Revolve1"))
        ' The second attribute holds the line list; its sketch of kind "Bohrung" covers the bore
        ' lines.
        Assert.Contains("attribute GALBEDOR_eAssistant2 def=GALBEDOR_LinienXML GALBEDOR_Linien=<?xml", block(hohl, "Revolve1"))
        Assert.Contains("<Skizze art=""Bohrung""", block(hohl, "Revolve1"))
    End Sub

    <Fact>
    Public Sub UpdateInPlaceMovesTheLinesOfShaftAndBore()
        TestHost.Start()
        Assert.True(baueWelle(datei("shaft_hollow.xml")))
        waehleRevolve(teil("Part1"))

        ' The Yes answers the question asked when a revolve is selected; it takes the build down
        ' the in-place path.
        TestHost.Answer("Yes")
        Assert.True(baueWelle(hohlwelleNeu()))

        ' No second part was opened, so the new data went into Part1.
        Assert.Null(teil("Part2"))
        Dim dump As String = teil("Part1").Dump()
        Console.WriteLine(dump)
        ' The new values traced: 45 mm at diameter 52 gives radius 0.026 up to x = 0.045. The 20
        ' mm cone ends at x = 0.065, and the shaft ends at 0.105.
        Assert.StartsWith("(0,0,0)-(0,0.026,0) (0,0.026,0)-(0.045,0.026,0) (0.045,0.026,0)-(0.065,0.015,0) (0.065,0.015,0)-(0.105,0.015,0) " &
                          "(0.105,0.015,0)-(0.105,0,0) (0.105,0,0)-(0,0,0) ", linien(block(dump, "Sketch1")))
        ' The bore is now 55 mm long and 22 mm across, so it ends at x = 0.055 with radius 0.011.
        Assert.StartsWith("(0,0,0)-(0,0.011,0) (0,0.011,0)-(0.055,0.011,0) (0.055,0.011,0)-(0.055,0,0) (0.055,0,0)-(0,0,0) ", linien(block(dump, "Sketch2")))
        ' The old calculation is replaced: only the new one is stored.
        Assert.Contains("length=""45"" diameter_1=""52""", dump)
        Assert.DoesNotContain("length=""40"" diameter_1=""50""", dump)
        ' Exactly one calculation attribute remains, so the old one was replaced rather than
        ' joined by a second.
        Assert.Equal(1, Text.RegularExpressions.Regex.Matches(dump, "def=GWJeA").Count)
        ' The adjust-part question must be among the dialogs shown.
        Assert.Contains(lang.getText("txt_bauteil_anpassen"), String.Join("|", TestHost.Dialogs))
    End Sub

    <Fact>
    Public Sub AnsweringNoBuildsANewPart()
        TestHost.Start()
        Assert.True(baueWelle(datei("shaft_hollow.xml")))
        Dim vorher As String = teil("Part1").Dump()
        waehleRevolve(teil("Part1"))

        TestHost.Answer("No")
        Assert.True(baueWelle(hohlwelleNeu()))

        ' With No, Part1 stays identical down to its Dump, and the new shape goes into Part2.
        Assert.Equal(vorher, teil("Part1").Dump())
        Assert.Contains("(0,0.026,0)-(0.045,0.026,0)", linien(teil("Part2").Dump()))
    End Sub

    <Fact>
    Public Sub NewDataOfAnotherShapeBuildANewPart()
        TestHost.Start()
        Assert.True(baueWelle(datei("shaft_hollow.xml")))
        Dim vorher As String = teil("Part1").Dump()
        waehleRevolve(teil("Part1"))

        ' Without the bore the stored bore lines have no counterpart.
        TestHost.Answer("Yes")
        ' Removing the hollow segment leaves the stored bore lines without a counterpart. Even
        ' with Yes, the selected part is kept and a new part is built.
        Assert.True(baueWelle(Text.RegularExpressions.Regex.Replace(datei("shaft_hollow.xml"), "<HollowSegment[^>]*>", "")))

        Assert.Equal(vorher, teil("Part1").Dump())
        Dim neu As String = teil("Part2").Dump()
        Assert.Contains("[Revolution]", neu)
        Assert.DoesNotContain("[RevCut]", neu)
    End Sub

    <Fact>
    Public Sub AResultFileOfAnotherTypeBuildsNothing()
        TestHost.Start()
        ' A joint result file fails the "Shaft" type check, so no part is made and the read-error
        ' text is recorded.
        Assert.False(baueWelle(datei("hsjoint_serrated_1.xml")))
        Assert.Null(App.ActiveDoc)
        Assert.Equal(lang.getText("txt_readError"), Allgemeines.readErrorText)
    End Sub

    <Fact>
    Public Sub SetDataKeepsTheDataUnlessEverySegmentIsRead()
        Dim welle As New ClShaft
        Dim doc As New XmlDocument
        doc.LoadXml(datei("shaft_stepped.xml"))
        Assert.True(welle.SetData(doc))
        Assert.Equal(4, welle.CountSegments)
        Assert.Equal(0, welle.CountHollowSegments)
        ' 35 is the end diameter of the 25 -> 35 cone checked in the first test.
        Assert.Equal(35.0, welle.GetSegment(1).SegD2)

        ' Three files that must be refused: one with only a hollow segment, one with a zero length
        ' and one with a negative diameter.
        For Each falsch As String In {"<Calculation type=""Shaft""><HollowSegment id=""1"" length=""5"" diameter_1=""4"" diameter_2=""4""/></Calculation>",
                                       datei("shaft_hollow.xml").Replace("length=""40""", "length=""0"""),
                                       datei("shaft_hollow.xml").Replace("diameter_2=""20""", "diameter_2=""-1""")}
            Dim anders As New XmlDocument
            anders.LoadXml(falsch)
            Assert.False(welle.SetData(anders))
            ' A refused read keeps the earlier document and its segments, so a failed SetData
            ' never leaves a half-filled shaft.
            Assert.Same(doc, welle.XML_Data)
            Assert.Equal(4, welle.CountSegments)
        Next
    End Sub

End Class
