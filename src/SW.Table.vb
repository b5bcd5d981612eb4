Imports SldWorks

Partial Module SW
    ''' <summary>
    ''' Shows prompt in the status bar and waits until the user clicks on the drawing's sheet.
    ''' The click comes through the drawing's NewSelectionNotify event (newSelectionNotify sets
    ''' klickpoint); x and y get the pick point in sheet coordinates (m). While waiting, the
    ''' messages are still processed.
    ''' </summary>
    Public Sub getselpoint(ByRef Model As ModelDoc2, ByRef x As Double, ByRef y As Double, ByRef prompt As String)
        Dim swDrawing As DrawingDoc = Nothing
        Dim swSelMgr As SelectionMgr = Nothing
        Dim swFrame As Object = Nothing
        Dim punkt As Object = Nothing
        Dim handler As DDrawingDocEvents_NewSelectionNotifyEventHandler = AddressOf newSelectionNotify

        swDrawing = Model
        swFrame = SWApp.Frame()
        swFrame.SetStatusBarText(prompt)

        klickpoint = False
        AddHandler swDrawing.NewSelectionNotify, handler
        'Warten auf den Klick; wird das Add-in dabei entladen (SWApp = Nothing), gibt es keinen Punkt
        Do Until klickpoint Or SWApp Is Nothing
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(20)
        Loop
        RemoveHandler swDrawing.NewSelectionNotify, handler
        swFrame.SetStatusBarText("")
        If Not klickpoint Then Throw New OperationCanceledException()

        'Pickpunkt der Selektion, die den Klick gemeldet hat
        swSelMgr = Model.SelectionManager
        punkt = swSelMgr.GetSelectionPoint2(1, -1)
        x = punkt(0)
        y = punkt(1)

        If Not swSelMgr Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(swSelMgr) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(swSelMgr)
            swSelMgr = Nothing
        End If
        If Not swFrame Is Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject(swFrame) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(swFrame)
            swFrame = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Writes the production-data table of property set type (0 gear pair and planetary gear,
    ''' 1 Zahnwelle, 2 bevel gear, 3 external and internal gear, 4 rack, 5 pinion to the rack,
    ''' 6 gears of the 3-/4-gear trains) with its upper left corner at (x, y) on the current sheet.
    ''' The rows stand in tables.xml beside the add-in: text from lang, value from GetTableData.
    ''' Each cell is a named note (makeCnote), so a second call on the same sheet only changes the
    ''' values of the existing table.
    ''' </summary>
    Public Sub makeTable(ByRef drawing As Object, ByRef x As Double, ByRef y As Double, ByRef type As Integer)
        Dim layout As New System.Xml.XmlDocument()
        Dim tabelle As System.Xml.XmlNode
        Dim zeile As System.Xml.XmlNode
        Dim zeilenhoehe, spaltenabstand, posx, posy As Double
        Dim i As Integer
        Dim notename, schluessel, text As String

        Try
            layout.XmlResolver = Nothing
            layout.Load(System.IO.Path.Combine(Allgemeines.addinFolder(), "tables.xml"))
        Catch ex As Exception
            MsgBox(lang.getText("err_tablelayout") & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, msgboxHeadline)
            Exit Sub
        End Try
        zeilenhoehe = XML.getAttrValuedbl(layout.DocumentElement, "rowheight")
        spaltenabstand = XML.getAttrValuedbl(layout.DocumentElement, "valueoffset")
        tabelle = layout.SelectSingleNode("/tables/table[@set='" & type & "']")
        If tabelle Is Nothing Then Exit Sub

        'Zeile i: Text in Spalte 0 bei x, Wert in Spalte 1 bei x + spaltenabstand
        i = 0
        For Each zeile In tabelle.SelectNodes("row")
            posy = y - i * zeilenhoehe

            schluessel = XML.getAttrValue(zeile, "label")
            text = lang.getText(schluessel)
            notename = "eA_Tab" & type & "_" & i & "_0"
            makeCnote(drawing, x, posy, notename, text, False, 0.0, False, False, False, False, "", "", False)

            schluessel = XML.getAttrValue(zeile, "value")
            text = GetTableData(schluessel, type)
            notename = "eA_Tab" & type & "_" & i & "_1"
            posx = x + spaltenabstand
            makeCnote(drawing, posx, posy, notename, text, False, 0.0, False, False, False, False, "", "", False)

            i = i + 1
        Next
    End Sub
End Module
