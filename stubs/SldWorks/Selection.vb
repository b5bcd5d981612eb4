' Stand-in for the CAD host (not the real product, no geometry kernel): the selection of a document.
' Each selected object keeps its mark and pick point; the selection type comes from the object's kind
' (see SwConst.swSelectType_e and SelectionMgr.TypeOf_).
Namespace SldWorks

    Friend Class SelItem
        Friend Obj As Object
        Friend Mark As Integer
        Friend Point As Double()
    End Class

    ''' <summary>The selection manager: 1-based indices; mark -1 means "any mark".</summary>
    Public Class SelectionMgr
        Private ReadOnly doc As ModelDoc2
        Friend ReadOnly Items As New List(Of SelItem)

        Friend Sub New(d As ModelDoc2)
            doc = d
        End Sub

        ''' <summary>Selects o (clearing first unless Append); an object already selected only gets the new mark.</summary>
        Friend Sub Add(o As Object, Append As Boolean, Mark As Integer, Optional x As Double = 0, Optional y As Double = 0, Optional z As Double = 0)
            If Not Append Then Items.Clear()
            Dim it = Items.FirstOrDefault(Function(i) i.Obj Is o)
            If it Is Nothing Then
                it = New SelItem With {.Obj = o}
                Items.Add(it)
            End If
            it.Mark = Mark
            it.Point = New Double() {x, y, z}
        End Sub

        Friend Function Filtered(Mark As Integer) As List(Of SelItem)
            If Mark = -1 Then Return Items.ToList()
            Return Items.Where(Function(i) i.Mark = Mark).ToList()
        End Function

        Private Function ItemAt(Index As Integer, Mark As Integer) As SelItem
            Dim l = Filtered(Mark)
            If Index < 1 OrElse Index > l.Count Then Return Nothing
            Return l(Index - 1)
        End Function

        ''' <summary>The selected objects (any mark) of a kind, in selection order.</summary>
        Friend Function OfKind(Of T)() As List(Of T)
            Return Items.Where(Function(i) TypeOf i.Obj Is T).Select(Function(i) CType(i.Obj, T)).ToList()
        End Function

        ''' <summary>The selection type the stand-in reports for an object.</summary>
        Friend Shared Function TypeOf_(o As Object) As Integer
            If TypeOf o Is Feature Then Return DirectCast(o, Feature).SelType
            If TypeOf o Is Face2 Then Return SwConst.swSelectType_e.swSelFACES
            If TypeOf o Is SketchSegment Then Return SwConst.swSelectType_e.swSelSKETCHSEGS
            If TypeOf o Is SketchPoint Then Return SwConst.swSelectType_e.swSelSKETCHPOINTS
            If TypeOf o Is DisplayDimension Then Return SwConst.swSelectType_e.swSelDIMENSIONS
            If TypeOf o Is Note Then Return SwConst.swSelectType_e.swSelNOTES
            If TypeOf o Is View Then Return SwConst.swSelectType_e.swSelDRAWINGVIEWS
            If TypeOf o Is Sheet Then Return SwConst.swSelectType_e.swSelSHEETS
            If TypeOf o Is Attribute Then Return SwConst.swSelectType_e.swSelATTRIBUTES
            Return SwConst.swSelectType_e.swSelNOTHING
        End Function

        Public Function CreateSelectData() As SelectData
            Return New SelectData()
        End Function

        Public Function DeSelect2(Index As Integer, Mark As Integer) As Boolean
            Dim it = ItemAt(Index, Mark)
            If it Is Nothing Then Return False
            Items.Remove(it)
            Return True
        End Function

        Public Function GetSelectedObjectCount() As Integer
            Return Items.Count
        End Function

        Public Function GetSelectedObjectCount2(Mark As Integer) As Integer
            Return Filtered(Mark).Count
        End Function

        Public Function GetSelectedObject2(Index As Integer) As Object
            Return GetSelectedObject6(Index, -1)
        End Function

        Public Function GetSelectedObject3(Index As Integer) As Object
            Return GetSelectedObject6(Index, -1)
        End Function

        Public Function GetSelectedObject5(Index As Integer) As Object
            Return GetSelectedObject6(Index, -1)
        End Function

        Public Function GetSelectedObject6(Index As Integer, Mark As Integer) As Object
            Dim it = ItemAt(Index, Mark)
            Return If(it Is Nothing, Nothing, it.Obj)
        End Function

        Public Function GetSelectedObjectType(Index As Integer) As Integer
            Return GetSelectedObjectType3(Index, -1)
        End Function

        Public Function GetSelectedObjectType2(Index As Integer) As Integer
            Return GetSelectedObjectType3(Index, -1)
        End Function

        Public Function GetSelectedObjectType3(Index As Integer, Mark As Integer) As Integer
            Dim it = ItemAt(Index, Mark)
            Return If(it Is Nothing, SwConst.swSelectType_e.swSelNOTHING, TypeOf_(it.Obj))
        End Function

        ''' <summary>The pick point (x, y, z in metres) of a selection; Nothing when there is no such selection.</summary>
        Public Function GetSelectionPoint2(Index As Integer, Mark As Integer) As Object
            Dim it = ItemAt(Index, Mark)
            Return If(it Is Nothing, Nothing, it.Point.Clone())
        End Function
    End Class

    Public Class SelectData
        Public Property Mark As Integer
    End Class

    ''' <summary>Selection callout; nothing of it is used.</summary>
    Public Class Callout
    End Class

End Namespace
