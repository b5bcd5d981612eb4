#Region "Imports"

Imports System.Xml

#End Region

''' <summary>
''' Holds one shaft-hub joint (HSJoint) as read by SetData: typ 1 a serrated joint
''' (Kerbverzahnung, straight flanks), typ 2 a splined joint (Keilwelle, parallel-sided splines).
''' Lengths in mm, angles in degrees.
''' </summary>
Class ClProfil

    ''' <summary>
    ''' One member of the joint: the shaft (element Shaft) or the hub (element Hub).
    ''' </summary>
    Public Class ClProfilTeil
        Public da As Double         'Kopfkreis (Welle außen, Nabe innen)
        Public df As Double         'Fußkreis (Welle innen, Nabe außen)
        Public e As Double          'typ 1: Lückenweite auf dem Teilkreis
        Public width As Double      'typ 2: Keilbreite der Welle, Nutbreite der Nabe
        Public dOuter As Double     'Nabe: Außendurchmesser
    End Class

    Public typ As Short             '1 Kerbverzahnung, 2 Keilwelle
    Public z As Integer             'Zähnezahl bzw. Anzahl der Keile
    Public b As Double              'tragende Länge
    Public d As Double              'typ 1: Teilkreis
    Public flankAngle As Double     'typ 1: Winkel zwischen den Flanken einer Lücke
    Public welle As ClProfilTeil
    Public nabe As ClProfilTeil

    Public XML_Data As XmlDocument                    'XML-Daten als LoadXML

    ''' <summary>
    ''' Reads the HSJoint calculation of variant hstyp (Calculation/@typ). Returns True only for a
    ''' whole read: the document is an HSJoint of that typ and every dimension its builder needs is
    ''' there and fits (shaft root inside its tip, hub tip inside its root inside its outer
    ''' diameter, the flank angle above the pitch angle 360/z). Otherwise the data kept before
    ''' stay as they were, XML_Data included.
    ''' </summary>
    Public Function SetData(ByRef objCalcXML As XmlDocument, ByRef hstyp As Short) As Boolean
        Try
            Dim calculation As XmlNode = objCalcXML.GetElementsByTagName("Calculation")(0)
            Dim joint As XmlNode = objCalcXML.GetElementsByTagName("HSJoint")(0)
            If calculation Is Nothing Or joint Is Nothing Then Return False
            If XML.getAttrValue(calculation, "type") <> "HSJoint" Or XML.getAttrValue(calculation, "typ") <> CStr(hstyp) Then Return False

            Dim neuZ As Integer = CInt(XML.getAttrValuedbl(joint, "z"))
            Dim neuB As Double = XML.getAttrValuedbl(joint, "b")
            Dim neuD As Double = XML.getAttrValuedbl(joint, "d")
            Dim neuFlankAngle As Double = XML.getAttrValuedbl(joint, "flankAngle")
            Dim neuWelle As ClProfilTeil = leseTeil(joint, "Shaft")
            Dim neuNabe As ClProfilTeil = leseTeil(joint, "Hub")

            If neuZ < 2 Or neuB <= 0 Then Return False
            If Not (0 < neuWelle.df And neuWelle.df < neuWelle.da) Then Return False
            If Not (0 < neuNabe.da And neuNabe.da < neuNabe.df And neuNabe.df < neuNabe.dOuter) Then Return False
            If hstyp = 1 Then
                ' The hub's gap takes a shaft tooth, whose flanks enclose flankAngle - 360/z.
                If neuD <= 0 Or neuFlankAngle <= 360 / neuZ Or neuFlankAngle >= 180 Or neuWelle.e <= 0 Or neuNabe.e <= 0 Then Return False
            ElseIf neuWelle.width <= 0 Or neuNabe.width <= 0 Then
                Return False
            End If

            typ = hstyp
            z = neuZ
            b = neuB
            d = neuD
            flankAngle = neuFlankAngle
            welle = neuWelle
            nabe = neuNabe
            ' XML_Data is assigned only after all reading succeeded.
            XML_Data = objCalcXML
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The member of that element name under the joint; a missing element throws, which SetData
    ''' turns into False.
    ''' </summary>
    Private Function leseTeil(ByVal joint As XmlNode, ByVal name As String) As ClProfilTeil
        Dim node As XmlNode = joint.Item(name)
        Dim teil As New ClProfilTeil
        teil.da = XML.getAttrValuedbl(node, "da")
        teil.df = XML.getAttrValuedbl(node, "df")
        teil.e = XML.getAttrValuedbl(node, "e")
        teil.width = XML.getAttrValuedbl(node, "width")
        teil.dOuter = XML.getAttrValuedbl(node, "dOuter")
        Return teil
    End Function

End Class
