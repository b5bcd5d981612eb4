' Stand-in for the CAD host (not the real product, no geometry kernel): documents (ModelDoc2, PartDoc)
' and the document extension. A part keeps its feature tree, sketches, dimensions, attributes and
' selection; Dump() prints them (format below).
Imports System.Globalization

Namespace SldWorks

    ''' <summary>A document. Dump() gives one item per line:
    ''' <code>
    ''' document Part1 type=part
    ''' feature Front Plane [RefPlane] origin=(0,0,0) normal=(0,0,1)
    ''' feature Sketch1 [ProfileFeature] plane=Front Plane in=Extrude1
    '''   circle c=(0,0,0){sgFIXED} r=0.026            (segments: line, circle, arc, spline; coordinates in m, 6 decimals)
    '''   dim eA_dk=52                                   (display dimensions: name=value in mm / degrees / count)
    ''' feature Extrude1 [Extrusion] sketch=Sketch1 sd=True dir=True end1=0 end2=0 depth1=0.02 depth2=0
    '''   dim eA_lw=20
    '''   attribute GALBEDOR_eAssistant1 def=GWJeA GALBEDOR_eACalculation_Data=&lt;Calculation .../&gt;
    ''' bodies=1
    ''' </code>
    ''' Feature arguments are as passed (m, rad); flags " suppressed", " hidden" end a feature line; relations
    ''' are {name,...} after a segment or point; " construction" marks construction lines; line breaks in
    ''' values are written as \n. Attributes without an owner follow as "attribute ..." lines; faces are not listed.
    ''' Drawings: see DrawingDoc.</summary>
    Public Class ModelDoc2
        Friend ReadOnly App As SldWorks
        Friend ReadOnly Title As String
        Friend ReadOnly Kind As Integer
        Friend ReadOnly Features As New List(Of Feature)
        Friend ReadOnly Attributes As New List(Of Attribute)
        Friend ReadOnly Sel As SelectionMgr
        Friend ReadOnly Ext As ModelDocExtension
        Friend ReadOnly SkMgr As SketchManager
        Friend ReadOnly FMgr As FeatureManager
        Friend ActiveSk As Sketch
        ''' <summary>The sketch closed last, until a feature absorbs it.</summary>
        Friend LastClosed As Sketch
        Friend ReadOnly CustomProps As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly toggles As New Dictionary(Of Integer, Boolean)
        Private ReadOnly counters As New Dictionary(Of String, Integer)

        Public Property Visible As Boolean = True

        Friend Sub New(app As SldWorks, title As String, kind As Integer)
            Me.App = app
            Me.Title = title
            Me.Kind = kind
            Sel = New SelectionMgr(Me)
            Ext = New ModelDocExtension(Me)
            SkMgr = New SketchManager(Me)
            FMgr = New FeatureManager(Me)
        End Sub

        Friend Function NextName(baseName As String) As String
            Dim n As Integer = 0
            counters.TryGetValue(baseName, n)
            n += 1
            counters(baseName) = n
            Return baseName & n
        End Function

        ''' <summary>Appends a feature to the tree and makes it the selection.</summary>
        Friend Function AddFeature(Of T As Feature)(f As T) As T
            Features.Add(f)
            Sel.Add(f, False, 0)
            Return f
        End Function

        Friend Sub OpenNewSketch(is3D As Boolean, plane As Entity)
            Dim s As New Sketch With {.Is3D = is3D, .Plane = plane}
            Dim f As New Feature(Me, If(is3D, "3DProfileFeature", "ProfileFeature"), NextName(If(is3D, "3DSketch", "Sketch")))
            f.OwnSketch = s
            s.Feature = f
            If plane IsNot Nothing Then f.SetArg("plane", NameOf_(plane))
            Features.Add(f)
            Sel.Items.Clear()
            ActiveSk = s
        End Sub

        Friend Sub CloseSketch()
            If ActiveSk.Feature.ParentFeature Is Nothing Then LastClosed = ActiveSk
            ActiveSk = Nothing
        End Sub

        ''' <summary>The profile a feature is made from: the open sketch (closed now), else the first selected sketch,
        ''' else the sketch closed last.</summary>
        Friend Function TakeProfile() As Sketch
            If ActiveSk IsNot Nothing Then
                Dim s = ActiveSk
                CloseSketch()
                Return s
            End If
            Dim f = Sel.OfKind(Of Feature)().FirstOrDefault(Function(x) x.OwnSketch IsNot Nothing)
            If f IsNot Nothing Then Return f.OwnSketch
            Return LastClosed
        End Function

        ''' <summary>The selected sketches with this mark, in selection order.</summary>
        Friend Function SelectedSketches(mark As Integer) As List(Of Sketch)
            Return Sel.Filtered(mark).Select(Function(i) TryCast(i.Obj, Feature)).Where(Function(f) f IsNot Nothing AndAlso f.OwnSketch IsNot Nothing).Select(Function(f) f.OwnSketch).ToList()
        End Function

        ''' <summary>Deletes a selected object; False for kinds that cannot be deleted.</summary>
        Friend Overridable Function DeleteObject(o As Object, withAbsorbed As Boolean) As Boolean
            If TypeOf o Is Feature Then
                DeleteFeature(DirectCast(o, Feature), withAbsorbed)
                Return True
            ElseIf TypeOf o Is SketchSegment Then
                Dim seg = DirectCast(o, SketchSegment)
                Return seg.Sketch.Segments.Remove(seg)
            ElseIf TypeOf o Is Attribute Then
                Return Attributes.Remove(DirectCast(o, Attribute))
            End If
            Return False
        End Function

        ''' <summary>Makes a sketch (feature) a sub-feature of f.</summary>
        Friend Sub Absorb(f As Feature, sk As Sketch)
            If sk Is Nothing Then Return
            Dim before = f.GetArg("sketch")
            f.SetArg("sketch", If(before Is Nothing, sk.Name, before & "," & sk.Name))
            If sk.Feature.ParentFeature IsNot Nothing Then Return
            sk.Feature.ParentFeature = f
            f.SubFeatures.Add(sk.Feature)
            If LastClosed Is sk Then LastClosed = Nothing
        End Sub

        Friend Shared Function NameOf_(o As Object) As String
            Dim f = TryCast(o, Feature)
            If f IsNot Nothing Then Return f.Name
            Dim fc = TryCast(o, Face2)
            If fc IsNot Nothing Then Return fc.FaceName
            Return o.GetType().Name
        End Function

        ''' <summary>A sketch point in model coordinates.</summary>
        Friend Shared Function ModelPoint(p As SketchPoint) As Double()
            Dim o As Double() = Nothing, x As Double() = Nothing, y As Double() = Nothing, n As Double() = Nothing
            If Not Geo.PlaneOf(p.Sketch.Plane, o, x, y, n) Then Return New Double() {p.PX, p.PY, p.PZ}
            Return Geo.ToModel(o, x, y, n, p.PX, p.PY, p.PZ)
        End Function

        Friend Function FindFeature(name As String) As Feature
            Return Features.FirstOrDefault(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>The object SelectByID2 selects for a name and type string, Nothing when there is none.</summary>
        Friend Overridable Function FindForSelect(name As String, type As String) As Object
            Select Case type.ToUpperInvariant()
                Case "ATTRIBUTE"
                    Return Attributes.FirstOrDefault(Function(a) String.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase))
                Case "PLANE" : Return FeatureOfSelType(name, SwConst.swSelectType_e.swSelDATUMPLANES)
                Case "AXIS" : Return FeatureOfSelType(name, SwConst.swSelectType_e.swSelDATUMAXES)
                Case "SKETCH" : Return FeatureOfSelType(name, SwConst.swSelectType_e.swSelSKETCHES)
                Case "BODYFEATURE" : Return FeatureOfSelType(name, SwConst.swSelectType_e.swSelBODYFEATURES)
                Case "REFERENCECURVES" : Return FeatureOfSelType(name, SwConst.swSelectType_e.swSelREFCURVES)
                Case "FACE"
                    Dim at = name.IndexOf("@"c)
                    Dim f = If(at < 0, Nothing, FindFeature(name.Substring(at + 1)))
                    Return If(f Is Nothing, Nothing, f.Faces.FirstOrDefault(Function(x) String.Equals(x.FaceName, name, StringComparison.OrdinalIgnoreCase)))
                Case "" : Return FindFeature(name)
            End Select
            Return Nothing
        End Function

        Private Function FeatureOfSelType(name As String, selType As Integer) As Feature
            Dim f = FindFeature(name)
            Return If(f IsNot Nothing AndAlso f.SelType = selType, f, Nothing)
        End Function

        Friend Sub DeleteFeature(f As Feature, withAbsorbed As Boolean)
            Dim i As Integer = Features.IndexOf(f)
            If i < 0 Then Return
            f.NextAfterDelete = If(i + 1 < Features.Count, Features(i + 1), Nothing)
            Features.RemoveAt(i)
            Attributes.RemoveAll(Function(a) a.Owner Is f)
            If f.ParentFeature IsNot Nothing Then f.ParentFeature.SubFeatures.Remove(f)
            If LastClosed IsNot Nothing AndAlso LastClosed.Feature Is f Then LastClosed = Nothing
            If withAbsorbed Then
                For Each s In f.SubFeatures.ToList()
                    DeleteFeature(s, True)
                Next
            End If
        End Sub

        ' ---- document calls ----

        Public Shadows Function [GetType]() As Integer
            Return Kind
        End Function

        Public Function GetTitle() As String
            Return Title
        End Function

        Public ReadOnly Property Extension As ModelDocExtension
            Get
                Return Ext
            End Get
        End Property

        Public ReadOnly Property SelectionManager As SelectionMgr
            Get
                Return Sel
            End Get
        End Property

        Public ReadOnly Property SketchManager As SketchManager
            Get
                Return SkMgr
            End Get
        End Property

        Public ReadOnly Property FeatureManager As FeatureManager
            Get
                Return FMgr
            End Get
        End Property

        Public Function FirstFeature() As Feature
            Return Features.FirstOrDefault()
        End Function

        Public Function GetFeatureCount() As Integer
            Return Features.Count
        End Function

        ''' <summary>One body once a (not suppressed) boss feature exists, else Nothing.</summary>
        Public Function GetBodies2(BodyType As Integer, BVisibleOnly As Boolean) As Object
            If Not Features.Any(Function(f) f.IsBoss AndAlso Not f.Suppressed) Then Return Nothing
            Return New Object() {New Body2 With {.Doc = Me}}
        End Function

        Public Sub ClearSelection2(All As Boolean)
            Sel.Items.Clear()
        End Sub

        Public Function SelectByID(Name As String, Type As String, X As Double, Y As Double, Z As Double) As Boolean
            Return Ext.SelectByID2(Name, Type, X, Y, Z, False, 0, Nothing, 0)
        End Function

        Public Function GetActiveSketch2() As Sketch
            Return ActiveSk
        End Function

        Public Sub InsertSketch2(UpdateEditRebuild As Boolean)
            SkMgr.InsertSketch(UpdateEditRebuild)
        End Sub

        Public Sub SetAddToDB(State As Boolean)
            SkMgr.AddToDB = State
        End Sub

        Public Function CreateLine2(X1 As Double, Y1 As Double, Z1 As Double, X2 As Double, Y2 As Double, Z2 As Double) As SketchSegment
            Return SkMgr.CreateLine(X1, Y1, Z1, X2, Y2, Z2)
        End Function

        ''' <summary>A spline into the open sketch from a flat x,y,z array.</summary>
        Public Function CreateSpline(PointData As Object) As SketchSegment
            Return SkMgr.CreateSpline2(PointData, False)
        End Function

        ''' <summary>Reopens the selected sketch.</summary>
        Public Sub EditSketch()
            Dim f = Sel.OfKind(Of Feature)().FirstOrDefault(Function(x) x.OwnSketch IsNot Nothing)
            If f Is Nothing Then Return
            Sel.Items.Clear()
            ActiveSk = f.OwnSketch
        End Sub

        ''' <summary>Dimensions the segment made last in the open sketch (a circle's diameter, a line's length);
        ''' the new display dimension becomes the selection.</summary>
        Public Function AddDimension2(X As Double, Y As Double, Z As Double) As DisplayDimension
            If ActiveSk Is Nothing OrElse ActiveSk.Segments.Count = 0 Then Return Nothing
            Dim seg = ActiveSk.Segments(ActiveSk.Segments.Count - 1)
            Dim dd As DisplayDimension
            If TypeOf seg Is SketchArc Then
                Dim arc = DirectCast(seg, SketchArc)
                dd = ActiveSk.Feature.AddDim(arc.Radius * 2000, arc)
            ElseIf TypeOf seg Is SketchLine Then
                Dim l = DirectCast(seg, SketchLine)
                Dim d = Vec.Subtr(New Double() {l.P2.PX, l.P2.PY, l.P2.PZ}, New Double() {l.P1.PX, l.P1.PY, l.P1.PZ})
                dd = ActiveSk.Feature.AddDim(Math.Sqrt(Vec.Dot(d, d)) * 1000)
            Else
                Return Nothing
            End If
            Sel.Add(dd, False, 0, X, Y, Z)
            Return dd
        End Function

        ''' <summary>Adds a relation (e.g. "sgFIXED") to each selected sketch segment and point.</summary>
        Public Sub SketchAddConstraints(IdStr As String)
            For Each e In Sel.OfKind(Of Entity)()
                If (TypeOf e Is SketchSegment OrElse TypeOf e Is SketchPoint) AndAlso Not e.Constraints.Contains(IdStr) Then e.Constraints.Add(IdStr)
            Next
        End Sub

        ''' <summary>Removes a relation from the selected sketch segments and points.</summary>
        Public Sub SketchConstraintsDel(ConstrInd As Integer, IdStr As String)
            For Each e In Sel.OfKind(Of Entity)()
                e.Constraints.Remove(IdStr)
            Next
        End Sub

        ''' <summary>Moves feature Name to just after feature Target.</summary>
        Public Function ReorderFeature(Name As String, Target As String) As Boolean
            Dim f = FindFeature(Name)
            Dim t = FindFeature(Target)
            If f Is Nothing OrElse t Is Nothing OrElse f Is t Then Return False
            Features.Remove(f)
            Features.Insert(Features.IndexOf(t) + 1, f)
            Return True
        End Function

        Public Function EditSuppress2() As Boolean
            Dim l = Sel.OfKind(Of Feature)()
            For Each f In l
                f.Suppressed = True
            Next
            Return l.Count > 0
        End Function

        Public Function EditUnsuppress2() As Boolean
            Dim l = Sel.OfKind(Of Feature)()
            For Each f In l
                f.Suppressed = False
            Next
            Return l.Count > 0
        End Function

        ''' <summary>Hides the selected sketches.</summary>
        Public Sub BlankSketch()
            For Each f In Sel.OfKind(Of Feature)().Where(Function(x) x.OwnSketch IsNot Nothing)
                f.Hidden = True
            Next
        End Sub

        ''' <summary>Hides the selected planes and axes.</summary>
        Public Sub BlankRefGeom()
            For Each f In Sel.OfKind(Of Feature)().Where(Function(x) TypeOf x Is RefPlane OrElse TypeOf x Is RefAxis)
                f.Hidden = True
            Next
        End Sub

        ''' <summary>An axis along the one selected cylindrical face (other selected faces aside), else through the
        ''' intersection of the two selected planes; False for any other selection.</summary>
        Public Function InsertAxis2(AutoSize As Boolean) As Boolean
            Dim cyls = Sel.OfKind(Of Face2)().Where(Function(x) x.Surf.IsCylinder()).ToList()
            If cyls.Count = 1 AndAlso Sel.OfKind(Of Feature)().Count = 0 Then
                Dim face = cyls(0)
                Dim c = face.Surf.Params
                Dim cyl As New RefAxis(Me, NextName("Axis"), New Double() {c(0), c(1), c(2)}, New Double() {c(3), c(4), c(5)})
                cyl.SetArg("face", face.FaceName)
                AddFeature(cyl)
                Return True
            End If
            Dim planes = Sel.OfKind(Of RefPlane)()
            If planes.Count <> 2 OrElse Sel.Items.Count <> 2 Then Return False
            Dim n1 = planes(0).N, n2 = planes(1).N
            Dim dir = Vec.Cross(n1, n2)
            Dim dd = Vec.Dot(dir, dir)
            If dd < 0.000000000001 Then Return False
            Dim p = Vec.Mul(Vec.Add(Vec.Mul(Vec.Cross(n2, dir), planes(0).Offset), Vec.Mul(Vec.Cross(dir, n1), planes(1).Offset)), 1 / dd)
            Dim ax As New RefAxis(Me, NextName("Axis"), Vec.Unit(dir), p)
            ax.SetArg("planes", planes(0).Name & "," & planes(1).Name)
            AddFeature(ax)
            Return True
        End Function

        ''' <summary>A plane parallel to the first selected plane or planar face at a distance along its normal;
        ''' Nothing when neither is selected. As in the host, the new plane is not selected and the selection stays.</summary>
        Private Function NewPlane(dist As Double) As RefPlane
            Dim o As Double() = Nothing, x As Double() = Nothing, y As Double() = Nothing, n As Double() = Nothing
            Dim ref = Sel.Items.Select(Function(i) i.Obj).FirstOrDefault(Function(e) Geo.PlaneOf(e, o, x, y, n))
            If ref Is Nothing Then Return Nothing
            Geo.PlaneOf(ref, o, x, y, n)
            Dim pl As New RefPlane(Me, NextName("Plane"), Vec.Add(o, Vec.Mul(n, dist)), x, y, n)
            pl.SetArg("ref", If(TypeOf ref Is Face2, DirectCast(ref, Face2).FaceName, NameOf_(ref)))
            pl.SetArg("distance", dist)
            Features.Add(pl)
            Return pl
        End Function

        ''' <summary>A plane parallel to the selected plane or planar face at a distance (Flip: the other side).</summary>
        Public Function CreatePlaneAtOffset3(Val As Double, FlipDir As Boolean, ThroughLines As Boolean) As RefPlane
            Return NewPlane(If(FlipDir, -Val, Val))
        End Function

        ''' <summary>A plane through the three selected sketch points, which stay selected.</summary>
        Public Function CreatePlaneThru3Points3(ThruPoints As Boolean) As RefPlane
            Dim pts = Sel.OfKind(Of SketchPoint)()
            If pts.Count <> 3 Then Return Nothing
            Dim p1 = ModelPoint(pts(0)), p2 = ModelPoint(pts(1)), p3 = ModelPoint(pts(2))
            Dim n = Vec.Cross(Vec.Subtr(p2, p1), Vec.Subtr(p3, p1))
            If Vec.Dot(n, n) < 1.0E-24 Then Return Nothing
            n = Vec.Unit(n)
            Dim x = Vec.Unit(Vec.Subtr(p2, p1))
            Dim pl As New RefPlane(Me, NextName("Plane"), p1, x, Vec.Cross(n, x), n)
            pl.SetArg("points", String.Join(" ", {p1, p2, p3}.Select(Function(p) Fmt.Pt(p))))
            Features.Add(pl)
            Return pl
        End Function

        Friend Function InsertRefPlaneAtDistance(distance As Double) As RefPlane
            Return NewPlane(distance)
        End Function

        ''' <summary>Old revolve call (angle in rad).</summary>
        Public Sub FeatureRevolve(Angle As Double, ReverseDir As Boolean, Angle2 As Double, RevType As Integer)
            FMgr.FeatureRevolve(Angle, ReverseDir, Angle2, RevType, 0, True, False, True)
        End Sub

        ''' <summary>Old revolve-cut call (angle in rad).</summary>
        Public Sub FeatureRevolveCut(Angle As Double, ReverseDir As Boolean, Angle2 As Double, RevType As Integer)
            FMgr.FeatureRevolveCut(Angle, ReverseDir, Angle2, RevType, 0, False, True)
        End Sub

        Public Function GetUserPreferenceToggle(UserPreferenceToggle As Integer) As Boolean
            Dim b As Boolean = False
            toggles.TryGetValue(UserPreferenceToggle, b)
            Return b
        End Function

        Public Function SetUserPreferenceToggle(UserPreferenceToggle As Integer, OnFlag As Boolean) As Boolean
            toggles(UserPreferenceToggle) = OnFlag
            Return True
        End Function

        ''' <summary>Custom property FieldName ("" when not set).</summary>
        Public Property CustomInfo2(Configuration As String, FieldName As String) As String
            Get
                Dim v As String = ""
                CustomProps.TryGetValue(FieldName, v)
                Return v
            End Get
            Set(value As String)
                CustomProps(FieldName) = value
            End Set
        End Property

        ' Display and rebuild calls: the stand-in has no display, and dimensions and features take effect
        ' when they are made, so there is nothing to rebuild or activate.
        Public Sub GridOptions(DispGrid As Boolean, GridSpacing As Double, Snap As Boolean, DotStyle As Boolean, GridMinorLines As Integer, SnapPoints As Integer, DisplayInches As Boolean, DrawGridLines As Boolean, AutoScale As Boolean, HideDisplay As Boolean)
        End Sub
        Public Sub ShowNamedView2(VName As String, ViewId As Integer)
        End Sub
        Public Sub ViewZoomtofit2()
        End Sub
        Public Sub ActivateSelectedFeature()
        End Sub
        Public Function EditRebuild3() As Boolean
            Return True
        End Function
        Public Function ForceRebuild3(TopOnly As Boolean) As Boolean
            Return True
        End Function

        ' ---- Dump ----

        Public Function Dump() As String
            Dim sb As New Text.StringBuilder()
            sb.AppendLine("document " & Title & " type=" & KindName())
            For Each kv In CustomProps
                sb.AppendLine("property " & kv.Key & "=" & Fmt.Esc(kv.Value))
            Next
            DumpBody(sb)
            Return sb.ToString()
        End Function

        Friend Function KindName() As String
            Select Case Kind
                Case SwConst.swDocumentTypes_e.swDocPART : Return "part"
                Case SwConst.swDocumentTypes_e.swDocDRAWING : Return "drawing"
                Case Else : Return Kind.ToString()
            End Select
        End Function

        Friend Overridable Sub DumpBody(sb As Text.StringBuilder)
            For Each f In Features
                Dim line = "feature " & f.Name & " [" & f.TypeName & "]"
                If TypeOf f Is RefPlane Then
                    Dim p = DirectCast(f, RefPlane)
                    line &= " origin=" & Fmt.Pt(p.Origin) & " normal=" & Fmt.Pt(p.N)
                ElseIf TypeOf f Is RefAxis Then
                    Dim a = DirectCast(f, RefAxis)
                    line &= " point=" & Fmt.Pt(a.Pt) & " dir=" & Fmt.Pt(a.Dir)
                End If
                For Each k In f.ArgKeys
                    line &= " " & k & "=" & Fmt.Val(f.Args(k))
                Next
                If f.ParentFeature IsNot Nothing Then line &= " in=" & f.ParentFeature.Name
                If f.Suppressed Then line &= " suppressed"
                If f.Hidden Then line &= " hidden"
                sb.AppendLine(line)
                If f.OwnSketch IsNot Nothing Then
                    For Each s In f.OwnSketch.Segments
                        sb.AppendLine("  " & s.Describe())
                    Next
                End If
                For Each dd In f.Dims
                    sb.AppendLine("  dim " & dd.Dim.Name & "=" & Fmt.Num(dd.Dim.Value))
                Next
                For Each a In Attributes.Where(Function(x) x.Owner Is f)
                    sb.AppendLine("  " & a.Describe())
                Next
            Next
            For Each a In Attributes.Where(Function(x) x.Owner Is Nothing)
                sb.AppendLine(a.Describe())
            Next
            Dim b = GetBodies2(SwConst.swBodyType_e.swAllBodies, True)
            sb.AppendLine("bodies=" & If(b Is Nothing, 0, DirectCast(b, Object()).Length))
        End Sub
    End Class

    ''' <summary>A part: the tree starts with Annotations, the Front/Top/Right planes and the Origin.</summary>
    Public Class PartDoc
        Inherits ModelDoc2

        Friend Sub New(app As SldWorks, title As String)
            MyBase.New(app, title, SwConst.swDocumentTypes_e.swDocPART)
            Dim o = New Double() {0, 0, 0}
            Features.Add(New Feature(Me, "Annotations", "Annotations"))
            Features.Add(New RefPlane(Me, "Front Plane", o, {1, 0, 0}, {0, 1, 0}, {0, 0, 1}))
            Features.Add(New RefPlane(Me, "Top Plane", o, {1, 0, 0}, {0, 0, -1}, {0, 1, 0}))
            Features.Add(New RefPlane(Me, "Right Plane", o, {0, 0, -1}, {0, 1, 0}, {1, 0, 0}))
            Features.Add(New Feature(Me, "OriginProfileFeature", "Origin"))
        End Sub

        ''' <summary>A helix on the open sketch's circle (which it absorbs); dimensions D1 revolutions,
        ''' D2 start angle (deg), D3 height (mm), D4 pitch (mm). It becomes the selection.</summary>
        Public Function InsertHelix(Reversed As Boolean, Clockwise As Boolean, Tapered As Boolean, Outward As Boolean, HelixDef As Integer, Height As Double, Pitch As Double, Revolution As Double, TaperAngle As Double, StartAngle As Double) As Feature
            Dim sk = TakeProfile()
            If sk Is Nothing OrElse Not sk.Segments.Any(Function(s) TypeOf s Is SketchArc) Then Return Nothing
            Dim f As New Feature(Me, "Helix", NextName("Helix"))
            Absorb(f, sk)
            Dim revs As Double = If(Pitch <> 0, Height / Pitch, Revolution)
            Dim def As New HelixFeatureData With {.Clockwise = Clockwise, .Height = Height, .Pitch = Pitch}
            f.Definition = def
            f.SetArg("reversed", Reversed)
            f.SetArg("clockwise", Clockwise)
            f.SetArg("height", Height)
            f.SetArg("pitch", Pitch)
            f.SetArg("startAngle", StartAngle)
            f.AddDim(revs)
            f.AddArgDim("startAngle", 180 / Math.PI)
            f.AddArgDim("height", 1000)
            f.AddArgDim("pitch", 1000)
            Return AddFeature(f)
        End Function
    End Class

    ''' <summary>Selection by name and type, deletion of the selection.</summary>
    Public Class ModelDocExtension
        Private ReadOnly doc As ModelDoc2

        Friend Sub New(d As ModelDoc2)
            doc = d
        End Sub

        ''' <summary>Selects the object of that name and type ("PLANE", "AXIS", "SKETCH", "BODYFEATURE",
        ''' "REFERENCECURVES", "ATTRIBUTE", drawings: "NOTE" (name@sheet), "DRAWINGVIEW", "SHEET"); False, with the
        ''' selection unchanged, when there is none.</summary>
        Public Function SelectByID2(Name As String, Type As String, X As Double, Y As Double, Z As Double, Append As Boolean, Mark As Integer, Callout As Callout, SelectOption As Integer) As Boolean
            Dim o = doc.FindForSelect(If(Name, ""), If(Type, ""))
            If o Is Nothing Then Return False
            doc.Sel.Add(o, Append, Mark, X, Y, Z)
            Return True
        End Function

        Public Function SelectByID(Name As String, Type As String, X As Double, Y As Double, Z As Double, Append As Boolean, Mark As Integer, Callout As Callout) As Boolean
            Return SelectByID2(Name, Type, X, Y, Z, Append, Mark, Callout, 0)
        End Function

        ''' <summary>Deletes the selected objects (Options bit 1: with absorbed sketches); True when something was deleted.</summary>
        Public Function DeleteSelection2(Options As Integer) As Boolean
            Dim any As Boolean = False
            For Each it In doc.Sel.Items.ToList()
                any = doc.DeleteObject(it.Obj, (Options And 1) <> 0) Or any
            Next
            doc.Sel.Items.Clear()
            Return any
        End Function
    End Class

    ''' <summary>Number and text formatting for Dump (invariant culture, 6 decimals).</summary>
    Friend Module Fmt
        Friend Function Num(d As Double) As String
            Dim r = Math.Round(d, 6)
            If r = 0 Then r = 0
            Return r.ToString("0.######", CultureInfo.InvariantCulture)
        End Function

        Friend Function Pt(p As Double()) As String
            Return "(" & Num(p(0)) & "," & Num(p(1)) & "," & Num(p(2)) & ")"
        End Function

        Friend Function Val(o As Object) As String
            If TypeOf o Is Double OrElse TypeOf o Is Single Then Return Num(CDbl(o))
            Return Convert.ToString(o, CultureInfo.InvariantCulture)
        End Function

        Friend Function Rel(l As List(Of String)) As String
            Return If(l.Count = 0, "", "{" & String.Join(",", l) & "}")
        End Function

        Friend Function Esc(s As String) As String
            Return If(s, "").Replace(vbCrLf, "\n").Replace(vbCr, "\n").Replace(vbLf, "\n")
        End Function
    End Module

End Namespace
