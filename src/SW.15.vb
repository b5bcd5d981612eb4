Imports SldWorks

Partial Module SW
    ''' <summary>
    ''' Zeigt prompt in der Statusleiste und wartet, bis der Anwender auf das Blatt der Zeichnung
    ''' klickt. Der Klick kommt über das NewSelectionNotify-Ereignis der Zeichnung
    ''' (newSelectionNotify setzt klickpoint); x und y erhalten den Pickpunkt in Blattkoordinaten
    ''' (m). Während des Wartens werden die Nachrichten weiter verarbeitet.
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
    ''' Schreibt die Herstelldaten-Tabelle des Eigenschaftssatzes type (0 Zahnradpaar und
    ''' Planetengetriebe, 1 Zahnwelle, 2 Kegelrad, 3 Außen- und Innenrad, 4 Zahnstange, 5 Ritzel zur
    ''' Zahnstange, 6 Räder der 3-/4-Rad-Getriebe) mit der linken oberen Ecke bei (x, y) auf das
    ''' aktuelle Blatt. Die Zeilen stehen in tables.xml neben dem Add-in: Text aus lang, Wert aus
    ''' GetTableData. Jede Zelle ist eine benannte Notiz (makeCnote), ein zweiter Aufruf auf demselben
    ''' Blatt ändert daher nur die Werte der vorhandenen Tabelle.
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
