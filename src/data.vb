' Loads calculation XML, either from the calculation file or from a string passed in, and hands
' the document to the SetData of the data object chosen by StrCalctype. PartDataFile returns True
' only when that SetData reports success. An unknown type, a Nothing document or a False result
' all end in False. Errors raised while loading are shown in a message box and also end in False.
#Region "Imports"

Imports System.Xml

#End Region

Module data
    Public Function PartDataFile(ByRef StrCalctype As String, Optional ByRef idxnumber As Short = 0, Optional ByRef xmlStr As String = "---") As Boolean

        'Hier werden die XML-Daten eingelesen und ausgewertet

        Dim xmlData As XmlDocument = Nothing


        On Error GoTo Fehler

        'XML-Daten in Klassenmodule laden
        If xmlStr = "---" Then 'CalcXMLFile vorhanden
            ' xmlStr keeps its default "---" when omitted, which selects reading calcfile through
            ' XML.LoadXML instead of parsing a string.
            xmlData = XML.LoadXML(calcfile, StrCalctype)
        ElseIf xmlStr <> "---" Then 'CalcXMLFile nicht vorhanden
            xmlData = New XmlDocument()
            xmlData.XmlResolver = Nothing
            ' Malformed text makes LoadXml throw, which jumps to Fehler.
            xmlData.LoadXml(xmlStr)
        End If

        If Not xmlData Is Nothing Then
            Select Case StrCalctype
                Case "GearPair"
                    If gear.SetData(xmlData, idxnumber) Then Return True
                Case "PlanetaryGearTrain"
                    If gear.SetData(xmlData, idxnumber) Then Return True
                Case "Shaft"
                    If shaft.SetData(xmlData) Then Return True
                Case "HSJoint"
                    If profil.SetData(xmlData, idxnumber) Then Return True
                Case "Zahnwelle"
                    If gear.SetData(xmlData, idxnumber) Then Return True
                Case "BevelGearPair"
                    If bevelgear.SetData(xmlData, idxnumber) Then Return True
                Case "GearRack"
                    If gear.SetData(xmlData, idxnumber) Then Return True
                Case "ExternalGear"
                    If gear.SetData(xmlData, idxnumber) Then Return True
                Case "InternalGear"
                    If gear.SetData(xmlData, idxnumber) Then Return True
                Case "GearTrain3"
                    If gear.SetData(xmlData, idxnumber) Then Return True
                Case "GearTrain4"
                    If gear.SetData(xmlData, idxnumber) Then Return True
            End Select
        End If


        Exit Function

Fehler:
        ' Err.Description holds the message of the error that jumped here; the function then
        ' returns False.
        MsgBox(Err.Description, , msgboxHeadline)
        Exit Function
    End Function

End Module
