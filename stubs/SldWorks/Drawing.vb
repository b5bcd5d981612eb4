' Stand-in for the CAD host (not the real product, no geometry kernel): drawings with sheets, views that
' reference a part by name, notes with their annotation and text format, and the selection event.
Namespace SldWorks

    Public Delegate Sub DDrawingDocEvents_NewSelectionNotifyEventHandler()

    ''' <summary>A drawing. Dump() after the "document"/"property" lines:
    ''' <code>
    ''' sheet Sheet1 current
    '''   view Drawing View1 model=Part1
    '''   note N1 text="z" at=(0.1,0.2) angle=0 height=0.0035 bold italic underline font=Arial color=0 hidden
    ''' pick=(0.1,0.2,0)
    ''' </code></summary>
    Public Class DrawingDoc
        Inherits ModelDoc2
        Friend ReadOnly Sheets As New List(Of Sheet)
        Friend CurrentSheet As Sheet
        ''' <summary>The point of the last click on the sheet (m).</summary>
        Friend LastPick As Double()

        ''' <summary>Raised when the user clicks on the sheet or selects something. VB events cannot have a return
        ''' value, so the delegate is a Sub; a handler "Function newSelectionNotify() As Integer" still binds with
        ''' AddHandler ... AddressOf (the result is dropped).</summary>
        Public Event NewSelectionNotify As DDrawingDocEvents_NewSelectionNotifyEventHandler

        Friend Sub New(app As SldWorks, title As String)
            MyBase.New(app, title, SwConst.swDocumentTypes_e.swDocDRAWING)
            CurrentSheet = New Sheet With {.Name = "Sheet1"}
            Sheets.Add(CurrentSheet)
        End Sub

        Public Function GetCurrentSheet() As Object
            Return CurrentSheet
        End Function

        ''' <summary>A note on the current sheet at (0, 0), named "DetailItem&lt;n&gt;" until renamed.</summary>
        Public Function InsertNote(Text As String) As Note
            Dim n As New Note(Me, CurrentSheet, NextName("DetailItem"), Text)
            CurrentSheet.Notes.Add(n)
            Return n
        End Function

        ''' <summary>Host extra (the start's "view" command, for tests): a view of an open part on the current sheet.</summary>
        Public Function AddView(part As ModelDoc2) As View
            Dim v As New View With {.Name = NextName("Drawing View"), .ModelName = part.Title}
            CurrentSheet.Views.Add(v)
            Return v
        End Function

        ''' <summary>Host extra (the start's "click" command, for tests): a user's click at (x, y) m on the sheet;
        ''' selects the sheet there, keeps the pick point and raises NewSelectionNotify.</summary>
        Public Sub Click(x As Double, y As Double)
            LastPick = New Double() {x, y, 0}
            Sel.Add(CurrentSheet, False, 0, x, y, 0)
            RaiseSelectionNotify()
        End Sub

        Friend Sub RaiseSelectionNotify()
            RaiseEvent NewSelectionNotify()
        End Sub

        Friend Overrides Function FindForSelect(name As String, type As String) As Object
            Select Case type.ToUpperInvariant()
                Case "NOTE"
                    Dim at = name.LastIndexOf("@"c)
                    Dim sh = If(at < 0, CurrentSheet, Sheets.FirstOrDefault(Function(s) String.Equals(s.Name, name.Substring(at + 1), StringComparison.OrdinalIgnoreCase)))
                    If sh Is Nothing Then Return Nothing
                    Dim nn = If(at < 0, name, name.Substring(0, at))
                    Return sh.Notes.FirstOrDefault(Function(n) String.Equals(n.NoteName, nn, StringComparison.OrdinalIgnoreCase))
                Case "DRAWINGVIEW"
                    Return Sheets.SelectMany(Function(s) s.Views).FirstOrDefault(Function(v) String.Equals(v.Name, name, StringComparison.OrdinalIgnoreCase))
                Case "SHEET"
                    Return Sheets.FirstOrDefault(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
            End Select
            Return MyBase.FindForSelect(name, type)
        End Function

        Friend Overrides Function DeleteObject(o As Object, withAbsorbed As Boolean) As Boolean
            For Each s In Sheets
                If s.Notes.Remove(TryCast(o, Note)) OrElse s.Views.Remove(TryCast(o, View)) Then Return True
            Next
            Return MyBase.DeleteObject(o, withAbsorbed)
        End Function

        Friend Overrides Sub DumpBody(sb As Text.StringBuilder)
            For Each s In Sheets
                sb.AppendLine("sheet " & s.Name & If(s Is CurrentSheet, " current", ""))
                For Each v In s.Views
                    sb.AppendLine("  view " & v.Name & " model=" & v.ModelName)
                Next
                For Each n In s.Notes
                    sb.AppendLine("  " & n.Describe())
                Next
            Next
            If LastPick IsNot Nothing Then sb.AppendLine("pick=" & Fmt.Pt(LastPick))
        End Sub
    End Class

    Public Class Sheet
        Friend Name As String
        Friend ReadOnly Views As New List(Of View)
        Friend ReadOnly Notes As New List(Of Note)

        Public Function GetName() As String
            Return Name
        End Function
    End Class

    ''' <summary>A drawing view; its model is an open part, by title.</summary>
    Public Class View
        Friend ModelName As String

        Public Property Name As String

        Public Function GetReferencedModelName() As String
            Return ModelName
        End Function
    End Class

    Public Class Note
        Private ReadOnly doc As DrawingDoc
        Friend ReadOnly Sheet As Sheet
        Friend NoteName As String
        Friend Text As String
        Friend X, Y As Double
        Friend Balloon As String = ""
        Friend ReadOnly Annotation As Annotation
        Friend Format As New TextFormat()

        Friend Sub New(doc As DrawingDoc, sheet As Sheet, name As String, text As String)
            Me.doc = doc
            Me.Sheet = sheet
            NoteName = name
            Me.Text = text
            Annotation = New Annotation(Me)
        End Sub

        ''' <summary>Angle in radians.</summary>
        Public Property Angle As Double
        Public Property Visible As Boolean = True

        Public Function GetName() As String
            Return NoteName
        End Function

        Public Function SetName(NameIn As String) As Boolean
            If String.IsNullOrEmpty(NameIn) Then Return False
            NoteName = NameIn
            Return True
        End Function

        Public Function SetText(TextIn As String) As Boolean
            Text = If(TextIn, "")
            Return True
        End Function

        Public Function SetBalloon(Style As Integer, Size As Integer) As Boolean
            Balloon = If(Style = 0, "", "balloon=" & Style & "/" & Size)
            Return True
        End Function

        Public Function GetAnnotation() As Annotation
            Return Annotation
        End Function

        Friend Function Describe() As String
            Dim f = Format
            Return "note " & NoteName & " text=""" & Fmt.Esc(Text) & """ at=(" & Fmt.Num(X) & "," & Fmt.Num(Y) & ") angle=" & Fmt.Num(Angle) &
                " height=" & Fmt.Num(f.CharHeight) & If(f.Bold, " bold", "") & If(f.Italic, " italic", "") & If(f.Underline, " underline", "") &
                If(String.IsNullOrEmpty(f.TypeFaceName), "", " font=" & f.TypeFaceName) & " color=" & Annotation.Color &
                If(Balloon = "", "", " " & Balloon) & If(Visible, "", " hidden")
        End Function
    End Class

    ''' <summary>The annotation of a note: position, name, colour, text format.</summary>
    Public Class Annotation
        Private ReadOnly note As Note

        Friend Sub New(n As Note)
            note = n
        End Sub

        Public Property Color As Integer

        Public Function SetPosition(X As Double, Y As Double, Z As Double) As Boolean
            note.X = X
            note.Y = Y
            Return True
        End Function

        Public Function SetName(NameIn As String) As Boolean
            Return note.SetName(NameIn)
        End Function

        ''' <summary>A copy of the note's text format; changes take effect with SetTextFormat.</summary>
        Public Function GetTextFormat(Index As Integer) As TextFormat
            Return note.Format.Copy()
        End Function

        Public Function SetTextFormat(Index As Integer, UseDoc As Boolean, TextFormat As TextFormat) As Boolean
            If TextFormat Is Nothing Then Return False
            note.Format = If(UseDoc, New TextFormat(), TextFormat.Copy())
            Return True
        End Function
    End Class

    ''' <summary>Text format; CharHeight in m, CharHeightInPts in points (1 pt = 0.0254/72 m), the two linked.</summary>
    Public Class TextFormat
        Public Property CharHeight As Double = 0.0035
        Public Property Bold As Boolean
        Public Property Italic As Boolean
        Public Property Underline As Boolean
        Public Property TypeFaceName As String = ""

        Public Property CharHeightInPts As Integer
            Get
                Return CInt(Math.Round(CharHeight * 72 / 0.0254))
            End Get
            Set(value As Integer)
                CharHeight = value * 0.0254 / 72
            End Set
        End Property

        Friend Function Copy() As TextFormat
            Return DirectCast(MemberwiseClone(), TextFormat)
        End Function
    End Class

End Namespace
