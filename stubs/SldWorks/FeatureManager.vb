' Stand-in for the CAD host (not the real product, no geometry kernel): the feature calls. Each makes a
' feature with a SolidWorks-like type name and a numbered name, keeps its arguments, absorbs its sketches,
' adds its display dimensions and becomes the selection. Nothing is returned (and no feature is made) when
' the needed sketch or selection is missing.
Namespace SldWorks

    Public Class FeatureManager
        Private ReadOnly doc As ModelDoc2

        Friend Sub New(d As ModelDoc2)
            doc = d
        End Sub

        ''' <summary>Extrusion/cut of the profile sketch: D1 = depth1 (mm) when end condition 1 is blind (0),
        ''' D2 = depth2 when both directions (Sd False) and end condition 2 is blind.</summary>
        Private Function Extrude(typeName As String, baseName As String, boss As Boolean, Sd As Boolean, Flip As Boolean, Dir As Boolean, T1 As Integer, T2 As Integer, D1 As Double, D2 As Double) As Feature
            Dim sk = doc.TakeProfile()
            If sk Is Nothing OrElse sk.Segments.Count = 0 Then Return Nothing
            Dim f As New Feature(doc, typeName, doc.NextName(baseName)) With {.IsBoss = boss}
            doc.Absorb(f, sk)
            f.SetArg("sd", Sd) : f.SetArg("flip", Flip) : f.SetArg("dir", Dir)
            f.SetArg("end1", T1) : f.SetArg("end2", T2) : f.SetArg("depth1", D1) : f.SetArg("depth2", D2)
            If T1 = SwConst.swEndConditions_e.swEndCondBlind Then f.AddArgDim("depth1", 1000)
            If Not Sd AndAlso T2 = SwConst.swEndConditions_e.swEndCondBlind Then f.AddArgDim("depth2", 1000)
            If boss Then MakeFaces(f, sk, Dir, D1, If(Sd, 0, D2))
            Return doc.AddFeature(f)
        End Function

        ''' <summary>Faces of a boss extrusion of a sketch on a plane: it runs along the sketch normal (reversed with
        ''' Dir) from -depth2 to depth1; start and end face, and a cylinder per circle.</summary>
        Private Sub MakeFaces(f As Feature, sk As Sketch, reverse As Boolean, depth1 As Double, depth2 As Double)
            Dim o As Double() = Nothing, x As Double() = Nothing, y As Double() = Nothing, n As Double() = Nothing
            If Not Geo.PlaneOf(sk.Plane, o, x, y, n) Then Return
            Dim d = If(reverse, Vec.Mul(n, -1), n)
            Dim startO = Vec.Add(o, Vec.Mul(d, -depth2)), endO = Vec.Add(o, Vec.Mul(d, depth1))
            Dim back = Vec.Mul(d, -1)
            AddFace(f, New Surface With {.Kind = "plane", .Params = {back(0), back(1), back(2), startO(0), startO(1), startO(2)}}, startO, x, Vec.Cross(back, x), back)
            AddFace(f, New Surface With {.Kind = "plane", .Params = {d(0), d(1), d(2), endO(0), endO(1), endO(2)}}, endO, x, Vec.Cross(d, x), d)
            For Each c In sk.Segments.OfType(Of SketchArc)().Where(Function(a) a.StartP Is Nothing)
                Dim p = Geo.ToModel(startO, x, y, n, c.Center.PX, c.Center.PY, 0)
                AddFace(f, New Surface With {.Kind = "cylinder", .Params = {d(0), d(1), d(2), p(0), p(1), p(2), c.Radius}}, Nothing, Nothing, Nothing, Nothing)
            Next
        End Sub

        Private Sub AddFace(f As Feature, surf As Surface, o As Double(), x As Double(), y As Double(), n As Double())
            f.Faces.Add(New Face2 With {.Doc = doc, .Owner = f, .FaceName = "Face" & (f.Faces.Count + 1) & "@" & f.Name, .Surf = surf,
                                        .Origin = o, .XDir = x, .YDir = y, .N = n})
        End Sub

        ''' <summary>
        ''' In this stub the draft, offset-surface, merge, feature-scope and start-condition
        ''' arguments (Dchk1 through FlipStartOffset) are ignored. Only the direction flags, end
        ''' conditions and depths reach the feature. The SolidWorks call applies all of them; for
        ''' example, it adds draft when Dchk1 is True and starts from an offset when T0 asks for
        ''' one.
        ''' </summary>
        Public Function FeatureExtrusion2(Sd As Boolean, Flip As Boolean, Dir As Boolean, T1 As Integer, T2 As Integer, D1 As Double, D2 As Double, Dchk1 As Boolean, Dchk2 As Boolean, Ddir1 As Boolean, Ddir2 As Boolean, Dang1 As Double, Dang2 As Double, OffsetReverse1 As Boolean, OffsetReverse2 As Boolean, TranslateSurface1 As Boolean, TranslateSurface2 As Boolean, Merge As Boolean, UseFeatScope As Boolean, UseAutoSelect As Boolean, T0 As Integer, StartOffset As Double, FlipStartOffset As Boolean) As Feature
            Return Extrude("Extrusion", "Extrude", True, Sd, Flip, Dir, T1, T2, D1, D2)
        End Function

        Public Function FeatureCut(Sd As Boolean, Flip As Boolean, Dir As Boolean, T1 As Integer, T2 As Integer, D1 As Double, D2 As Double, Dchk1 As Boolean, Dchk2 As Boolean, Ddir1 As Boolean, Ddir2 As Boolean, Dang1 As Double, Dang2 As Double, OffsetReverse1 As Boolean, OffsetReverse2 As Boolean, TranslateSurface1 As Boolean, TranslateSurface2 As Boolean, NormalCut As Boolean, UseFeatScope As Boolean, UseAutoSelect As Boolean) As Feature
            Return Extrude("Cut", "Cut-Extrude", False, Sd, Flip, Dir, T1, T2, D1, D2)
        End Function

        Public Function FeatureCut3(Sd As Boolean, Flip As Boolean, Dir As Boolean, T1 As Integer, T2 As Integer, D1 As Double, D2 As Double, Dchk1 As Boolean, Dchk2 As Boolean, Ddir1 As Boolean, Ddir2 As Boolean, Dang1 As Double, Dang2 As Double, OffsetReverse1 As Boolean, OffsetReverse2 As Boolean, TranslateSurface1 As Boolean, TranslateSurface2 As Boolean, NormalCut As Boolean, UseFeatScope As Boolean, UseAutoSelect As Boolean, AssemblyFeatureScope As Boolean, AutoSelectComponents As Boolean, PropagateFeatureToParts As Boolean, T0 As Integer, StartOffset As Double, FlipStartOffset As Boolean) As Feature
            Return Extrude("Cut", "Cut-Extrude", False, Sd, Flip, Dir, T1, T2, D1, D2)
        End Function

        ''' <summary>Revolve about the selected axis, else the profile's first construction line (else first line);
        ''' D1 = angle (deg), D2 = second angle when given.</summary>
        Private Function Revolve(typeName As String, baseName As String, boss As Boolean, Angle As Double, ReverseDir As Boolean, Angle2 As Double, RevType As Integer) As Feature
            Dim selAxis = doc.Sel.OfKind(Of RefAxis)().FirstOrDefault()
            Dim sk = doc.TakeProfile()
            If sk Is Nothing OrElse sk.Segments.Count = 0 Then Return Nothing
            Dim lines = sk.Segments.OfType(Of SketchLine)().ToList()
            Dim axis As Object = If(selAxis, If(lines.FirstOrDefault(Function(l) l.ConstructionGeometry), lines.FirstOrDefault()))
            If axis Is Nothing Then Return Nothing
            Dim f As New Feature(doc, typeName, doc.NextName(baseName)) With {.IsBoss = boss}
            doc.Absorb(f, sk)
            f.Definition = New RevolveFeatureData2 With {.AxisObj = axis}
            f.SetArg("axis", If(selAxis IsNot Nothing, selAxis.Name, DirectCast(axis, SketchLine).GetName()))
            f.SetArg("angle", Angle) : f.SetArg("reverse", ReverseDir) : f.SetArg("angle2", Angle2) : f.SetArg("type", RevType)
            f.AddArgDim("angle", 180 / Math.PI)
            If Angle2 <> 0 Then f.AddArgDim("angle2", 180 / Math.PI)
            Return doc.AddFeature(f)
        End Function

        ''' <summary>
        ''' Options, Merge and the feature-scope flags are ignored in this stub, whereas in
        ''' SolidWorks Merge decides whether the revolved body joins the existing body.
        ''' </summary>
        Public Function FeatureRevolve(Angle As Double, ReverseDir As Boolean, Angle2 As Double, RevType As Integer, Options As Integer, Merge As Boolean, UseFeatScope As Boolean, UseAutoSelect As Boolean) As Feature
            Return Revolve("Revolution", "Revolve", True, Angle, ReverseDir, Angle2, RevType)
        End Function

        Public Function FeatureRevolveCut(Angle As Double, ReverseDir As Boolean, Angle2 As Double, RevType As Integer, Options As Integer, UseFeatScope As Boolean, UseAutoSelect As Boolean) As Feature
            Return Revolve("RevCut", "Cut-Revolve", False, Angle, ReverseDir, Angle2, RevType)
        End Function

        ''' <summary>The features selected with mark 4 (pattern seeds).</summary>
        Private Function Seeds() As List(Of Feature)
            Return doc.Sel.Filtered(4).Select(Function(i) TryCast(i.Obj, Feature)).Where(Function(f) f IsNot Nothing).ToList()
        End Function

        ''' <summary>Pattern of the mark-4 features about the mark-1 axis: D1 = count, D2 = spacing (deg).</summary>
        Public Function FeatureCircularPattern2(Number As Integer, Spacing As Double, FlipDirection As Boolean, DName As String, GeometryPattern As Boolean) As Feature
            Dim s = Seeds()
            Dim axis = doc.Sel.Filtered(1).Select(Function(i) TryCast(i.Obj, RefAxis)).FirstOrDefault(Function(a) a IsNot Nothing)
            If s.Count = 0 OrElse axis Is Nothing OrElse Number < 1 Then Return Nothing
            Dim f As New Feature(doc, "CirPattern", doc.NextName("CirPattern"))
            f.SetArg("seeds", String.Join(",", s.Select(Function(x) x.Name)))
            f.SetArg("axis", axis.Name)
            f.SetArg("count", Number) : f.SetArg("spacing", Spacing) : f.SetArg("flip", FlipDirection)
            f.SetArg("dname", DName) : f.SetArg("geometry", GeometryPattern)
            f.AddArgDim("count", 1)
            f.AddArgDim("spacing", 180 / Math.PI)
            Return doc.AddFeature(f)
        End Function

        ''' <summary>Pattern of the mark-4 features along the mark-1 axis: D1 = count, D2 = spacing (mm).</summary>
        Public Function FeatureLinearPattern2(Num1 As Integer, Spacing1 As Double, Num2 As Integer, Spacing2 As Double, FlipDir1 As Boolean, FlipDir2 As Boolean, DName1 As String, DName2 As String, GeometryPattern As Boolean) As Feature
            Dim s = Seeds()
            Dim dir = doc.Sel.Filtered(1).Select(Function(i) TryCast(i.Obj, Feature)).FirstOrDefault(Function(a) a IsNot Nothing)
            If s.Count = 0 OrElse dir Is Nothing OrElse Num1 < 1 Then Return Nothing
            Dim f As New Feature(doc, "LPattern", doc.NextName("LPattern"))
            f.SetArg("seeds", String.Join(",", s.Select(Function(x) x.Name)))
            f.SetArg("direction", dir.Name)
            f.SetArg("count", Num1) : f.SetArg("spacing", Spacing1) : f.SetArg("count2", Num2) : f.SetArg("spacing2", Spacing2)
            f.SetArg("flip", FlipDir1) : f.SetArg("geometry", GeometryPattern)
            f.AddArgDim("count", 1)
            f.AddArgDim("spacing", 1000)
            Return doc.AddFeature(f)
        End Function

        ''' <summary>Loft cut through the mark-1 sketches (at least two) with the mark-2 sketches as guides.</summary>
        Public Function InsertCutBlend(Closed As Boolean, KeepTangency As Boolean, ForceNonRational As Boolean, TessToleranceFactor As Double, StartMatchingType As Integer, EndMatchingType As Integer, IsThinBody As Boolean, Thickness1 As Double, Thickness2 As Double, ThinType As Integer, UseFeatScope As Boolean, UseAutoSelect As Boolean) As Feature
            Dim profiles = doc.SelectedSketches(1)
            Dim guides = doc.SelectedSketches(2)
            If profiles.Count < 2 Then Return Nothing
            Dim f As New Feature(doc, "BlendCut", doc.NextName("Cut-Loft"))
            For Each p In profiles
                doc.Absorb(f, p)
            Next
            If guides.Count > 0 Then f.SetArg("guides", String.Join(",", guides.Select(Function(g) g.Name)))
            f.SetArg("closed", Closed)
            Return doc.AddFeature(f)
        End Function

        ''' <summary>Sweep cut of the mark-1 sketch along the mark-2 path (a helix or a sketch).</summary>
        Private Function SweepCut(twist As Integer) As Feature
            Dim profile = doc.SelectedSketches(1).FirstOrDefault()
            Dim path = doc.Sel.Filtered(2).Select(Function(i) TryCast(i.Obj, Feature)).FirstOrDefault(Function(x) x IsNot Nothing)
            If profile Is Nothing OrElse path Is Nothing Then Return Nothing
            Dim f As New Feature(doc, "SweepCut", doc.NextName("Cut-Sweep"))
            doc.Absorb(f, profile)
            If path.OwnSketch IsNot Nothing Then doc.Absorb(f, path.OwnSketch)
            f.SetArg("path", path.Name)
            f.SetArg("twist", twist)
            f.Definition = New SweepFeatureData With {.PathFeature = path}
            Return doc.AddFeature(f)
        End Function

        Public Function InsertCutSwept3(Propagate As Boolean, Alignment As Boolean, TwistCtrlOption As Integer, KeepTangency As Boolean, BAdvancedSmoothing As Boolean, StartMatchingType As Integer, EndMatchingType As Integer, IsThinBody As Boolean, Thickness1 As Double, Thickness2 As Double, ThinType As Integer, PathAlign As Integer, UseFeatScope As Boolean, UseAutoSelect As Boolean, TwistAngle As Double, BMergeSmoothFaces As Boolean) As Feature
            Return SweepCut(TwistCtrlOption)
        End Function

        Public Function InsertCutSwept5(SweepType As Integer, PathAlign As Integer, TwistCtrlOption As Integer, KeepTangency As Boolean, BAdvancedSmoothing As Boolean, StartMatchingType As Integer, EndMatchingType As Integer, IsThinBody As Boolean, Thickness1 As Double, Thickness2 As Double, ThinType As Integer, Direction As Integer, UseFeatScope As Boolean, UseAutoSelect As Boolean, TwistAngle As Double, BMergeSmoothFaces As Boolean, CircularProfile As Boolean, CircularProfileDiameter As Boolean, AssemblyFeatureScope As Boolean, AutoSelectComponents As Boolean, PropagateFeatureToParts As Integer, ToolBodyType As Integer) As Feature
            Return SweepCut(TwistCtrlOption)
        End Function

        ''' <summary>A plane at a distance (swRefPlaneReferenceConstraint_Distance) from the selected plane.</summary>
        Public Function InsertRefPlane(FirstConstraint As Integer, FirstConstraintValue As Double, SecondConstraint As Integer, SecondConstraintValue As Double, ThirdConstraint As Integer, ThirdConstraintValue As Double) As Object
            ' In this stub only a distance first constraint makes a plane, and the second and
            ' third constraints are ignored. Any other first constraint gives Nothing, whereas
            ' SolidWorks InsertRefPlane also accepts other constraint kinds (such as angle,
            ' parallel or coincident) and combines up to three constraints.
            If FirstConstraint <> SwConst.swRefPlaneReferenceConstraint_e.swRefPlaneReferenceConstraint_Distance Then Return Nothing
            Return doc.InsertRefPlaneAtDistance(FirstConstraintValue)
        End Function
    End Class

End Namespace
