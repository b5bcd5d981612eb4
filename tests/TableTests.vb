' Production-data tables: SetProdProperty asks for the insertion point (getselpoint) and writes the
' rows of tables.xml as named notes (makeTable); GetTableData's rules for the values.
Imports System.Text.RegularExpressions
Imports System.Xml
Imports SWSKAddin
Imports Xunit

Public Class TableTests

    ''' <summary>A part built behind the licence from a sample, as the part item does after its check.</summary>
    Private Shared Function gearPart(ByVal file As String, ByVal type As String, ByVal nr As Short) As SldWorks.ModelDoc2
        ' Copies the sample to the result file, reads it for the given type and number, and builds
        ' the gear.
        IO.File.Copy(TestHost.Data(file), Allgemeines.calcfile, True)
        Allgemeines.gear = New ClGear
        ' Unlike the shaft helper, a failed read fails the test at once.
        Assert.True(Global.SWSKAddin.data.PartDataFile(type, nr, "---"))
        SW.swgear()
        ' Deleting the result file makes later steps get their data from the built part, not from
        ' the sample.
        IO.File.Delete(Allgemeines.calcfile)
        Return App.ActiveDoc
    End Function

    Private Shared Function status() As String
        ' The add-in shows its prompt for the insertion point in the status bar; clickWhenAsked
        ' polls this text.
        Return App.MainFrame.StatusText
    End Function

    Private Shared Function newDrawing() As SldWorks.DrawingDoc
        Return App.NewDocument(App.GetUserPreferenceStringValue(SwConst.swUserPreferenceStringValue_e.swDefaultTemplateDrawing), 0, 0, 0)
    End Function

    ''' <summary>Clicks at (x, y) on the active drawing once the add-in shows its prompt; the prompt seen is kept.</summary>
    Private Shared Function clickWhenAsked(ByVal x As Double, ByVal y As Double, ByVal prompts As List(Of String)) As Timer
        ' The timer is armed before the menu item is called, so its ticks run on the UI thread
        ' while the item waits for a click.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               ' Empty status text means the prompt has not appeared yet, so the
                               ' tick just waits for the next one.
                               If status() = "" Then Exit Sub
                               ' Disposing the timer before clicking makes sure each timer clicks
                               ' only once.
                               t.Dispose()
                               prompts.Add(status())
                               CType(App.ActiveDoc, SldWorks.DrawingDoc).Click(x, y)
                           End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>A length as the host's Dump writes it.</summary>
    Private Shared Function num(ByVal value As Double) As String
        ' Rounds to six places and drops trailing zeros, as the Dump does: 0.25 - 2 * 0.005 gives
        ' "0.24", and 0.0100000004 gives "0.01".
        Return Math.Round(value, 6).ToString("0.######", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The table's notes read from the drawing's Dump: name → {text, position}.</summary>
    Private Shared Function notes(ByVal dr As SldWorks.DrawingDoc) As Dictionary(Of String, String())
        Dim found As New Dictionary(Of String, String())
        ' Table notes are named eA_Tab{set}_{row}_{column}; column 0 holds the label and column 1
        ' the value.
        For Each m As Match In Regex.Matches(dr.Dump(), "note (eA_Tab\S+) text=""([^""]*)"" at=\(([^)]*)\)")
            ' Add throws on a repeated name, so two notes with the same name fail the test.
            found.Add(m.Groups(1).Value, {m.Groups(2).Value, m.Groups(3).Value})
        Next
        Return found
    End Function

    ''' <summary>The value cell of the row whose label is that text key.</summary>
    Private Shared Function cell(ByVal found As Dictionary(Of String, String()), ByVal typ As Integer, ByVal label As String) As String()
        ' Finds the label note of that set whose text is the translated label. The prefix check
        ' with the trailing underscore keeps set 1 apart from set 10.
        Dim row = found.First(Function(n) n.Key.StartsWith("eA_Tab" & typ & "_") AndAlso n.Key.EndsWith("_0") AndAlso n.Value(0) = lang.getText(label)).Key
        ' Swaps the trailing 0 for 1 to get the value note of the same row: "eA_Tab3_5_0" becomes
        ' "eA_Tab3_5_1".
        Return found(row.Substring(0, row.Length - 1) & "1")
    End Function

    Private Shared Function layout() As XmlDocument
        Dim doc As New XmlDocument()
        ' tables.xml in the add-in folder sets the rows of each set and, on its root, the row
        ' height and the value offset.
        doc.Load(IO.Path.Combine(Allgemeines.addinFolder(), "tables.xml"))
        Return doc
    End Function

    Private Shared Function rows(ByVal typ As Integer) As XmlNodeList
        Return layout.SelectNodes("/tables/table[@set='" & typ & "']/row")
    End Function

    <Fact>
    Public Sub ViewItemWritesTheTableAtTheClickAndAgainOnlyUpdatesIt()
        Dim addin = TestHost.Start()
        ' Each job lists the sample, the calculation type, the number, the menu item, the table
        ' set, the label key, and the expected value with 3 and then 0 decimal places: 15.254
        ' gives 15, and 115.5 gives 116.
        For Each job In {({"gear_external_spur.xml", "ExternalGear", "0", "mnuprodatExternalGearAnsicht", "3", "tab_WK_max", "15.254", "15"}),
                         ({"gear_pair.xml", "GearPair", "1", "mnuprodatRadAnsicht2", "0", "tab_d_f", "115.5", "116"})}
            Dim part = gearPart(job(0), job(1), CShort(job(2)))
            Dim dr = newDrawing()
            dr.AddView(part)
            Assert.True(dr.Extension.SelectByID2("Drawing View1", "DRAWINGVIEW", 0, 0, 0, False, 0, Nothing, 0))
            ' Preference toggle 10 is on before the item runs and must still be on after each run.
            App.SetUserPreferenceToggle(10, True)
            Dim prompts As New List(Of String)
            Allgemeines.nodecimalplaces = 3
            clickWhenAsked(0.02, 0.25, prompts)
            CallByName(addin, job(3), CallType.Method)
            Dim first = notes(dr)
            Console.WriteLine(dr.Dump())
            Dim typ As Integer = CInt(job(4))
            ' Every layout row of the set gives exactly two notes: a label and a value.
            Assert.Equal(rows(typ).Count * 2, first.Count)
            ' The first label lands on the clicked point, 0.02 and 0.25.
            Assert.Equal({lang.getText("tab_z"), "0.02,0.25"}, first("eA_Tab" & typ & "_0_0"))
            Assert.Equal(job(6), cell(first, typ, job(5))(0))
            ' The item asked for the insertion point once, then cleared the status bar.
            Assert.Equal({lang.getText("select_insert_point")}, prompts)
            Assert.Equal("", status())
            Assert.True(App.GetUserPreferenceToggle(10))

            ' again, elsewhere, with no decimal places: the same notes in their place, new values
            Allgemeines.nodecimalplaces = 0
            Assert.True(dr.Extension.SelectByID2("Drawing View1", "DRAWINGVIEW", 0, 0, 0, False, 0, Nothing, 0))
            clickWhenAsked(0.1, 0.1, prompts)
            CallByName(addin, job(3), CallType.Method)
            Dim second = notes(dr)
            Assert.Equal(first.Keys, second.Keys)
            ' The second click at 0.1 and 0.1 moves nothing: the value keeps its first position
            ' and only its text changes to the rounded value.
            Assert.Equal({job(7), cell(first, typ, job(5))(1)}, cell(second, typ, job(5)))
            ' AddToDB must be off again once the table is written.
            Assert.False(dr.SketchManager.AddToDB)
            Assert.True(App.GetUserPreferenceToggle(10))
        Next
        Assert.Empty(TestHost.Dialogs)
    End Sub

    <Fact>
    Public Sub ViewItemWithoutASelectedViewWritesNoTable()
        Dim addin = TestHost.Start()
        Dim part = gearPart("gear_external_spur.xml", "ExternalGear", 0)
        Dim dr = newDrawing()
        dr.AddView(part)
        Dim prompts As New List(Of String)
        ' No view is selected, so the prompt never comes. The timer never clicks and is disposed
        ' here.
        Dim click = clickWhenAsked(0.02, 0.25, prompts)
        addin.mnuprodatExternalGearAnsicht()
        click.Dispose()
        ' The only dialog is the no-view error, prefixed with the message headline.
        Assert.Equal({msgboxHeadline & ": " & lang.getText("err_noView_selected")}, TestHost.Dialogs)
        Assert.Empty(notes(dr))
        Assert.Empty(prompts)
    End Sub

    <Fact>
    Public Sub DataItemWritesTheTableIntoANewDrawingWithTheOptionsDecimalPlaces()
        TestHost.Start()
        ' With one decimal place, 15.254 is written as 15.3.
        Allgemeines.nodecimalplaces = 1
        For Each job In {({"gear_external_spur.xml", "ExternalGear", "0", "3", "tab_WK_max", "15.3"}),
                         ({"gear_zahnwelle.xml", "Zahnwelle", "0", "1", "tab_d_f", "20.6"})}
            gearPart(job(0), job(1), CShort(job(2)))
            ' what the item does after its licence check
            Allgemeines.gear = New ClGear
            TestHost.Answer("Yes")
            Dim bdata As String = SW.loaddataCAD(job(1), 0, False, True)
            ' The data read from the part replace the "---" that the other reads pass.
            Assert.True(Global.SWSKAddin.data.PartDataFile(job(1), CShort(job(2)), bdata))
            clickWhenAsked(0.2, 0.15, New List(Of String))
            ' The table goes into the active drawing, and the timer clicks at 0.2 and 0.15 for its
            ' insertion point.
            SW.SetProdProperty(CInt(job(3)))
            Dim dr As SldWorks.DrawingDoc = App.ActiveDoc
            Console.WriteLine(dr.Dump())
            Dim found = notes(dr)
            Assert.Equal(rows(CInt(job(3))).Count * 2, found.Count)
            Assert.Equal(job(5), cell(found, CInt(job(3)), job(4))(0))
        Next
    End Sub

    <Fact>
    Public Sub EachSetWritesItsLayoutRowsOfTextAndValue()
        TestHost.Start()
        Allgemeines.gear = New ClGear
        Dim calc As New XmlDocument()
        calc.Load(TestHost.Data("gear_pair.xml"))
        Assert.True(Allgemeines.gear.SetData(calc, 0))
        ' Set 2 reads its values from the bevel gear, not from the gear read above.
        Allgemeines.bevelgear = New ClBevelgear With {.teethCount_ritzel = 17, .teethCount_rad = 35, .isRitzel = True}
        Dim dr = newDrawing()
        Dim height = XML.getAttrValuedbl(layout.DocumentElement, "rowheight")
        Dim offset = XML.getAttrValuedbl(layout.DocumentElement, "valueoffset")
        For typ As Integer = 0 To 6
            ' The seven sets are placed 0.01 apart in x, so every note's position shows its set.
            SW.makeTable(dr, 0.01 * typ, 0.25, typ)
        Next
        Dim found = notes(dr)
        Dim count As Integer = 0
        For typ As Integer = 0 To 6
            Dim i As Integer = 0
            For Each row As XmlNode In rows(typ)
                Dim label = XML.getAttrValue(row, "label"), value = XML.getAttrValue(row, "value")
                ' Every label has a translation and every value key resolves to something other
                ' than itself.
                Assert.NotEqual(label, lang.getText(label))
                Assert.NotEqual(value, SW.GetTableData(value, typ))
                ' Row i of a set lies i row heights below 0.25: with a height of 0.005, row 2 is
                ' at 0.24.
                Assert.Equal({lang.getText(label), num(0.01 * typ) & "," & num(0.25 - i * height)}, found("eA_Tab" & typ & "_" & i & "_0"))
                ' an empty value is written as two spaces (makeCnote)
                Dim text As String = SW.GetTableData(value, typ)
                ' The value note sits at the label's x plus the value offset, on the same y.
                Assert.Equal({If(text = "", "  ", text), num(0.01 * typ + offset) & "," & num(0.25 - i * height)}, found("eA_Tab" & typ & "_" & i & "_1"))
                i += 1
            Next
            ' Each set must have between 10 and 30 rows.
            Assert.InRange(i, 10, 30)
            count += 2 * i
        Next
        ' The total equals the notes counted row by row, so no note lies outside the layout.
        Assert.Equal(count, found.Count)
        Assert.Equal("(35)", cell(found, 2, "tab_bv_z2")(0))
        ' The English texts must cover every label of every set as well.
        XML.SetLanguage("english")
        For Each label As XmlNode In layout.SelectNodes("//row/@label")
            Assert.NotEqual(label.Value, lang.getText(label.Value))
        Next
    End Sub

    <Fact>
    Public Sub ZeroMeansNotThere()
        TestHost.Start()
        Allgemeines.gear = New ClGear With {.a = 0, .LNf = 0, .z_GegenRad = 0, .hasEHT = False, .EHT_H = 0.6, .zahnhoehe_h = 0, .x = 0}
        For Each key In {"gear_a", "gear_LNf", "gear_z2", "gear_hardening_depth", "gear_material", "gear_hardness"}
            ' A zero or missing value prints as "---". gear_h gives an empty text, and a zero x
            ' still prints as "0".
            Assert.Equal("---", SW.GetTableData(key, 0))
        Next
        Assert.Equal("", SW.GetTableData("gear_h", 0))
        Assert.Equal("0", SW.GetTableData("gear_x", 0))
        Allgemeines.gear = New ClGear With {.a = 82.5004, .z_GegenRad = 41, .hasEHT = True, .EHT_H = 0.6, .Hardness = 60, .Hardness_Unit = "HRC"}
        ' Values are rounded (82.5004 gives 82.5), and the hardness carries its unit.
        Assert.Equal({"82.5", "41", "0.6", "60 HRC"}, {"gear_a", "gear_z2", "gear_hardening_depth", "gear_hardness"}.Select(Function(k) SW.GetTableData(k, 0)))
    End Sub

    <Fact>
    Public Sub BevelGearShowsTheMatingGearsValuesInBrackets()
        TestHost.Start()
        Allgemeines.bevelgear = New ClBevelgear With {.teethCount_ritzel = 17, .teethCount_rad = 35, .helixAngle = 0,
            .helixAngleDirection_ritzel = True, .pitchDiameter_outer_ritzel = 68.0004, .pitchDiameter_outer_rad = 140}
        Dim keys = {"bevelgear_teethCount_ritzel", "bevelgear_teethCount_rad", "bevelgear_pitchDiameter_outer_ritzel", "bevelgear_pitchDiameter_outer_rad", "bevelgear_helixAngleDirection_ritzel", "bevelgear_helixAngleDirection_rad"}
        Allgemeines.bevelgear.isRitzel = True
        ' For the pinion its own values are plain and the mating gear's are in brackets; 68.0004
        ' prints as "68". With a helix angle of 0, both directions are "---".
        Assert.Equal({"17", "(35)", "68", "(140)", "---", "---"}, keys.Select(Function(k) SW.GetTableData(k, 2)))
        Allgemeines.bevelgear.isRitzel = False
        Allgemeines.bevelgear.helixAngle = 35
        ' For the gear the brackets swap. With a 35 degree helix, the pinion's direction flag
        ' gives left and the gear's side gives the opposite hand, right.
        Assert.Equal({"(17)", "35", "(68)", "140", "(" & lang.getText("gear_direction_left") & ")", lang.getText("gear_direction_right")}, keys.Select(Function(k) SW.GetTableData(k, 2)))
    End Sub

    <Fact>
    Public Sub RackReadsTheHelixHandTheOtherWayRound()
        TestHost.Start()
        Allgemeines.gear = New ClGear With {.beta = 10, .schraegungsrichtung = True}
        ' For the same flag set 5 reads left and set 4 reads right; with the flag off the hands
        ' swap, and with beta 0 the direction is "---".
        Assert.Equal(lang.getText("gear_direction_left"), SW.GetTableData("gear_direction", 5))
        Assert.Equal(lang.getText("gear_direction_right"), SW.GetTableData("gear_direction", 4))
        Allgemeines.gear.schraegungsrichtung = False
        Assert.Equal(lang.getText("gear_direction_right"), SW.GetTableData("gear_direction", 5))
        Assert.Equal(lang.getText("gear_direction_left"), SW.GetTableData("gear_direction", 4))
        Allgemeines.gear.beta = 0
        Assert.Equal("---", SW.GetTableData("gear_direction", 4))
    End Sub

End Class
