' Stand-in for the CAD host (not the real product, no geometry kernel): attribute definitions, attribute
' instances on features and their parameters (string values kept as set).
Namespace SldWorks

    ''' <summary>A definition made by SldWorks.DefineAttribute; instances need it registered.</summary>
    Public Class AttributeDef
        Private ReadOnly app As SldWorks
        Friend ReadOnly Name As String
        Friend ReadOnly ParamNames As New List(Of String)
        Private registered As Boolean

        Friend Sub New(app As SldWorks, name As String)
            Me.app = app
            Me.Name = name
        End Sub

        Public Function AddParameter(NameIn As String, Type As Integer, DefaultValue As Double, Options As Integer) As Boolean
            If registered OrElse String.IsNullOrEmpty(NameIn) OrElse ParamNames.Contains(NameIn, StringComparer.OrdinalIgnoreCase) Then Return False
            ParamNames.Add(NameIn)
            Return True
        End Function

        ''' <summary>Registers the definition under its name (a definition of the same name may be registered again).</summary>
        Public Function Register() As Boolean
            registered = True
            app.AttrDefs(Name) = Me
            Return True
        End Function

        ''' <summary>An instance named InstanceName on OwnerObj (a feature; Nothing = the document), with one
        ''' parameter per defined parameter; Nothing when the definition is not registered or the name is taken.</summary>
        Public Function CreateInstance5(OwnerDoc As ModelDoc2, OwnerObj As Object, InstanceName As String, Options As Integer, ConfigurationOption As Integer) As Attribute
            If Not registered OrElse OwnerDoc Is Nothing OrElse String.IsNullOrEmpty(InstanceName) Then Return Nothing
            If OwnerDoc.Attributes.Any(Function(a) String.Equals(a.Name, InstanceName, StringComparison.OrdinalIgnoreCase)) Then Return Nothing
            Dim att As New Attribute(OwnerDoc, Name, InstanceName, TryCast(OwnerObj, Entity))
            For Each p In ParamNames
                att.Params.Add(p, New Parameter())
            Next
            OwnerDoc.Attributes.Add(att)
            Return att
        End Function
    End Class

    ''' <summary>An attribute instance; selectable as "ATTRIBUTE" by its name.</summary>
    Public Class Attribute
        Private ReadOnly doc As ModelDoc2
        Friend ReadOnly DefName As String
        Friend ReadOnly Name As String
        Friend ReadOnly Owner As Entity
        Friend ReadOnly Params As New Dictionary(Of String, Parameter)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(doc As ModelDoc2, defName As String, name As String, owner As Entity)
            Me.doc = doc
            Me.DefName = defName
            Me.Name = name
            Me.Owner = owner
        End Sub

        ''' <summary>The entity the attribute is on (the owning feature).</summary>
        Public Function GetEntity() As Object
            Return Owner
        End Function

        Public Function GetParameter(NameIn As String) As Object
            Dim p As Parameter = Nothing
            Params.TryGetValue(NameIn, p)
            Return p
        End Function

        ''' <summary>The selected attribute object's attribute: itself.</summary>
        Public Function GetSpecificFeature() As Object
            Return Me
        End Function

        Public Function Delete(SaveUndo As Boolean) As Boolean
            Return doc.Attributes.Remove(Me)
        End Function

        Friend Function Describe() As String
            Return "attribute " & Name & " def=" & DefName & String.Concat(Params.Select(Function(kv) " " & kv.Key & "=" & Fmt.Esc(kv.Value.Value)))
        End Function
    End Class

    Public Class Parameter
        Friend Value As String = ""

        Public Function GetStringValue() As String
            Return Value
        End Function

        Public Function SetStringValue(StringValue As String) As Boolean
            Value = If(StringValue, "")
            Return True
        End Function
    End Class

End Namespace
