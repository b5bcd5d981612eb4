Imports SldWorks
Imports SwConst
Imports System.Xml
Imports SWSKAddin.ClShaft

Partial Module SW

    ''' <summary>
    ''' One line of a half-section, start and end in metres (x along the shaft axis, y the radius),
    ''' with the id of its segment and its kind: "Stirn" (end face), "Stufe" (step where the next
    ''' segment starts with another diameter), "Mantel" (the segment's outline, a cone when its
    ''' diameters differ) or "Achse" (on the axis, closing the section).
    ''' </summary>
    Private Class WellenLinie
        Public x1, y1, x2, y2 As Double
        Public id As Integer
        Public typ As String
    End Class

    ''' <summary>
    ''' The closed half-sections of the global shaft's outer contour, or with bohrung = True of its
    ''' bore. The segments follow each other from x = 0. Hollow segments with both diameters 0 are
    ''' stretches without bore, so the bore may give several sections or none.
    ''' </summary>
    Private Function wellenKontur(ByVal bohrung As Boolean) As List(Of WellenLinie)
        Dim linien As New List(Of WellenLinie)
        Dim segmente As New List(Of ClSegment)
        Dim i As Integer
        Dim x As Double = 0
        Dim xStart As Double
        Dim rVorher As Double
        Dim seg As ClSegment

        If bohrung Then
            For i = 0 To shaft.CountHollowSegments - 1
                segmente.Add(shaft.GetHollowSegment(i))
            Next
        Else
            For i = 0 To shaft.CountSegments - 1
                segmente.Add(shaft.GetSegment(i))
            Next
        End If

        i = 0
        Do While i < segmente.Count
            If segmente(i).SegD1 = 0 And segmente(i).SegD2 = 0 Then
                x = x + segmente(i).SegLength / 1000
                i = i + 1
                Continue Do
            End If
            ' A section runs over the following segments up to one without diameter.
            xStart = x
            Dim idStart As Integer = segmente(i).Segx
            rVorher = 0
            Do While i < segmente.Count
                seg = segmente(i)
                If seg.SegD1 = 0 And seg.SegD2 = 0 Then Exit Do
                If seg.SegD1 / 2000 <> rVorher Then
                    linien.Add(neueLinie(x, rVorher, x, seg.SegD1 / 2000, seg.Segx, If(x = xStart, "Stirn", "Stufe")))
                End If
                linien.Add(neueLinie(x, seg.SegD1 / 2000, x + seg.SegLength / 1000, seg.SegD2 / 2000, seg.Segx, "Mantel"))
                x = x + seg.SegLength / 1000
                rVorher = seg.SegD2 / 2000
                i = i + 1
            Loop
            If rVorher > 0 Then
                linien.Add(neueLinie(x, rVorher, x, 0, segmente(i - 1).Segx, "Stirn"))
            End If
            linien.Add(neueLinie(x, 0, xStart, 0, idStart, "Achse"))
        Loop
        Return linien
    End Function

    Private Function neueLinie(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal id As Integer, ByVal typ As String) As WellenLinie
        Dim linie As New WellenLinie
        linie.x1 = x1
        linie.y1 = y1
        linie.x2 = x2
        linie.y2 = y2
        linie.id = id
        linie.typ = typ
        Return linie
    End Function

    ''' <summary>
    ''' Draws the shaft's half-section into the open sketch and records its lines in xmlDoc.
    ''' </summary>
    Public Sub makeSkizzeWelle(ByRef part As ModelDoc2, ByRef xmlDoc As System.Xml.XmlDocument)
        skizzeZeichnen(part, xmlDoc, "Welle", wellenKontur(False))
    End Sub

    ''' <summary>
    ''' Draws the bore's half-sections into the open sketch and records their lines in xmlDoc.
    ''' </summary>
    Public Sub makeSkizzeBohrung(ByRef part As ModelDoc2, ByRef xmlDoc As System.Xml.XmlDocument)
        skizzeZeichnen(part, xmlDoc, "Bohrung", wellenKontur(True))
    End Sub

    ''' <summary>
    ''' Draws the lines and appends to the Segmente root one Skizze element (art, the sketch's name)
    ''' with a Linie element per line: the host's name of the line, its segment id and kind, in
    ''' drawing order. swShaftChange finds the lines again by these names.
    ''' </summary>
    Private Sub skizzeZeichnen(ByRef part As ModelDoc2, ByRef xmlDoc As System.Xml.XmlDocument, ByVal art As String, ByVal linien As List(Of WellenLinie))
        Dim skizze As Sketch
        Dim line As SketchLine
        Dim skizzeNode As XmlElement
        Dim linieNode As XmlElement

        If Val(sldwversion) < 17 Then
            skizze = part.GetActiveSketch2()
        Else
            skizze = part.SketchManager.ActiveSketch
        End If
        skizzeNode = xmlDoc.CreateElement("Skizze")
        skizzeNode.SetAttribute("art", art)
        skizzeNode.SetAttribute("name", skizze.Name)

        For Each linie As WellenLinie In linien
            If Val(sldwversion) < 16 Then
                line = part.CreateLine2(linie.x1, linie.y1, 0, linie.x2, linie.y2, 0)
            Else
                line = part.SketchManager.CreateLine(linie.x1, linie.y1, 0, linie.x2, linie.y2, 0)
            End If
            linieNode = xmlDoc.CreateElement("Linie")
            linieNode.SetAttribute("name", line.GetName())
            linieNode.SetAttribute("id", CStr(linie.id))
            linieNode.SetAttribute("typ", linie.typ)
            skizzeNode.AppendChild(linieNode)
        Next
        xmlDoc.DocumentElement.AppendChild(skizzeNode)
    End Sub

    ''' <summary>
    ''' Moves the lines of the selected shaft's sketches (shaft and bore) to the global shaft's
    ''' data. The lines are found through the line data stored on the revolve (GALBEDOR_LinienXML).
    ''' shaftData and bohrungenDaten hold the segments stored on the part, i.e. the shape the part
    ''' shows now; that shape is compared line by line through the stored line data, so the arrays
    ''' are not read here. Returns False, leaving the part unchanged, when there are no line data or
    ''' the new data give other lines (another count of segments, a step or bore more or less) or a
    ''' line or sketch is no longer found; swshaft then builds a new part.
    ''' </summary>
    Public Function swShaftChange(ByRef app As SldWorks.SldWorks, ByRef part As ModelDoc2, ByRef feature As Feature, ByRef shaftData As Object, ByRef bohrungenDaten As Object) As Boolean
        Dim attDef As AttributeDef
        Dim att As SldWorks.Attribute = Nothing
        Dim ent As Object = feature
        Dim linienXML As New XmlDocument
        Dim skizzeNode As XmlNode
        Dim i As Integer
        Dim kontur As New Dictionary(Of String, List(Of WellenLinie))

        Try
            attDef = app.DefineAttribute("GALBEDOR_LinienXML")
            attDef.AddParameter("GALBEDOR_Linien", swParamType_e.swParamTypeString, 0, 0)
            attDef.Register()
            i = 0
            Do Until Not att Is Nothing Or i >= 100
                att = ent.FindAttribute(attDef, i)
                i = i + 1
            Loop
            If att Is Nothing Then Return False
            linienXML.XmlResolver = Nothing
            linienXML.LoadXml(att.GetParameter("GALBEDOR_Linien").GetStringValue())

            kontur("Welle") = wellenKontur(False)
            kontur("Bohrung") = wellenKontur(True)
            For Each art As String In kontur.Keys
                skizzeNode = linienXML.SelectSingleNode("/Segmente/Skizze[@art='" & art & "']")
                If skizzeNode Is Nothing Then
                    If kontur(art).Count > 0 Then Return False
                ElseIf Not linienPassen(skizzeNode.SelectNodes("Linie"), kontur(art)) Then
                    Return False
                End If
            Next

            ' First only look for every line, then move them, so a missing line changes nothing.
            For Each nurPruefen As Boolean In {True, False}
                For Each art As String In kontur.Keys
                    skizzeNode = linienXML.SelectSingleNode("/Segmente/Skizze[@art='" & art & "']")
                    If Not skizzeNode Is Nothing Then
                        If Not skizzeAnpassen(part, skizzeNode, kontur(art), nurPruefen) Then Return False
                    End If
                Next
            Next
            part.EditRebuild3()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when the stored lines are the new lines in count, order, segment id and kind.
    ''' </summary>
    Private Function linienPassen(ByVal linieNodes As XmlNodeList, ByVal linien As List(Of WellenLinie)) As Boolean
        If linieNodes.Count <> linien.Count Then Return False
        For i As Integer = 0 To linien.Count - 1
            If getAttrValue(linieNodes(i), "id") <> CStr(linien(i).id) Or getAttrValue(linieNodes(i), "typ") <> linien(i).typ Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Opens the sketch named in skizzeNode and finds its stored lines by name; unless nurPruefen,
    ''' moves each line's end points to the new line. Closes the sketch again. False when the sketch
    ''' or a line is missing.
    ''' </summary>
    Private Function skizzeAnpassen(ByRef part As ModelDoc2, ByVal skizzeNode As XmlNode, ByVal linien As List(Of WellenLinie), ByVal nurPruefen As Boolean) As Boolean
        Dim skizze As Sketch
        Dim nachName As New Dictionary(Of String, Object)
        Dim linieNodes As XmlNodeList = skizzeNode.SelectNodes("Linie")
        Dim seg As Object = Nothing
        Dim gefunden As Boolean = True

        part.ClearSelection2(True)
        If Not part.Extension.SelectByID2(getAttrValue(skizzeNode, "name"), "SKETCH", 0, 0, 0, False, 0, Nothing, 0) Then Return False
        part.EditSketch()
        skizze = part.GetActiveSketch2
        For Each seg In skizze.GetSketchSegments
            nachName(seg.GetName()) = seg
        Next
        For i As Integer = 0 To linien.Count - 1
            If Not nachName.TryGetValue(getAttrValue(linieNodes(i), "name"), seg) Then
                gefunden = False
                Exit For
            End If
            If Not nurPruefen Then
                seg.GetStartPoint2().SetCoords(linien(i).x1, linien(i).y1, 0)
                seg.GetEndPoint2().SetCoords(linien(i).x2, linien(i).y2, 0)
            End If
        Next
        part.SketchManager.InsertSketch(True)
        part.ClearSelection2(True)
        Return gefunden
    End Function

End Module
