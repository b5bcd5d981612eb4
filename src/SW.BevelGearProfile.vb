' Turns the precomputed curve point sets for one bevel gear tooth index into a planar SolidWorks
' sketch. profilerzeugenBevelgear first draws up to eight splines in a temporary 3D sketch from
' the Allgemeines.bevelgear point arrays for index i, scaling millimetres to metres. It then
' builds a reference plane through three spline points, opens a 2D sketch on that plane, converts
' the splines into it and suppresses the 3D sketch. The steps must run in this order, because both
' the plane and the conversion depend on the splines and on the current selection.
Partial Module SW

    ''' <summary>
    ''' Returns the 2D sketch on the new plane. i picks which entry of each Allgemeines.bevelgear
    ''' point array is used, and part receives the plane and both sketches.
    ''' </summary>
    Public Function profilerzeugenBevelgear(ByRef i As Integer, ByRef part As SldWorks.ModelDoc2) As SldWorks.Sketch
        Dim callout As SldWorks.Callout
        Dim ebenenName As String
        Dim pointCount As Integer
        Dim Mark As Integer
        Dim modelDocExtension As SldWorks.ModelDocExtension
        Dim punkte As Point3D
        Dim multiSegSplinePunkteArray() As Point3D
        Dim multiSegSplinePunkte3D() As Double
        Dim profile As SldWorks.Sketch
        Dim newSketch As SldWorks.Sketch = Nothing
        Dim sketchManager As SldWorks.SketchManager
        ' Slots 0 to 7 keep a fixed curve order, from the left side through the tip patch and the
        ' right side, with the patch last. Slots 1 and 5 stay Nothing when no protuberance exists.
        ' Later code indexes slots 2, 4 and 7 directly, so the order must not change.
        Dim multiSegSplineArray(7) As SldWorks.SketchSpline
        Dim punktNr As Integer
        Dim index As Integer

        modelDocExtension = Nothing
        callout = Nothing
        pointCount = 0
        ebenenName = ""

        Dim selData As SldWorks.SelectData
        Dim selectionMgr As SldWorks.SelectionMgr = part.SelectionManager
        selData = selectionMgr.CreateSelectData
        sketchManager = part.SketchManager
        ' Opens the 3D sketch that holds the construction splines; newSketch keeps it so it can be
        ' selected by name and suppressed at the end.
        sketchManager.Insert3DSketch(True)
        newSketch = sketchManager.ActiveSketch

        ' Kurven erzeugen
        ' Kopfkreislinie erzeugen

        multiSegSplinePunkteArray = Allgemeines.bevelgear.kopfabrundungLeftPunkteArray(i)
        ' Flattens the points into x,y,z triples and divides by 1000, because the point data is in
        ' millimetres while the SolidWorks API works in metres; a point at (12.5, 0, 40) mm
        ' becomes 0.0125, 0, 0.04. Only the protuberance arrays are checked for Nothing, so a
        ' Nothing array here raises an exception at .Length.
        pointCount = multiSegSplinePunkteArray.Length
        ReDim multiSegSplinePunkte3D(pointCount * 3 - 1)
        For punktNr = 0 To pointCount - 1
            punkte = multiSegSplinePunkteArray(punktNr)
            multiSegSplinePunkte3D(punktNr * 3) = punkte.x / 1000
            multiSegSplinePunkte3D(punktNr * 3 + 1) = punkte.y / 1000
            multiSegSplinePunkte3D(punktNr * 3 + 2) = punkte.z / 1000
        Next punktNr
        multiSegSplineArray(0) = sketchManager.CreateSpline2(multiSegSplinePunkte3D, True)

        ' Protuberanzgerade erstellen wenn vorhanden ansonsten überspringen und nächste Kurve erzeugen
        multiSegSplinePunkteArray = Allgemeines.bevelgear.protuberanzgeradeLeftPunkteArray(i)
        ' Protuberance arrays are optional; when one is Nothing, slot 1 stays empty and the
        ' selection loop below skips it.
        If Not (multiSegSplinePunkteArray Is Nothing) Then
            pointCount = multiSegSplinePunkteArray.Length
            ReDim multiSegSplinePunkte3D(pointCount * 3 - 1)
            For punktNr = 0 To pointCount - 1
                punkte = multiSegSplinePunkteArray(punktNr)
                multiSegSplinePunkte3D(punktNr * 3) = punkte.x / 1000
                multiSegSplinePunkte3D(punktNr * 3 + 1) = punkte.y / 1000
                multiSegSplinePunkte3D(punktNr * 3 + 2) = punkte.z / 1000
            Next punktNr
            multiSegSplineArray(1) = sketchManager.CreateSpline2(multiSegSplinePunkte3D, True)
        End If

        'Hauptschneide erzeugen
        multiSegSplinePunkteArray = Allgemeines.bevelgear.hauptschneideLeftPunkteArray(i)
        pointCount = multiSegSplinePunkteArray.Length
        ReDim multiSegSplinePunkte3D(pointCount * 3 - 1)
        For punktNr = 0 To pointCount - 1
            punkte = multiSegSplinePunkteArray(punktNr)
            multiSegSplinePunkte3D(punktNr * 3) = punkte.x / 1000
            multiSegSplinePunkte3D(punktNr * 3 + 1) = punkte.y / 1000
            multiSegSplinePunkte3D(punktNr * 3 + 2) = punkte.z / 1000
        Next punktNr
        multiSegSplineArray(2) = sketchManager.CreateSpline2(multiSegSplinePunkte3D, True)

        ' Tippbatch kurve erzeugen
        multiSegSplinePunkteArray = Allgemeines.bevelgear.tipPatchPunkteArray(i)
        pointCount = multiSegSplinePunkteArray.Length
        ReDim multiSegSplinePunkte3D(pointCount * 3 - 1)
        For punktNr = 0 To pointCount - 1
            punkte = multiSegSplinePunkteArray(punktNr)
            multiSegSplinePunkte3D(punktNr * 3) = punkte.x / 1000
            multiSegSplinePunkte3D(punktNr * 3 + 1) = punkte.y / 1000
            multiSegSplinePunkte3D(punktNr * 3 + 2) = punkte.z / 1000
        Next punktNr
        multiSegSplineArray(3) = sketchManager.CreateSpline2(multiSegSplinePunkte3D, True)

        ' Hauptschneide rechts erzeugen
        multiSegSplinePunkteArray = Allgemeines.bevelgear.hauptschneideRightPunkteArray(i)
        pointCount = multiSegSplinePunkteArray.Length
        ReDim multiSegSplinePunkte3D(pointCount * 3 - 1)
        For punktNr = 0 To pointCount - 1
            punkte = multiSegSplinePunkteArray(punktNr)
            multiSegSplinePunkte3D(punktNr * 3) = punkte.x / 1000
            multiSegSplinePunkte3D(punktNr * 3 + 1) = punkte.y / 1000
            multiSegSplinePunkte3D(punktNr * 3 + 2) = punkte.z / 1000
        Next punktNr
        multiSegSplineArray(4) = sketchManager.CreateSpline2(multiSegSplinePunkte3D, True)

        ' Protuberanzgerade erstellen wenn sie existiert
        multiSegSplinePunkteArray = Allgemeines.bevelgear.protuberanzgeradeRightPunkteArray(i)
        ' Same optional handling for the right side, where slot 5 may remain Nothing.
        If Not (multiSegSplinePunkteArray Is Nothing) Then
            pointCount = multiSegSplinePunkteArray.Length
            ReDim multiSegSplinePunkte3D(pointCount * 3 - 1)
            For punktNr = 0 To pointCount - 1
                punkte = multiSegSplinePunkteArray(punktNr)
                multiSegSplinePunkte3D(punktNr * 3) = punkte.x / 1000
                multiSegSplinePunkte3D(punktNr * 3 + 1) = punkte.y / 1000
                multiSegSplinePunkte3D(punktNr * 3 + 2) = punkte.z / 1000
            Next punktNr
            multiSegSplineArray(5) = sketchManager.CreateSpline2(multiSegSplinePunkte3D, True)
        End If

        'Kopfkreis
        multiSegSplinePunkteArray = Allgemeines.bevelgear.kopfabrundungRightPunkteArray(i)
        pointCount = multiSegSplinePunkteArray.Length
        ReDim multiSegSplinePunkte3D(pointCount * 3 - 1)
        For punktNr = 0 To pointCount - 1
            punkte = multiSegSplinePunkteArray(punktNr)
            multiSegSplinePunkte3D(punktNr * 3) = punkte.x / 1000
            multiSegSplinePunkte3D(punktNr * 3 + 1) = punkte.y / 1000
            multiSegSplinePunkte3D(punktNr * 3 + 2) = punkte.z / 1000
        Next punktNr
        multiSegSplineArray(6) = sketchManager.CreateSpline2(multiSegSplinePunkte3D, True)

        ' erstellung des patches
        multiSegSplinePunkteArray = Allgemeines.bevelgear.patchPunkteArray(i)

        pointCount = multiSegSplinePunkteArray.Length
        ReDim multiSegSplinePunkte3D(pointCount * 3 - 1)
        For punktNr = 0 To pointCount - 1
            punkte = multiSegSplinePunkteArray(punktNr)
            multiSegSplinePunkte3D(punktNr * 3) = punkte.x / 1000
            multiSegSplinePunkte3D(punktNr * 3 + 1) = punkte.y / 1000
            multiSegSplinePunkte3D(punktNr * 3 + 2) = punkte.z / 1000
        Next punktNr
        multiSegSplineArray(7) = sketchManager.CreateSpline2(multiSegSplinePunkte3D, True)
        ' Calling Insert3DSketch again closes the 3D sketch, so the following point selections and
        ' the plane are made in the part rather than inside the sketch.
        sketchManager.Insert3DSketch(True)

        ' Kurven zeichnungsebene erstellung

        part.ClearSelection2(True)
        ' The plane passes through the last point of each main cutting edge spline (slots 2 and 4)
        ' and a middle point of the patch spline; GetPointCount / 2 gives index 3 for a spline of
        ' 6 points. Each Select4 call appends to the selection after the clear, so exactly these
        ' three points are selected.
        multiSegSplineArray(2).GetPoints2(multiSegSplineArray(2).GetPointCount - 1).Select4(True, selData)

        multiSegSplineArray(4).GetPoints2(multiSegSplineArray(4).GetPointCount - 1).Select4(True, selData)
        multiSegSplineArray(7).GetPoints2(multiSegSplineArray(7).GetPointCount / 2).Select4(True, selData)

        ' Only the new plane's name is kept, because the plane is reselected by name below and a
        ' sketch opens on the selected plane.
        ebenenName = part.CreatePlaneThru3Points3(True).name

        ' AddToDB stays on while the converted entities are added and is switched off again after
        ' the 2D sketch closes.
        sketchManager.AddToDB = True
        modelDocExtension = part.Extension
        modelDocExtension.SelectByID2(ebenenName, "PLANE", 0, 0, 0, False, Mark, callout, 0)
        ' With the plane selected, InsertSketch(True) opens a new 2D sketch on it, and
        ' GetActiveSketch2 must be read while that sketch is still active.
        sketchManager.InsertSketch(True)

        ' Neue Skizze zurückgeben und konstruktionsebene anlegen
        profile = part.GetActiveSketch2

        part.ClearSelection2(True)

        ' Selects every spline that was created and skips empty protuberance slots, so
        ' SketchUseEdge2 converts all existing curves into the 2D sketch in one call.
        For index = 0 To 7
            If Not (multiSegSplineArray(index) Is Nothing) Then
                multiSegSplineArray(index).Select4(True, selData)
            End If
        Next index

        sketchManager.SketchUseEdge2(False)

        ' This second InsertSketch call closes the 2D sketch.
        sketchManager.InsertSketch(True)

        sketchManager.AddToDB = False
        part.ClearSelection2(True)

        ' The 3D sketch is selected by the name of the object captured at the start and then
        ' suppressed, so only the 2D profile stays active in the model. CObj makes the name lookup
        ' late-bound.
        part.Extension.SelectByID2(CObj(newSketch).name, "SKETCH", 0, 0, 0, False, 0, Nothing, 0)
        part.EditSuppress2()

        Return profile
    End Function


End Module
