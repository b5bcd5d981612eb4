#Region "Imports"

Imports System.Xml

#End Region

''' <summary>
''' Holds one shaft as read by SetData: the segments of the outer contour and of the bore, each in
''' the order of the XML along the shaft axis, the first one starting at the left end face.
''' </summary>
Class ClShaft

    ''' <summary>
    ''' One segment of the outer contour (Segment) or of the bore (HollowSegment). Lengths and
    ''' diameters in mm; diameter_1 at the segment's start, diameter_2 at its end, so they differ
    ''' on a cone. A hollow segment with both diameters 0 is a stretch without bore.
    ''' </summary>
    Public Class ClSegment
        Public Segx As Integer          'id
        Public SegLength As Double      'Länge
        Public SegD1 As Double          'Durchmesser am Anfang
        Public SegD2 As Double          'Durchmesser am Ende
    End Class

    Private segmente As New List(Of ClSegment)
    Private hohlSegmente As New List(Of ClSegment)

    Public XML_Data As XmlDocument                    'XML-Daten als LoadXML

    ''' <summary>
    ''' Reads every Segment and HollowSegment element (id, length, diameter_1, diameter_2). Returns
    ''' True only for a whole read: at least one Segment, every length above 0, every outer
    ''' diameter above 0 and no bore diameter below 0. Otherwise the data kept before stay as they
    ''' were, XML_Data included.
    ''' </summary>
    Public Function SetData(ByRef objCalcXML As XmlDocument) As Boolean
        Try
            Dim neueSegmente As List(Of ClSegment) = leseSegmente(objCalcXML.GetElementsByTagName("Segment"), 0.0)
            Dim neueHohlSegmente As List(Of ClSegment) = leseSegmente(objCalcXML.GetElementsByTagName("HollowSegment"), -1.0)
            If neueSegmente Is Nothing Or neueHohlSegmente Is Nothing Then Return False
            If neueSegmente.Count = 0 Then Return False

            segmente = neueSegmente
            hohlSegmente = neueHohlSegmente
            ' XML_Data is assigned only after all reading succeeded.
            XML_Data = objCalcXML
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The segments of the list, or Nothing when a length is not above 0 or a diameter is not
    ''' above dmin.
    ''' </summary>
    Private Function leseSegmente(ByVal nodes As XmlNodeList, ByVal dmin As Double) As List(Of ClSegment)
        Dim liste As New List(Of ClSegment)
        For Each node As XmlNode In nodes
            Dim seg As New ClSegment
            seg.Segx = CInt(XML.getAttrValuedbl(node, "id"))
            seg.SegLength = XML.getAttrValuedbl(node, "length")
            seg.SegD1 = XML.getAttrValuedbl(node, "diameter_1")
            seg.SegD2 = XML.getAttrValuedbl(node, "diameter_2")
            If seg.SegLength <= 0 Or seg.SegD1 <= dmin Or seg.SegD2 <= dmin Then Return Nothing
            liste.Add(seg)
        Next
        Return liste
    End Function

    Public ReadOnly Property CountSegments As Integer
        Get
            Return segmente.Count
        End Get
    End Property

    Public Function GetSegment(ByVal i As Integer) As ClSegment
        Return segmente(i)
    End Function

    Public ReadOnly Property CountHollowSegments As Integer
        Get
            Return hohlSegmente.Count
        End Get
    End Property

    Public Function GetHollowSegment(ByVal i As Integer) As ClSegment
        Return hohlSegmente(i)
    End Function

End Class
