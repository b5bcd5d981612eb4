Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Xml
Imports SWSKAddin
Imports Xunit

''' <summary>
''' Spur and helical gears, internal gears, gear trains, racks and involute splines, built behind
''' the licence as the menu items do after their check: the sample as result file, PartDataFile,
''' then the builder; the result is read from the document's Dump().
''' </summary>
Public Class GearTests

    ''' <summary>
    ''' Overwrites the result file with the sample and gives Allgemeines.gear a fresh ClGear before
    ''' PartDataFile reads the given type and gear index, so no state from an earlier build is
    ''' reused. The result tells whether the file was accepted.
    ''' </summary>
    Private Function load(ByVal file As String, ByVal typ As String, ByVal nr As Short) As Boolean
        IO.File.Copy(Data(file), Allgemeines.calcfile, True)
        Allgemeines.gear = New ClGear
        Return Global.SWSKAddin.data.PartDataFile(typ, nr)
    End Function

    Private Function build(ByVal file As String, ByVal typ As String, ByVal nr As Short) As String
        Assert.True(load(file, typ, nr))
        ' Only index 1 of a GearRack result, the bar, goes through swGearRack. Every other gear,
        ' the rack's pinion included, goes through swgear.
        If typ = "GearRack" And nr = 1 Then SW.swGearRack() Else SW.swgear()
        ' The builder's part must be the active document, because the dump is taken from
        ' App.ActiveDoc.
        Return App.ActiveDoc.Dump()
    End Function

    ''' <summary>The dump lines of one feature: its line and its indented lines.</summary>
    Private Function feature(ByVal dump As String, ByVal name As String) As String
        ' Multiline mode anchors ^ at each line start, so the match is the feature line plus every
        ' following line indented by two spaces. The " \[" after the name stops Sketch1 from
        ' matching Sketch10. No match yields "", which the tests use to assert that a feature is
        ' absent.
        Return Regex.Match(dump, "^feature " & name & " \[.*\n(  .*\n)*", RegexOptions.Multiline).Value
    End Function

    ''' <summary>A part with a cylinder on plane and a datum axis through the other two planes; plane and axis selected.</summary>
    Private Sub blank(ByVal plane As String, ByVal axisPlane1 As String, ByVal axisPlane2 As String)
        ' API lengths are in metres: a circle of 20 mm radius is extruded 16 mm to form the
        ' cylinder.
        Dim part As SldWorks.ModelDoc2 = App.NewDocument(App.GetUserPreferenceStringValue(SwConst.swUserPreferenceStringValue_e.swDefaultTemplatePart), 0, 0, 0)
        part.Extension.SelectByID2(plane, "PLANE", 0, 0, 0, False, 0, Nothing, 0)
        part.SketchManager.InsertSketch(True)
        part.SketchManager.CreateCircleByRadius(0, 0, 0, 0.02)
        part.FeatureManager.FeatureExtrusion2(True, False, True, 0, 0, 0.016, 0, False, False, False, False, 0, 0, False, False, False, False, True, False, True, 0, 0, False)
        part.Extension.SelectByID2(axisPlane1, "PLANE", 0, 0, 0, False, 0, Nothing, 0)
        part.Extension.SelectByID2(axisPlane2, "PLANE", 0, 0, 0, True, 0, Nothing, 0)
        ' The datum axis lies where the two selected planes cross.
        part.InsertAxis2(True)
        ' Selects the plane first and then appends the axis (True), leaving both selected for the
        ' builder, which places its features relative to them.
        part.Extension.SelectByID2(plane, "PLANE", 0, 0, 0, False, 0, Nothing, 0)
        part.Extension.SelectByID2("Axis1", "AXIS", 0, 0, 0, True, 0, Nothing, 0)
    End Sub

    ''' <summary>Fills frmOffset (mm; "" = no run-out there) and presses OK.</summary>
    Private Function runOut(ByVal radius As String, ByVal anfang As String, ByVal ende As String) As Action(Of Form)
        Return Sub(f As Form)
                   ' An empty text unticks the matching run-out checkbox, so "" means no run-out
                   ' at that end. The cutter radius is always written.
                   f.Controls("txtFraeserRadius").Text = radius
                   CType(f.Controls("chkAuslaufAnfang"), CheckBox).Checked = anfang <> ""
                   f.Controls("txtAuslaufAnfang").Text = anfang
                   CType(f.Controls("chkAuslaufEnde"), CheckBox).Checked = ende <> ""
                   f.Controls("txtAuslaufEnde").Text = ende
                   CType(f.Controls("OKButton"), Button).PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub ExternalSpurGearIsBlankCutPatternAndBore()
        TestHost.Start()
        Dim dump As String = build("gear_external_spur.xml", "ExternalGear", 0)

        ' The blank's radius of 0.026 m is half the 52 mm tip diameter eA_dk.
        Assert.Contains("circle c=(0,0,0){sgFIXED} r=0.026", feature(dump, "Sketch1"))
        Assert.Contains("dim eA_dk=52", feature(dump, "Sketch1"))
        Assert.Contains("dim eA_lw=20", feature(dump, "Extrude1"))
        ' chamfer, flank, root (9 points), flank, chamfer, closed over 0.55 * d_a
        Dim profile As String = feature(dump, "Sketch2")
        Assert.Contains("line (-0.002813,0.025847,0)-(-0.002486,0.025579,0)", profile)
        Assert.Contains("spline 9 points (-0.001154,0.022646,0)", profile)
        Assert.Contains("line (0.002486,0.025579,0)-(0.002813,0.025847,0)", profile)
        ' The closing spline peaks at 0.55 * 52 mm = 28.6 mm, the 0.0286 of its middle point.
        Assert.Contains("spline 3 points (-0.002813,0.025847,0) (0,0.0286,0) (0.002813,0.025847,0)", profile)
        Dim cut As String = feature(dump, "Cut-Extrude1")
        Assert.Contains("depth1=0.02", cut)
        Assert.Contains("dim eA_b=20", cut)
        Assert.Contains("type=""ExternalGear""", cut)
        ' 24 teeth give the pattern angle eA_Winkel = 360 / 24 = 15 degrees.
        Assert.Contains("seeds=Cut-Extrude1 axis=Axis1 count=24", feature(dump, "CirPattern1"))
        Assert.Contains("dim eA_Anz=24", dump)
        Assert.Contains("dim eA_Winkel=15", dump)
        Assert.Contains("dim eA_di=20", feature(dump, "Sketch3"))
        ' End condition 1 is through all, so the bore goes through the whole blank.
        Assert.Contains("end1=1", feature(dump, "Cut-Extrude2"))
        ' With nothing selected, no dialog is shown.
        Assert.Empty(Dialogs)
    End Sub

    <Fact>
    Public Sub HelicalGearIsSweptAlongTheHelixWithToolIndex2RootArcs()
        TestHost.Start()
        Dim dump As String = build("gear_external_helical.xml", "ExternalGear", 0)

        ' root of tool_index 2: two arcs of rho_ao * m = 0.9 mm through the start (0, 15.5) and end
        ' (-1.1247, 16.5406) of the constructed involute and their mirror images; centres from
        ' getMittelpunkt, (-X, Y) on the FL1 side
        Dim profile As String = feature(dump, "Sketch2")
        Assert.Contains("arc c=(-0.000242,0.016367,0) start=(-0.001125,0.016541,0) end=(0,0.0155,0) r=0.0009 dir=1", profile)
        Assert.Contains("arc c=(0.000242,0.016367,0) start=(0,0.0155,0) end=(0.001125,0.016541,0) r=0.0009 dir=1", profile)
        Assert.DoesNotContain("spline 9 points", profile)
        Assert.Contains("spline 3 points (-0.003049,0.019766,0) (0,0.021742,0) (0.003049,0.019766,0)", profile)
        ' The helix numbers below work out as 24.2764 mm * 17 = 412.6988 mm, shown as 0.412699 m,
        ' and a height of 0.01624 m / 1.015 = 16 mm face width.
        Assert.Contains("dim eA_dspi=35.1994", feature(dump, "Sketch3"))
        ' pitch p_x * z = 24.2764 * 17 mm, height b * 1.015, left hand
        Assert.Contains("clockwise=False height=0.01624 pitch=0.412699", feature(dump, "Helix1"))
        Assert.Contains("sketch=Sketch2 path=Helix1", feature(dump, "Cut-Sweep1"))
        Assert.Contains("type=""ExternalGear""", feature(dump, "Cut-Sweep1"))
        Assert.Contains("seeds=Cut-Sweep1 axis=Axis1 count=17", feature(dump, "CirPattern1"))
        ' 360 / 17 = 21.176471 degrees between teeth.
        Assert.Contains("dim eA_Winkel=21.176471", dump)
        ' No second extruded cut follows the helical sweep.
        Assert.Equal("", feature(dump, "Cut-Extrude2"))
    End Sub

    <Fact>
    Public Sub InternalGearIsARingWithTheGapsClosedInTheBore()
        TestHost.Start()
        Dim dump As String = build("gear_internal.xml", "InternalGear", 1)

        Dim blankSketch As String = feature(dump, "Sketch1")
        Assert.Contains("circle c=(0,0,0){sgFIXED} r=0.058", blankSketch)
        ' The outer circle's 0.075 m radius is half of eA_di = 150 mm; the fixed circle at 58 mm
        ' is the other edge of the ring.
        Assert.Contains("circle c=(0,0,0) r=0.075", blankSketch)
        Assert.Contains("dim eA_di=150", blankSketch)
        Assert.Contains("line (0.00212,0.057961,0)-(-0.00212,0.057961,0)", feature(dump, "Sketch2"))
        Assert.Contains("count=60", feature(dump, "CirPattern1"))
        ' An internal gear gets no bore cut.
        Assert.Equal("", feature(dump, "Cut-Extrude2"))
    End Sub

    <Fact>
    Public Sub GearsOneToFourOfPairsAndTrains()
        ' MnuPartSpurgear1-4 dispatch on the result file's type and pass the gear's index.
        For Each c In {({"gear_pair.xml", "GearPair", "0", "20"}), ({"gear_pair.xml", "GearPair", "1", "41"}),
                       ({"gear_planetary.xml", "PlanetaryGearTrain", "0", "17"}), ({"gear_planetary.xml", "PlanetaryGearTrain", "1", "20"}),
                       ({"gear_planetary.xml", "PlanetaryGearTrain", "2", "57"}), ({"gear_train4.xml", "GearTrain4", "0", "18"}),
                       ({"gear_train4.xml", "GearTrain4", "1", "27"}), ({"gear_train4.xml", "GearTrain4", "2", "22"}),
                       ({"gear_train4.xml", "GearTrain4", "3", "35"})}
            ' Each case restarts the host, so every gear is built in a fresh session.
            TestHost.Start()
            IO.File.Copy(Data(c(0)), Allgemeines.calcfile, True)
            ' The copied sample must report the expected calculation type before it is built.
            Assert.Equal(c(1), XML.GetCalcType())
            Dim dump As String = build(c(0), c(1), CShort(c(2)))
            Assert.Contains("count=" & c(3), feature(dump, "CirPattern1"))
            Assert.Contains("type=""" & c(1) & """", feature(dump, "Cut-Extrude1"))
            ' the ring gear of the planetary train is internal: a ring blank, no bore cut
            Assert.Equal(c(3) = "57", feature(dump, "Sketch1").Contains("dim eA_di=100"))
        Next
    End Sub

    <Fact>
    Public Sub RackPinionIsAnExternalGear()
        TestHost.Start()
        Dim dump As String = build("gear_rack.xml", "GearRack", 0)

        ' The pinion is built as an ordinary external gear with a 44 mm tip diameter.
        Assert.Contains("dim eA_dk=44", dump)
        Assert.Contains("count=20", feature(dump, "CirPattern1"))
        Assert.Contains("type=""GearRack""", feature(dump, "Cut-Extrude1"))
    End Sub

    <Fact>
    Public Sub RackIsABarWithZPlusOneGaps()
        TestHost.Start()
        Dim dump As String = build("gear_rack.xml", "GearRack", 1)

        ' The bar is 0.188496 m long, 30 times the 0.006283 m spacing of the linear pattern below,
        ' which cuts 31 gaps along it.
        Assert.Contains("line (0,0.02,0)-(0.188496,0.02,0)", feature(dump, "Sketch1"))
        ' the gap at |a| + a_GearRack = 38 mm above the pinion frame's reference line: tips on
        ' the bar's top (20 mm), root at 15.5 mm, closed 1.8 mm above the top
        Dim profile As String = feature(dump, "Sketch2")
        Assert.Contains("spline 4 points (-0.002299,0.02,0)", profile)
        Assert.Contains("(0,0.0155,0)", profile)
        Assert.Contains("spline 3 points (-0.002299,0.02,0) (0,0.0218,0) (0.002299,0.02,0)", profile)
        Assert.Contains("type=""GearRack""", feature(dump, "Cut-Extrude1"))
        ' A rack uses a linear pattern along Axis1, not a circular one.
        Assert.Contains("seeds=Cut-Extrude1 direction=Axis1 count=31 spacing=0.006283", feature(dump, "LPattern1"))
    End Sub

    <Fact>
    Public Sub ZahnwelleShaft()
        TestHost.Start()
        Dim dump As String = build("gear_zahnwelle.xml", "Zahnwelle", 0)

        Assert.Contains("dim eA_dk=24.75", dump)
        Assert.Contains("count=18", feature(dump, "CirPattern1"))
        Assert.Contains("dim eA_di=8", feature(dump, "Sketch3"))
        Assert.Contains("type=""Zahnwelle""", feature(dump, "Cut-Extrude1"))
    End Sub

    <Fact>
    Public Sub ZahnwelleHub()
        TestHost.Start()
        Dim dump As String = build("gear_zahnwelle.xml", "Zahnwelle", 1)

        ' The hub is a ring like the internal gear; its gaps are closed by a straight line in
        ' Sketch2.
        Assert.Contains("circle c=(0,0,0) r=0.0225", feature(dump, "Sketch1"))
        Assert.Contains("line (0.001304,0.011174,0)-(-0.001304,0.011174,0)", feature(dump, "Sketch2"))
        Assert.Contains("count=18", feature(dump, "CirPattern1"))
    End Sub

    <Fact>
    Public Sub DatumPlaneStraightWithRunOutAtBothEnds()
        TestHost.Start()
        blank("Front Plane", "Top Plane", "Right Plane")
        ' Queues the answer for the frmOffset form the builder opens: cutter radius 12 mm, 5 mm
        ' run-out at the start and 4 mm at the end.
        Answer(runOut("12", "5", "4"))
        Dim dump As String = build("gear_external_spur.xml", "ExternalGear", 0)

        Assert.Equal(lang.getText("offset_title") & ": frmOffset", Dialogs.Single())
        ' The form's open flag is cleared again after OK.
        Assert.False(SW.bfrmOffset)
        ' The start plane lies 5 mm, the start run-out, from the selected plane.
        Assert.Contains("ref=Front Plane distance=0.005", feature(dump, "Plane1"))
        ' the end plane is measured from the selected plane too, not from the start plane
        Assert.Contains("ref=Front Plane distance=-0.024", feature(dump, "Plane2"))
        ' the cut runs b + auslauf2 forward and auslauf1 back
        Assert.Contains("sd=False flip=False dir=False end1=0 end2=0 depth1=0.024 depth2=0.005", feature(dump, "Cut-Extrude1"))
        ' run-out: the gap on Plane1 revolved a quarter turn about a line one cutter radius
        ' (12 mm) above the root's middle (21.5 mm)
        Assert.Contains("line (-0.012,0.0335,0){sgFIXED}-(0.012,0.0335,0){sgFIXED} construction", feature(dump, "Sketch3"))
        ' The revolve line at 33.5 mm is 21.5 mm + 12 mm, and it is sketched on the start plane.
        Assert.Contains("plane=Plane1", feature(dump, "Sketch3"))
        ' 1.570796 rad is pi / 2. The start revolve runs reversed and the end revolve on Plane2
        ' runs forward.
        Assert.Contains("angle=1.570796 reverse=True", feature(dump, "Cut-Revolve1"))
        Assert.Contains("plane=Plane2", feature(dump, "Sketch4"))
        Assert.Contains("angle=1.570796 reverse=False", feature(dump, "Cut-Revolve2"))
        ' The patterns follow feature order: both revolves first, then the extruded gap as
        ' CirPattern3.
        Assert.Contains("seeds=Cut-Revolve1 axis=Axis1 count=24", feature(dump, "CirPattern1"))
        Assert.Contains("seeds=Cut-Revolve2 axis=Axis1 count=24", feature(dump, "CirPattern2"))
        Assert.Contains("seeds=Cut-Extrude1 axis=Axis1 count=24", feature(dump, "CirPattern3"))
    End Sub

    <Fact>
    Public Sub DatumPlaneHelicalWithRunOutAtTheStart()
        TestHost.Start()
        ' Here the gear lies on Top Plane, with its axis through Front and Right Plane.
        blank("Top Plane", "Front Plane", "Right Plane")
        Answer(runOut("12", "5", ""))
        Dim dump As String = build("gear_external_helical.xml", "ExternalGear", 0)

        ' the gap lies on the sketch's +y, where the run-out profiles of OffsetSplines are
        Assert.Contains("spline 4 points (-0.003049,0.019766,0)", feature(dump, "Sketch2"))
        ' Helix1 covers only the 5 mm start run-out and begins at pi rad; the full sweep later
        ' follows Helix2.
        Assert.Contains("height=0.005 pitch=0.412699 startAngle=3.141593", feature(dump, "Helix1"))
        Assert.Contains("path=Helix1 twist=3", feature(dump, "Cut-Sweep1"))
        Assert.Contains("spline 13 points", feature(dump, "3DSketch1"))
        ' The run-out gap is a loft guided by the 13-point 3D spline.
        Assert.Contains("guides=3DSketch1", feature(dump, "Cut-Loft1"))
        ' each gap point is turned by its angle from the axis, asin(x / radius)
        Assert.Contains("spline 3 points (0.004031,0.0125,-0.027138) (0.007038,0.010757,-0.026584) (0.009926,0.0125,-0.025577)", feature(dump, "3DSketch2"))
        ' The run-out loft and the run-out sweep are each patterned 17 times before the main sweep
        ' is cut.
        Assert.Contains("seeds=Cut-Loft1 axis=Axis1 count=17", feature(dump, "CirPattern1"))
        Assert.Contains("seeds=Cut-Sweep1 axis=Axis1 count=17", feature(dump, "CirPattern2"))
        Assert.Contains("sketch=Sketch2 path=Helix2", feature(dump, "Cut-Sweep2"))
        Assert.Contains("type=""ExternalGear""", feature(dump, "Cut-Sweep2"))
        Assert.Contains("seeds=Cut-Sweep2 axis=Axis1 count=17", feature(dump, "CirPattern3"))
    End Sub

    <Fact>
    Public Sub PlanarFaceOfAnExistingBody()
        TestHost.Start()
        blank("Front Plane", "Top Plane", "Right Plane")
        ' Selecting a face of the cylinder replaces the plane-and-axis selection made by blank.
        App.ActiveDoc.Extension.SelectByID2("Face2@Extrude1", "FACE", 0, 0, 0, False, 0, Nothing, 0)
        ' A radius of 0 is accepted when there is no run-out.
        Answer(runOut("0", "", ""))
        Dim dump As String = build("gear_external_spur.xml", "ExternalGear", 0)

        Assert.Equal(lang.getText("offset_title") & ": frmOffset", Dialogs.Single())
        ' the gear axis comes from the body's cylindrical face, the profile sits on the face
        Assert.Contains("face=Face3@Extrude1", feature(dump, "Axis2"))
        ' The profile sketch sits on the selected face itself.
        Assert.Contains("plane=Face2@Extrude1 in=Cut-Extrude1", feature(dump, "Sketch2"))
        Assert.Contains("spline 9 points (-0.001154,0.022646,0)", feature(dump, "Sketch2"))
        Assert.Contains("type=""ExternalGear""", feature(dump, "Cut-Extrude1"))
        Assert.Contains("seeds=Cut-Extrude1 axis=Axis2 count=24", feature(dump, "CirPattern1"))
        ' Without a run-out, no offset plane is created.
        Assert.Equal("", feature(dump, "Plane1"))
    End Sub

    <Fact>
    Public Sub RunOutAtTheEndAndCancel()
        TestHost.Start()
        blank("Front Plane", "Top Plane", "Right Plane")
        ' Run-out only at the end this time.
        Answer(runOut("12", "", "4"))
        Dim dump As String = build("gear_external_spur.xml", "ExternalGear", 0)

        ' end plane at b + auslauf2 on the far side, cut one way over b + auslauf2
        Assert.Contains("ref=Front Plane distance=-0.024", feature(dump, "Plane1"))
        ' sd=True gives a single-direction cut of 20 + 4 = 24 mm and nothing backwards, since the
        ' start has no run-out.
        Assert.Contains("sd=True flip=False dir=False end1=0 end2=0 depth1=0.024 depth2=0", feature(dump, "Cut-Extrude1"))
        ' Only the end plane gets a revolve, and it runs forward.
        Assert.Contains("angle=1.570796 reverse=False", feature(dump, "Cut-Revolve1"))
        Assert.Contains("seeds=Cut-Revolve1", feature(dump, "CirPattern1"))

        ' a radius of 0 with a run-out is refused and the form stays open; Cancel builds nothing
        TestHost.Start()
        ' A fresh host and blank for the second case.
        blank("Front Plane", "Top Plane", "Right Plane")
        Answer(New Action(Of Form)(Sub(f)
                                       f.Controls("txtFraeserRadius").Text = "0"
                                       CType(f.Controls("chkAuslaufAnfang"), CheckBox).Checked = True
                                       ' The click is posted with BeginInvoke, so it runs from the
                                       ' form's message loop after the callback returns.
                                       f.BeginInvoke(New MethodInvoker(AddressOf CType(f.Controls("OKButton"), Button).PerformClick))
                                   End Sub), "OK", New Action(Of Form)(Sub(f) CType(f.Controls("Cancel_Button"), Button).PerformClick()))
        ' The three answers are used in order: the form filled with an invalid radius, "OK" for
        ' the rejection message, then Cancel on the form, which is still open.
        dump = build("gear_external_spur.xml", "ExternalGear", 0)
        ' Three dialogs are recorded; the second, Dialogs(1), is the rejection message.
        Assert.Equal(3, Dialogs.Count)
        Assert.Contains(lang.getText("offset_ungueltig"), Dialogs(1))
        ' Cancel sets SW.abbruch and the build stops, so no profile sketch exists.
        Assert.True(SW.abbruch)
        Assert.Equal("", feature(dump, "Sketch2"))
    End Sub

    <Fact>
    Public Sub UpdateInPlaceTakesTheNewData()
        TestHost.Start()
        build("gear_external_spur.xml", "ExternalGear", 0)
        ' The gear cut of the existing part is selected and Yes is answered to the adapt question,
        ' so the next build updates Part1 instead of making a new part.
        App.ActiveDoc.Extension.SelectByID2("Cut-Extrude1", "BODYFEATURE", 0, 0, 0, False, 0, Nothing, 0)
        Answer("Yes")
        Dim dump As String = build("gear_pair.xml", "GearPair", 0)

        ' The text after the first ": " of the single dialog must be the translated adapt
        ' question.
        Assert.Equal(lang.getText("txt_bauteil_anpassen"), Dialogs.Single().Substring(Dialogs.Single().IndexOf(": ") + 2))
        Assert.StartsWith("document Part1 ", dump)
        Dim profile As String = feature(dump, "Sketch2")
        ' The pair's profile is four splines and no lines, unlike the spur sample with its chamfer
        ' lines.
        Assert.Equal(4, Regex.Matches(profile, "^  spline", RegexOptions.Multiline).Count)
        Assert.DoesNotContain("  line ", profile)
        Assert.Contains("(0,0.02625,0)", profile)
        Assert.Contains("dim eA_dk=66", dump)
        Assert.Contains("dim eA_lw=30", dump)
        Assert.Contains("dim eA_b=30", dump)
        Assert.Contains("dim eA_Anz=20", dump)
        Assert.Contains("dim eA_Winkel=18", dump)
        Assert.Contains("dim eA_di=25", dump)
        ' Only one attribute remains after the update, and it carries the new type.
        Assert.Single(Regex.Matches(dump, "attribute "))
        Assert.Contains("type=""GearPair""", feature(dump, "Cut-Extrude1"))
    End Sub

    <Fact>
    Public Sub ResultOfAnotherTypeBuildsNothing()
        TestHost.Start()
        ' A GearPair result requested as ExternalGear is refused.
        Assert.False(load("gear_pair.xml", "ExternalGear", 0))
        Assert.Null(App.ActiveDoc)
        Assert.Equal(lang.getText("txt_readError"), Allgemeines.readErrorText)
        ' The text must differ from its key, so the translation was actually found.
        Assert.NotEqual("txt_readError", Allgemeines.readErrorText)
    End Sub

    <Fact>
    Public Sub SetDataNeedsTheGearAndItsWholeGap()
        Dim doc As New XmlDocument()
        doc.Load(Data("gear_external_spur.xml"))
        Dim g As New ClGear
        ' This sample gives nothing for gear index 1, and a failed call leaves XML_Data and type
        ' Nothing.
        Assert.False(g.SetData(doc, 1))
        Assert.Null(g.XML_Data)
        Assert.Null(g.type)

        ' Emptying the FU element makes index 0 fail as well.
        doc.SelectSingleNode("//FU").RemoveAll()
        Assert.False(g.SetData(doc, 0))
        Assert.Null(g.XML_Data)

        ' Reloads the file because RemoveAll changed the document in memory.
        doc.Load(Data("gear_external_spur.xml"))
        Assert.True(g.SetData(doc, 0))
        Assert.Same(doc, g.XML_Data)
        Assert.Equal({4, 9, 4}, {g.FL1length, g.FUlength, g.FL2length})
        ' FUlength / 2 = 9 / 2 = 4.5 is a Double. Used as an index, VB rounds it to even, giving
        ' 4: the middle of the nine root points, at the 21.5 mm root.
        Assert.Equal(21.5, g.FUarray(g.FUlength / 2).y)
        Assert.Equal("ExternalGear", g.type)
    End Sub

    <Fact>
    Public Sub ValuesAreReadWithADecimalPointWhateverTheCulture()
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' German culture uses a comma as decimal separator, so "12.5" would be misread if values
        ' were parsed with the current culture.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Dim doc As New XmlDocument()
            doc.Load(Data("gear_external_helical.xml"))
            CType(doc.SelectSingleNode("//Geometrie"), XmlElement).SetAttribute("beta", "12.5")
            Dim g As New ClGear
            Assert.True(g.SetData(doc, 0))
            Assert.Equal(12.5, g.beta)
            Assert.Equal(24.2764, g.p_x)
            Assert.True(g.schraegungsrichtung)
            Assert.Equal(15.4997, g.StartKonstruierteEvolvente.y)
            ' texts the production table shows as "---" when missing stay Nothing
            Assert.Null(g.material_name)
        Finally
            ' Restored in Finally, so later tests on this thread keep their culture.
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub VerticalLinesAreParallelAndOneAtXZeroIsNoXAxis()
        Dim vertikal1 As New ClLine(New ClGearPoint(1, 0), New ClGearPoint(1, 5))
        Dim vertikal2 As New ClLine(New ClGearPoint(2, 0), New ClGearPoint(2, 5))
        Dim yAchse As New ClLine(New ClGearPoint(0, 0), New ClGearPoint(0, 5))
        Dim xAchse As New ClLine(New ClGearPoint(0, 0), New ClGearPoint(5, 0))
        Dim schraeg As New ClLine(New ClGearPoint(0, 2), New ClGearPoint(4, 6))
        ' Two vertical lines are parallel and have no intersection.
        Assert.Null(vertikal1.intersection(vertikal2))
        ' A vertical line through x = 0 must not count as equal to the x-axis.
        Assert.False(yAchse.equalTo(xAchse))
        ' The slanted line is y = x + 2, so it meets x = 0 at (0, 2).
        Dim p As ClGearPoint = yAchse.intersection(schraeg)
        Assert.Equal({0.0, 2.0}, {p.xCoord, p.yCoord})
        p = xAchse.intersection(yAchse)
        Assert.Equal({0.0, 0.0}, {p.xCoord, p.yCoord})
    End Sub

End Class
