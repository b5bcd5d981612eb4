' Stand-in for the CAD host (not the real product, no geometry kernel): sketches and their segments.
' A 2D sketch keeps coordinates as given (sketch plane coordinates, m); a 3D sketch model coordinates.
' Relations added with SketchAddConstraints are kept as names on the segments and points.
Namespace SldWorks

    ''' <summary>Opens/closes sketches and creates segments in the open sketch.</summary>
    Public Class SketchManager
        Private ReadOnly doc As ModelDoc2
        Private addToDBFlag As Boolean

        Friend Sub New(d As ModelDoc2)
            doc = d
        End Sub

        ''' <summary>The open sketch, Nothing when none is open.</summary>
        Public ReadOnly Property ActiveSketch As Sketch
            Get
                Return doc.ActiveSk
            End Get
        End Property

        ''' <summary>Set as a property (AddToDB = True) or called with the value (AddToDB(True)); kept, no effect here.</summary>
        Public Property AddToDB(Optional setValue As Object = Nothing) As Boolean
            Get
                If setValue IsNot Nothing Then addToDBFlag = CBool(setValue)
                Return addToDBFlag
            End Get
            Set(value As Boolean)
                addToDBFlag = value
            End Set
        End Property

        ''' <summary>Toggles a 2D sketch: closes the open one; else edits a selected sketch or opens a new one
        ''' on the selected plane or planar face (nothing happens when neither is selected).</summary>
        Public Sub InsertSketch(UpdateEditRebuild As Boolean)
            If doc.ActiveSk IsNot Nothing Then
                doc.CloseSketch()
                Return
            End If
            Dim first = doc.Sel.GetSelectedObject6(1, -1)
            Dim f = TryCast(first, Feature)
            If f IsNot Nothing AndAlso f.OwnSketch IsNot Nothing Then
                doc.Sel.Items.Clear()
                doc.ActiveSk = f.OwnSketch
            ElseIf TypeOf first Is RefPlane OrElse (TypeOf first Is Face2 AndAlso DirectCast(first, Face2).N IsNot Nothing) Then
                doc.OpenNewSketch(False, DirectCast(first, Entity))
            End If
        End Sub

        ''' <summary>Toggles a 3D sketch.</summary>
        Public Sub Insert3DSketch(UpdateEditRebuild As Boolean)
            If doc.ActiveSk IsNot Nothing Then
                doc.CloseSketch()
            Else
                doc.OpenNewSketch(True, Nothing)
            End If
        End Sub

        Public Function CreateLine(X1 As Double, Y1 As Double, Z1 As Double, X2 As Double, Y2 As Double, Z2 As Double) As SketchLine
            Dim s = doc.ActiveSk
            If s Is Nothing Then Return Nothing
            Return s.AddSeg(New SketchLine(s, New SketchPoint(s, X1, Y1, Z1), New SketchPoint(s, X2, Y2, Z2)))
        End Function

        ''' <summary>An arc: centre, start and end point (m); Direction 1 counter-clockwise, -1 clockwise.</summary>
        Public Function CreateArc(XC As Double, YC As Double, Zc As Double, Xp1 As Double, Yp1 As Double, Zp1 As Double, Xp2 As Double, Yp2 As Double, Zp2 As Double, Direction As Short) As SketchSegment
            Dim s = doc.ActiveSk
            If s Is Nothing Then Return Nothing
            Dim c As New SketchPoint(s, XC, YC, Zc)
            Dim r = Math.Sqrt((Xp1 - XC) ^ 2 + (Yp1 - YC) ^ 2 + (Zp1 - Zc) ^ 2)
            Return s.AddSeg(New SketchArc(s, c, r) With {.StartP = New SketchPoint(s, Xp1, Yp1, Zp1), .EndP = New SketchPoint(s, Xp2, Yp2, Zp2), .Direction = Direction})
        End Function

        Public Function CreateCircleByRadius(XC As Double, Yc As Double, Zc As Double, Radius As Double) As SketchArc
            Dim s = doc.ActiveSk
            If s Is Nothing Then Return Nothing
            Return s.AddSeg(New SketchArc(s, New SketchPoint(s, XC, Yc, Zc), Radius))
        End Function

        ''' <summary>A spline through the points of a flat x,y,z array.</summary>
        Public Function CreateSpline2(PointData As Object, SimulateNaturalEnds As Boolean) As SketchSpline
            Dim s = doc.ActiveSk
            If s Is Nothing OrElse PointData Is Nothing Then Return Nothing
            Return s.AddSeg(New SketchSpline(s, PointData))
        End Function

        ''' <summary>Converts the edges of the selected faces into the open sketch. The stand-in's faces have no
        ''' edges, so this converts nothing and returns False.</summary>
        Public Function SketchUseEdge(Chain As Boolean) As Boolean
            Return False
        End Function

        ''' <summary>Copies the selected segments of other sketches into the open sketch (relation "sgONEDGE").</summary>
        Public Function SketchUseEdge2(Chain As Boolean) As Boolean
            Dim s = doc.ActiveSk
            If s Is Nothing Then Return False
            Dim done As Boolean = False
            For Each seg In doc.Sel.OfKind(Of SketchSegment)()
                If seg.Sketch IsNot s Then
                    s.AddSeg(seg.CopyTo(s)).Constraints.Add("sgONEDGE")
                    done = True
                End If
            Next
            Return done
        End Function
    End Class

    ''' <summary>A sketch; its feature ("ProfileFeature" / "3DProfileFeature") is in the feature tree.</summary>
    Public Class Sketch
        Friend Feature As Feature
        Friend Is3D As Boolean
        ''' <summary>The plane or face the sketch lies on (Nothing for a 3D sketch).</summary>
        Friend Plane As Entity
        Friend ReadOnly Segments As New List(Of SketchSegment)
        Private ReadOnly segCounters As New Dictionary(Of String, Integer)

        Public ReadOnly Property Name As String
            Get
                Return Feature.Name
            End Get
        End Property

        ''' <summary>Adds a segment and names it Line&lt;n&gt;/Arc&lt;n&gt;/Spline&lt;n&gt; (numbered per sketch and kind).</summary>
        Friend Function AddSeg(Of T As SketchSegment)(seg As T) As T
            Dim n As Integer = 0
            segCounters.TryGetValue(seg.KindName, n)
            n += 1
            segCounters(seg.KindName) = n
            seg.SegName = seg.KindName & n
            Segments.Add(seg)
            Return seg
        End Function

        ''' <summary>The segments (an empty array for an empty sketch).</summary>
        Public Function GetSketchSegments() As Object
            Return Segments.Cast(Of Object)().ToArray()
        End Function

        ''' <summary>The sketch plane entity; EntityType is its selection type (swSelDATUMPLANES = 4 for a plane).</summary>
        Public Function GetReferenceEntity(ByRef EntityType As Integer) As Entity
            EntityType = SelectionMgr.TypeOf_(Plane)
            Return Plane
        End Function
    End Class

    Public MustInherit Class SketchSegment
        Inherits Entity
        Friend Sketch As Sketch
        Friend SegName As String

        Friend Sub New(s As Sketch)
            Sketch = s
            Doc = s.Feature.Doc
        End Sub

        Public Property ConstructionGeometry As Boolean

        ''' <summary>The segment's name in its sketch (Line1, Arc1, Spline1 ...).</summary>
        Public Function GetName() As String
            Return SegName
        End Function

        Friend MustOverride ReadOnly Property KindName As String

        Friend MustOverride Function CopyTo(s As Sketch) As SketchSegment

        ''' <summary>One Dump line.</summary>
        Friend MustOverride Function Describe() As String

        Protected Function Tail() As String
            Return If(ConstructionGeometry, " construction", "") & Fmt.Rel(Constraints)
        End Function
    End Class

    Public Class SketchLine
        Inherits SketchSegment
        Friend P1, P2 As SketchPoint

        Friend Sub New(s As Sketch, p1 As SketchPoint, p2 As SketchPoint)
            MyBase.New(s)
            Me.P1 = p1 : Me.P2 = p2
        End Sub

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Line"
            End Get
        End Property

        Public Function GetStartPoint2() As SketchPoint
            Return P1
        End Function

        Public Function GetEndPoint2() As SketchPoint
            Return P2
        End Function

        Friend Overrides Function CopyTo(s As Sketch) As SketchSegment
            Return New SketchLine(s, P1.CopyTo(s), P2.CopyTo(s))
        End Function

        Friend Overrides Function Describe() As String
            Return "line " & P1.Describe() & "-" & P2.Describe() & Tail()
        End Function
    End Class

    ''' <summary>A circle, or an arc when it has start and end points.</summary>
    Public Class SketchArc
        Inherits SketchSegment
        Friend Center As SketchPoint
        Friend Radius As Double
        Friend StartP, EndP As SketchPoint
        Friend Direction As Integer

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Arc"
            End Get
        End Property

        Friend Sub New(s As Sketch, c As SketchPoint, r As Double)
            MyBase.New(s)
            Center = c : Radius = r
        End Sub

        Public Function GetCenterPoint2() As SketchPoint
            Return Center
        End Function

        Friend Overrides Function CopyTo(s As Sketch) As SketchSegment
            Return New SketchArc(s, Center.CopyTo(s), Radius) With {.StartP = StartP?.CopyTo(s), .EndP = EndP?.CopyTo(s), .Direction = Direction}
        End Function

        Friend Overrides Function Describe() As String
            If StartP Is Nothing Then Return "circle c=" & Center.Describe() & " r=" & Fmt.Num(Radius) & Tail()
            Return "arc c=" & Center.Describe() & " start=" & StartP.Describe() & " end=" & EndP.Describe() & " r=" & Fmt.Num(Radius) & " dir=" & Direction & Tail()
        End Function
    End Class

    Public Class SketchSpline
        Inherits SketchSegment
        Friend ReadOnly Points As New List(Of SketchPoint)

        Friend Sub New(s As Sketch, pointData As Object)
            MyBase.New(s)
            Dim a = CType(pointData, Double())
            For i = 0 To a.Length - 3 Step 3
                Points.Add(New SketchPoint(s, a(i), a(i + 1), a(i + 2)))
            Next
        End Sub

        Private Sub New(s As Sketch, pts As IEnumerable(Of SketchPoint))
            MyBase.New(s)
            Points.AddRange(pts)
        End Sub

        Friend Overrides ReadOnly Property KindName As String
            Get
                Return "Spline"
            End Get
        End Property

        Public Function GetPointCount() As Integer
            Return Points.Count
        End Function

        ''' <summary>The spline's points (SketchPoint objects).</summary>
        Public Function GetPoints2() As Object
            Return Points.Cast(Of Object)().ToArray()
        End Function

        Friend Overrides Function CopyTo(s As Sketch) As SketchSegment
            Return New SketchSpline(s, Points.Select(Function(p) p.CopyTo(s)).ToList())
        End Function

        Friend Overrides Function Describe() As String
            Return "spline " & Points.Count & " points " & String.Join(" ", Points.Select(Function(p) p.Describe())) & Tail()
        End Function
    End Class

    Public Class SketchPoint
        Inherits Entity
        Friend Sketch As Sketch
        Friend PX, PY, PZ As Double

        Friend Sub New(s As Sketch, x As Double, y As Double, z As Double)
            Sketch = s
            Doc = s.Feature.Doc
            PX = x : PY = y : PZ = z
        End Sub

        Public ReadOnly Property X As Double
            Get
                Return PX
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return PY
            End Get
        End Property

        Public Function GetSketch() As Sketch
            Return Sketch
        End Function

        Public Function SetCoords(XIn As Double, YIn As Double, ZIn As Double) As Boolean
            PX = XIn : PY = YIn : PZ = ZIn
            Return True
        End Function

        Friend Function CopyTo(s As Sketch) As SketchPoint
            Return New SketchPoint(s, PX, PY, PZ)
        End Function

        Friend Function Describe() As String
            Return "(" & Fmt.Num(PX) & "," & Fmt.Num(PY) & "," & Fmt.Num(PZ) & ")" & Fmt.Rel(Constraints)
        End Function
    End Class

End Namespace
