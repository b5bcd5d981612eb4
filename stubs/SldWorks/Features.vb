' Stand-in for the CAD host (not the real product, no geometry kernel): entities, features, reference
' geometry, dimensions, feature data objects and the math utility. Features keep the arguments they
' were made with, their sketches and display dimensions; no solid is computed.
Namespace SldWorks

    ''' <summary>Base of everything selectable in a model: features, faces, planes, sketch segments and points.</summary>
    Public Class Entity
        Friend Doc As ModelDoc2
        ''' <summary>Sketch relations on this entity, by name (e.g. "sgFIXED").</summary>
        Friend ReadOnly Constraints As New List(Of String)

        ''' <summary>The normal (Double(2)) of a planar entity; Nothing for others.</summary>
        Public Overridable ReadOnly Property Normal As Object
            Get
                Return Nothing
            End Get
        End Property

        Public Function Select4(Append As Boolean, Data As SelectData) As Boolean
            If Doc Is Nothing Then Return False
            Doc.Sel.Add(Me, Append, If(Data Is Nothing, 0, Data.Mark))
            Return True
        End Function

        ''' <summary>The WhichOne-th (0-based) attribute of this definition's name on this entity, else Nothing.</summary>
        Public Function FindAttribute(AttributeDef As AttributeDef, WhichOne As Integer) As Attribute
            If Doc Is Nothing OrElse AttributeDef Is Nothing Then Return Nothing
            Dim l = Doc.Attributes.Where(Function(a) a.Owner Is Me AndAlso String.Equals(a.DefName, AttributeDef.Name, StringComparison.OrdinalIgnoreCase)).ToList()
            If WhichOne < 0 OrElse WhichOne >= l.Count Then Return Nothing
            Return l(WhichOne)
        End Function
    End Class

    ''' <summary>A feature of the tree. TypeName is a SolidWorks-like type ("ProfileFeature", "Extrusion", "Cut",
    ''' "Revolution", "RevCut", "CirPattern", "LPattern", "Helix", "SweepCut", "BlendCut", "RefPlane", "RefAxis" ...).</summary>
    Public Class Feature
        Inherits Entity
        Friend TypeName As String
        Private fname As String
        ''' <summary>The creating call's arguments by name, in order (lengths in m, angles in rad, as passed).</summary>
        Friend ReadOnly ArgKeys As New List(Of String)
        Friend ReadOnly Args As New Dictionary(Of String, Object)
        Friend ReadOnly Dims As New List(Of DisplayDimension)
        ''' <summary>Absorbed features (the sketches a feature was made from).</summary>
        Friend ReadOnly SubFeatures As New List(Of Feature)
        Friend ParentFeature As Feature
        Friend OwnSketch As Sketch
        Friend Definition As Object
        Friend IsBoss, Suppressed, Hidden As Boolean
        ''' <summary>Where the tree walk goes on after this feature was deleted.</summary>
        Friend NextAfterDelete As Feature
        ''' <summary>Faces (made for boss extrusions only).</summary>
        Friend ReadOnly Faces As New List(Of Face2)

        Friend Sub New(d As ModelDoc2, typeName As String, name As String)
            Doc = d
            Me.TypeName = typeName
            fname = name
        End Sub

        Public Property Name As String
            Get
                Return fname
            End Get
            Set(value As String)
                fname = value
            End Set
        End Property

        Friend ReadOnly Property SelType As Integer
            Get
                Select Case TypeName
                    Case "ProfileFeature", "3DProfileFeature" : Return SwConst.swSelectType_e.swSelSKETCHES
                    Case "RefPlane" : Return SwConst.swSelectType_e.swSelDATUMPLANES
                    Case "RefAxis" : Return SwConst.swSelectType_e.swSelDATUMAXES
                    Case "Helix" : Return SwConst.swSelectType_e.swSelREFCURVES
                    Case "OriginProfileFeature" : Return SwConst.swSelectType_e.swSelEXTSKETCHPOINTS
                    Case "Annotations" : Return SwConst.swSelectType_e.swSelNOTHING
                    Case Else : Return SwConst.swSelectType_e.swSelBODYFEATURES
                End Select
            End Get
        End Property

        ''' <summary>Adds display dimension D(n+1) with a value in document units (mm, degrees, counts). With argKey
        ''' it shows that argument: value = argument * scale, and setting the value changes the argument.</summary>
        Friend Function AddDim(value As Double, Optional target As SketchArc = Nothing, Optional argKey As String = Nothing, Optional scale As Double = 1) As DisplayDimension
            Dim dd As New DisplayDimension(Me, New Dimension("D" & (Dims.Count + 1), value, target) With {.Owner = Me, .ArgKey = argKey, .Scale = scale})
            Dims.Add(dd)
            Return dd
        End Function

        ''' <summary>A dimension showing argument argKey (already set with SetArg) times scale.</summary>
        Friend Function AddArgDim(argKey As String, scale As Double) As DisplayDimension
            Return AddDim(CDbl(GetArg(argKey)) * scale, Nothing, argKey, scale)
        End Function

        ''' <summary>Own dimensions, then those of the absorbed sketches.</summary>
        Friend Function AllDims() As List(Of DisplayDimension)
            Dim l As New List(Of DisplayDimension)(Dims)
            For Each s In SubFeatures
                l.AddRange(s.AllDims())
            Next
            Return l
        End Function

        Public Function GetTypeName() As String
            Return TypeName
        End Function

        Public Function GetTypeName2() As String
            Return TypeName
        End Function

        Public Function GetNextFeature() As Feature
            Dim i As Integer = Doc.Features.IndexOf(Me)
            If i < 0 Then Return NextAfterDelete
            Return If(i + 1 < Doc.Features.Count, Doc.Features(i + 1), Nothing)
        End Function

        Public Function GetFirstSubFeature() As Feature
            Return SubFeatures.FirstOrDefault()
        End Function

        Public Function GetNextSubFeature() As Feature
            If ParentFeature Is Nothing Then Return Nothing
            Dim i As Integer = ParentFeature.SubFeatures.IndexOf(Me)
            Return If(i >= 0 AndAlso i + 1 < ParentFeature.SubFeatures.Count, ParentFeature.SubFeatures(i + 1), Nothing)
        End Function

        Public Function GetFirstDisplayDimension() As DisplayDimension
            Return AllDims().FirstOrDefault()
        End Function

        Public Function GetNextDisplayDimension(DispDim As DisplayDimension) As DisplayDimension
            Dim l = AllDims()
            Dim i As Integer = l.IndexOf(DispDim)
            Return If(i >= 0 AndAlso i + 1 < l.Count, l(i + 1), Nothing)
        End Function

        ''' <summary>The feature's faces: for a boss extrusion its start and end faces and a cylinder per circle of
        ''' its sketch; an empty array for other features (no geometry kernel).</summary>
        Public Function GetFaces() As Object
            Return Faces.Cast(Of Object)().ToArray()
        End Function

        ''' <summary>The specific object: a RefPlane/RefAxis feature is itself, a sketch feature gives its Sketch.</summary>
        Public Function GetSpecificFeature2() As Object
            If OwnSketch IsNot Nothing Then Return OwnSketch
            Return Me
        End Function

        ''' <summary>RevolveFeatureData2, SweepFeatureData or HelixFeatureData for those features, else Nothing.</summary>
        Public Function GetDefinition() As Object
            Return Definition
        End Function

        ''' <summary>Applies a changed definition (helix height/pitch/hand) to the feature and its dimensions.</summary>
        Public Function ModifyDefinition(Data As Object, TopDoc As ModelDoc2, Component As Object) As Boolean
            Dim h = TryCast(Data, HelixFeatureData)
            If h Is Nothing OrElse Data IsNot Definition Then Return False
            SetArg("clockwise", h.Clockwise)
            For Each dd In Dims
                If dd.Dim.ArgKey = "height" Then dd.Dim.Value = h.Height * 1000
                If dd.Dim.ArgKey = "pitch" Then dd.Dim.Value = h.Pitch * 1000
            Next
            Return True
        End Function

        Friend Sub SetArg(key As String, value As Object)
            If Not Args.ContainsKey(key) Then ArgKeys.Add(key)
            Args(key) = value
        End Sub

        Friend Function GetArg(key As String) As Object
            Dim v As Object = Nothing
            Args.TryGetValue(key, v)
            Return v
        End Function

        ''' <summary>The stand-in has no rollback bar: no feature is rolled back.</summary>
        Public Function IsRolledBack() As Boolean
            Return False
        End Function

        Public Function Select2(Append As Boolean, Mark As Integer) As Boolean
            Doc.Sel.Add(Me, Append, Mark)
            Return True
        End Function
    End Class

    ''' <summary>A reference plane (a feature of type "RefPlane"): origin, in-plane x and y directions, normal.</summary>
    Public Class RefPlane
        Inherits Feature
        Friend Origin, XDir, YDir, N As Double()

        Friend Sub New(d As ModelDoc2, name As String, origin As Double(), xdir As Double(), ydir As Double(), n As Double())
            MyBase.New(d, "RefPlane", name)
            Me.Origin = origin : Me.XDir = xdir : Me.YDir = ydir : Me.N = n
        End Sub

        ''' <summary>Signed distance of the plane from the model origin along its normal.</summary>
        Friend ReadOnly Property Offset As Double
            Get
                Return Vec.Dot(Origin, N)
            End Get
        End Property

        ''' <summary>(0, 0, offset along the normal, x direction (3), normal (3)).</summary>
        Public Function GetRefPlaneParams() As Object
            Return New Double() {0, 0, Offset, XDir(0), XDir(1), XDir(2), N(0), N(1), N(2)}
        End Function

        ''' <summary>Plane coordinates to model coordinates (columns x, y, normal; translation = origin).</summary>
        Public ReadOnly Property Transform As MathTransform
            Get
                Return New MathTransform(XDir, YDir, N, Origin)
            End Get
        End Property

        Public Overrides ReadOnly Property Normal As Object
            Get
                Return N.Clone()
            End Get
        End Property

    End Class

    ''' <summary>A reference axis (a feature of type "RefAxis").</summary>
    Public Class RefAxis
        Inherits Feature
        Friend Dir, Pt As Double()

        Friend Sub New(d As ModelDoc2, name As String, dir As Double(), pt As Double())
            MyBase.New(d, "RefAxis", name)
            Me.Dir = dir : Me.Pt = pt
        End Sub

        ''' <summary>(direction (3), a point on the axis (3)).</summary>
        Public Function GetRefAxisParams() As Object
            Return New Double() {Dir(0), Dir(1), Dir(2), Pt(0), Pt(1), Pt(2)}
        End Function
    End Class

    ''' <summary>A face of a feature, named "Face&lt;n&gt;@&lt;feature&gt;" (selectable with type "FACE"). A planar face has a
    ''' plane frame (origin, x, y, outward normal) so sketches and planes can be put on it.</summary>
    Public Class Face2
        Inherits Entity
        Friend Owner As Feature
        Friend FaceName As String
        Friend Surf As Surface
        Friend Origin, XDir, YDir, N As Double()

        Public Function GetFeature() As Feature
            Return Owner
        End Function

        Public Function GetSurface() As Surface
            Return Surf
        End Function

        Public Overrides ReadOnly Property Normal As Object
            Get
                Return If(N Is Nothing, Nothing, N.Clone())
            End Get
        End Property
    End Class

    ''' <summary>A face's surface: Kind "plane" (Params: normal (3), a point (3)) or "cylinder" (axis (3), a point
    ''' on the axis (3), radius).</summary>
    Public Class Surface
        Friend Kind As String
        Friend Params As Double()

        Public Function IsPlane() As Boolean
            Return Kind = "plane"
        End Function

        Public Function IsCylinder() As Boolean
            Return Kind = "cylinder"
        End Function

        Public ReadOnly Property PlaneParams As Object
            Get
                Return If(IsPlane(), Params.Clone(), Nothing)
            End Get
        End Property
    End Class

    ''' <summary>A solid body of a part (one per part once a boss feature exists).</summary>
    Public Class Body2
        Friend Doc As ModelDoc2
    End Class

    Public Class DisplayDimension
        Friend Owner As Feature
        Friend [Dim] As Dimension

        Friend Sub New(owner As Feature, d As Dimension)
            Me.Owner = owner
            [Dim] = d
        End Sub

        Public Function GetDimension() As Dimension
            Return [Dim]
        End Function
    End Class

    ''' <summary>A dimension: Name (renamable) and Value in document units (mm, degrees, counts). Setting the
    ''' value of a circle's diameter dimension changes the circle.</summary>
    Public Class Dimension
        Private dimValue As Double
        ''' <summary>The circle whose diameter this is, if any.</summary>
        Friend Target As SketchArc
        ''' <summary>The feature argument this dimension shows, if any ("depth1", "height" ...).</summary>
        Friend ArgKey As String

        ''' <summary>The feature whose argument ArgKey it shows, and the factor argument -> value.</summary>
        Friend Owner As Feature
        Friend Scale As Double = 1

        Friend Sub New(name As String, value As Double, target As SketchArc)
            Me.Name = name
            dimValue = value
            Me.Target = target
        End Sub

        Public Property Name As String

        Public Property Value As Double
            Get
                Return dimValue
            End Get
            Set(v As Double)
                dimValue = v
                If Target IsNot Nothing Then Target.Radius = v / 2000
                If ArgKey IsNot Nothing AndAlso Owner IsNot Nothing Then Owner.SetArg(ArgKey, v / Scale)
            End Set
        End Property
    End Class

    ''' <summary>Revolve definition: the axis it was revolved about (a sketch line or a RefAxis feature).</summary>
    Public Class RevolveFeatureData2
        Friend AxisObj As Object

        Public Function AccessSelections(TopDoc As ModelDoc2, Component As Object) As Boolean
            Return True
        End Function

        Public Sub ReleaseSelectionAccess()
        End Sub

        Public ReadOnly Property Axis As Object
            Get
                Return AxisObj
            End Get
        End Property

        Public Function GetAxisType() As Integer
            Return SelectionMgr.TypeOf_(AxisObj)
        End Function
    End Class

    ''' <summary>Sweep definition: the path feature (a helix or a sketch).</summary>
    Public Class SweepFeatureData
        Friend PathFeature As Feature

        Public Function AccessSelections(TopDoc As ModelDoc2, Component As Object) As Boolean
            Return True
        End Function

        Public Sub ReleaseSelectionAccess()
        End Sub

        Public ReadOnly Property Path As Feature
            Get
                Return PathFeature
            End Get
        End Property
    End Class

    ''' <summary>Helix definition (height and pitch in m); written back with Feature.ModifyDefinition.</summary>
    Public Class HelixFeatureData
        Public Property Clockwise As Boolean
        Public Property Height As Double
        Public Property Pitch As Double
    End Class

    Public Class MathUtility
        Public Function CreatePoint(ArrayDataIn As Object) As MathPoint
            Dim a = CType(ArrayDataIn, Double())
            Return New MathPoint(New Double() {a(0), a(1), a(2)})
        End Function
    End Class

    Public Class MathPoint
        Private ReadOnly p As Double()

        Friend Sub New(p As Double())
            Me.p = p
        End Sub

        Public ReadOnly Property ArrayData As Object
            Get
                Return p.Clone()
            End Get
        End Property

        Public Function MultiplyTransform(Transform As MathTransform) As MathPoint
            Return New MathPoint(Transform.Apply(p))
        End Function
    End Class

    ''' <summary>A rotation (columns x, y, z) and a translation.</summary>
    Public Class MathTransform
        Private ReadOnly cx, cy, cz, t As Double()

        Friend Sub New(x As Double(), y As Double(), z As Double(), t As Double())
            cx = x : cy = y : cz = z : Me.t = t
        End Sub

        Friend Function Apply(p As Double()) As Double()
            Return Vec.Add(t, Vec.Add(Vec.Mul(cx, p(0)), Vec.Add(Vec.Mul(cy, p(1)), Vec.Mul(cz, p(2)))))
        End Function
    End Class

    ''' <summary>Plane frames of reference planes and planar faces.</summary>
    Friend Module Geo
        ''' <summary>Origin, x, y and normal of a RefPlane or a planar face; False for anything else.</summary>
        Friend Function PlaneOf(e As Object, ByRef o As Double(), ByRef x As Double(), ByRef y As Double(), ByRef n As Double()) As Boolean
            Dim pl = TryCast(e, RefPlane)
            If pl IsNot Nothing Then
                o = pl.Origin : x = pl.XDir : y = pl.YDir : n = pl.N
                Return True
            End If
            Dim f = TryCast(e, Face2)
            If f IsNot Nothing AndAlso f.N IsNot Nothing Then
                o = f.Origin : x = f.XDir : y = f.YDir : n = f.N
                Return True
            End If
            Return False
        End Function

        ''' <summary>Plane coordinates (x, y, z along the normal) to model coordinates.</summary>
        Friend Function ToModel(o As Double(), x As Double(), y As Double(), n As Double(), px As Double, py As Double, pz As Double) As Double()
            Return Vec.Add(o, Vec.Add(Vec.Mul(x, px), Vec.Add(Vec.Mul(y, py), Vec.Mul(n, pz))))
        End Function
    End Module

    ''' <summary>3-vectors as Double(2).</summary>
    Friend Module Vec
        Friend Function Add(a As Double(), b As Double()) As Double()
            Return New Double() {a(0) + b(0), a(1) + b(1), a(2) + b(2)}
        End Function
        Friend Function Subtr(a As Double(), b As Double()) As Double()
            Return New Double() {a(0) - b(0), a(1) - b(1), a(2) - b(2)}
        End Function
        Friend Function Mul(a As Double(), f As Double) As Double()
            Return New Double() {a(0) * f, a(1) * f, a(2) * f}
        End Function
        Friend Function Dot(a As Double(), b As Double()) As Double
            Return a(0) * b(0) + a(1) * b(1) + a(2) * b(2)
        End Function
        Friend Function Cross(a As Double(), b As Double()) As Double()
            Return New Double() {a(1) * b(2) - a(2) * b(1), a(2) * b(0) - a(0) * b(2), a(0) * b(1) - a(1) * b(0)}
        End Function
        Friend Function Unit(a As Double()) As Double()
            Dim l = Math.Sqrt(Dot(a, a))
            If l = 0 Then Return a
            Return Mul(a, 1 / l)
        End Function
    End Module

End Namespace
