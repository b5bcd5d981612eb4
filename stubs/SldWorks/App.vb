' Stand-in for the CAD host (not the real product, no geometry kernel): the application object.
' It keeps the open documents, user preferences, attribute definitions and the add-in's menus.
Imports System.IO

Namespace SldWorks

    ''' <summary>The application: documents from the default templates, preferences, menus.</summary>
    Public Class SldWorks
        Friend ReadOnly Docs As New List(Of ModelDoc2)
        Friend Active As ModelDoc2
        Friend ReadOnly Menus As New List(Of HostMenu)
        ''' <summary>Registered attribute definitions by name.</summary>
        Friend ReadOnly AttrDefs As New Dictionary(Of String, AttributeDef)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>Callback objects handed over with SetAddinCallbackInfo, by cookie.</summary>
        Friend ReadOnly CallbackObjects As New Dictionary(Of Integer, Object)
        Private ReadOnly toggles As New Dictionary(Of Integer, Boolean)
        Private ReadOnly prefStrings As New Dictionary(Of Integer, String)
        Private ReadOnly docTypeVisible As New Dictionary(Of Integer, Boolean)
        Private ReadOnly titleCounters As New Dictionary(Of String, Integer)

        Public Property Visible As Boolean
        ''' <summary>The main window frame (status bar text).</summary>
        Friend ReadOnly MainFrame As New Frame()

        Public Sub New()
            Dim dir As String = Path.Combine(Path.GetDirectoryName(GetType(SldWorks).Assembly.Location), "templates")
            prefStrings(SwConst.swUserPreferenceStringValue_e.swDefaultTemplatePart) = Path.Combine(dir, "Part.prtdot")
            prefStrings(SwConst.swUserPreferenceStringValue_e.swDefaultTemplateDrawing) = Path.Combine(dir, "Drawing.drwdot")
        End Sub

        Public Function RevisionNumber() As String
            Return "26.1.0"
        End Function

        ''' <summary>The active document (a PartDoc or DrawingDoc), Nothing when none is open.</summary>
        Public ReadOnly Property ActiveDoc As Object
            Get
                Return Active
            End Get
        End Property

        ''' <summary>A new document from a template file: a part for *.prtdot, a drawing for *.drwdot;
        ''' Nothing when the file does not exist or is neither. The new document becomes active.</summary>
        Public Function NewDocument(TemplateName As String, PaperSize As Integer, Width As Double, Height As Double) As ModelDoc2
            If String.IsNullOrEmpty(TemplateName) OrElse Not File.Exists(TemplateName) Then Return Nothing
            Dim doc As ModelDoc2
            Select Case Path.GetExtension(TemplateName).ToLowerInvariant()
                Case ".prtdot" : doc = New PartDoc(Me, NextTitle("Part"))
                Case ".drwdot" : doc = New DrawingDoc(Me, NextTitle("Draw"))
                Case Else : Return Nothing
            End Select
            If docTypeVisible.ContainsKey(doc.GetType()) Then doc.Visible = docTypeVisible(doc.GetType())
            Docs.Add(doc)
            Active = doc
            Return doc
        End Function

        Private Function NextTitle(baseName As String) As String
            Dim n As Integer = 0
            titleCounters.TryGetValue(baseName, n)
            n += 1
            titleCounters(baseName) = n
            Return baseName & n
        End Function

        ''' <summary>The open document with this title (a path is reduced to its file name without extension).</summary>
        Friend Function FindDoc(Name As String) As ModelDoc2
            If Name Is Nothing Then Return Nothing
            For Each d In Docs
                If String.Equals(d.Title, Name, StringComparison.OrdinalIgnoreCase) Then Return d
            Next
            Dim shortName As String = Path.GetFileNameWithoutExtension(Name.Replace("\", "/"))
            For Each d In Docs
                If String.Equals(d.Title, shortName, StringComparison.OrdinalIgnoreCase) Then Return d
            Next
            Return Nothing
        End Function

        Public Function GetOpenDocumentByName(DocumentName As String) As Object
            Return FindDoc(DocumentName)
        End Function

        ''' <summary>Makes the named open document active; Nothing and Errors = 1 when it is not open.</summary>
        Public Function ActivateDoc2(Name As String, Silent As Boolean, ByRef Errors As Integer) As ModelDoc2
            Dim d = FindDoc(Name)
            If d Is Nothing Then
                Errors = 1
                Return Nothing
            End If
            Errors = 0
            d.Visible = True
            Active = d
            Return d
        End Function

        Public Function CloseDoc(Name As String) As Boolean
            Dim d = FindDoc(Name)
            If d Is Nothing Then Return False
            Docs.Remove(d)
            If Active Is d Then Active = If(Docs.Count > 0, Docs(Docs.Count - 1), Nothing)
            Return True
        End Function

        ''' <summary>The stand-in has no files: only a document that is still open can be "opened"; it becomes active.</summary>
        Public Function OpenDoc3(FileName As String, Type As Integer, ReadOnlyFlag As Boolean, ViewOnly As Boolean, RapidDraft As Boolean, Silent As Boolean, ByRef Errors As Integer) As ModelDoc2
            Return ActivateDoc2(FileName, Silent, Errors)
        End Function

        ''' <summary>Whether new documents of this type start visible.</summary>
        Public Sub DocumentVisible(Visible As Boolean, Type As Integer)
            docTypeVisible(Type) = Visible
        End Sub

        Public Function GetUserPreferenceStringValue(UserPreference As Integer) As String
            Dim s As String = ""
            prefStrings.TryGetValue(UserPreference, s)
            Return s
        End Function

        Public Function GetUserPreferenceToggle(UserPreferenceValue As Integer) As Boolean
            Dim b As Boolean = False
            toggles.TryGetValue(UserPreferenceValue, b)
            Return b
        End Function

        Public Sub SetUserPreferenceToggle(UserPreferenceValue As Integer, OnFlag As Boolean)
            toggles(UserPreferenceValue) = OnFlag
        End Sub

        ''' <summary>A new attribute definition; it joins the registered ones on Register.</summary>
        Public Function DefineAttribute(Name As String) As AttributeDef
            Return New AttributeDef(Me, Name)
        End Function

        Public Function Frame() As Object
            Return MainFrame
        End Function

        Public Function GetMathUtility() As MathUtility
            Return New MathUtility()
        End Function

        ' ---- add-in registration and menus ----

        Public Function SetAddinCallbackInfo(ModuleHandle As Integer, AddinCallbacks As Object, Cookie As Integer) As Boolean
            If AddinCallbacks Is Nothing Then Return False
            CallbackObjects(Cookie) = AddinCallbacks
            Return True
        End Function

        Friend Function FindMenu(DocumentType As Integer, Title As String) As HostMenu
            For Each m In Menus
                If m.DocType = DocumentType AndAlso String.Equals(m.Title, Title, StringComparison.OrdinalIgnoreCase) Then Return m
            Next
            Return Nothing
        End Function

        ''' <summary>Adds a top-level menu for a document type (once per title); returns its index in that
        ''' document type's menu bar, -1 for an empty title.</summary>
        Public Function AddMenu(DocumentType As Integer, Menu As String, Position As Integer) As Integer
            If String.IsNullOrEmpty(Menu) Then Return -1
            Dim m = FindMenu(DocumentType, Menu)
            If m Is Nothing Then
                m = New HostMenu With {.DocType = DocumentType, .Title = Menu}
                Dim same = Menus.Where(Function(x) x.DocType = DocumentType).ToList()
                If Position < 0 OrElse Position >= same.Count Then
                    Menus.Add(m)
                Else
                    Menus.Insert(Menus.IndexOf(same(Position)), m)
                End If
            End If
            Return Menus.Where(Function(x) x.DocType = DocumentType).ToList().IndexOf(m)
        End Function

        ''' <summary>Adds an item "Text@MenuTitle" (empty Text = separator) to a menu added with AddMenu;
        ''' returns its index in the menu, -1 when the menu does not exist.</summary>
        Public Function AddMenuItem2(DocumentType As Integer, Cookie As Integer, MenuItem As String, Position As Integer, MenuCallback As String, MenuEnableMethod As String, HintString As String) As Integer
            If MenuItem Is Nothing Then Return -1
            Dim at As Integer = MenuItem.IndexOf("@"c)
            If at < 0 Then Return -1
            Dim m = FindMenu(DocumentType, MenuItem.Substring(at + 1))
            If m Is Nothing Then Return -1
            Dim it As New HostMenuItem With {.Text = MenuItem.Substring(0, at), .Cookie = Cookie, .Callback = MenuCallback,
                                             .EnableMethod = MenuEnableMethod, .Hint = HintString}
            If Position < 0 OrElse Position >= m.Items.Count Then
                m.Items.Add(it)
            Else
                m.Items.Insert(Position, it)
            End If
            Return m.Items.IndexOf(it)
        End Function

        Friend Shared Function DocTypeName(t As Integer) As String
            Select Case t
                Case SwConst.swDocumentTypes_e.swDocNONE : Return "none"
                Case SwConst.swDocumentTypes_e.swDocPART : Return "part"
                Case SwConst.swDocumentTypes_e.swDocASSEMBLY : Return "assembly"
                Case SwConst.swDocumentTypes_e.swDocDRAWING : Return "drawing"
                Case Else : Return t.ToString()
            End Select
        End Function

        ''' <summary>Every menu per document type with its items, one per line (what the host's "menus" prints):
        ''' <code>
        ''' menu part SK
        '''   item "Gear" callback=MnuGear state=1
        '''   separator
        ''' </code>
        ''' The state is the update callback's result, called by name on the object registered with
        ''' SetAddinCallbackInfo for the item's cookie ("state=-" without an update callback,
        ''' "state=error: message" when it throws).</summary>
        Public Function MenuListing() As String
            Dim sb As New Text.StringBuilder()
            For Each t In Menus.Select(Function(m) m.DocType).Distinct().OrderBy(Function(x) x)
                For Each m In Menus.Where(Function(x) x.DocType = t)
                    sb.AppendLine("menu " & DocTypeName(t) & " " & m.Title)
                    For Each it In m.Items
                        If it.IsSeparator Then
                            sb.AppendLine("  separator")
                        Else
                            sb.AppendLine("  item """ & it.Text & """ callback=" & it.Callback & " state=" & ItemState(it))
                        End If
                    Next
                Next
            Next
            Return sb.ToString()
        End Function

        Private Function ItemState(it As HostMenuItem) As String
            If String.IsNullOrEmpty(it.EnableMethod) Then Return "-"
            Dim target As Object = Nothing
            If Not CallbackObjects.TryGetValue(it.Cookie, target) Then Return "error: no callback object for cookie " & it.Cookie
            Try
                Return CStr(CallByName(target, it.EnableMethod, CallType.Method))
            Catch ex As Exception
                Dim e As Exception = ex
                While e.InnerException IsNot Nothing
                    e = e.InnerException
                End While
                Return "error: " & e.Message
            End Try
        End Function

        ''' <summary>Removes a menu and its items; False when there is no such menu.</summary>
        Public Function RemoveMenu(DocumentType As Integer, MenuItemString As String, CallbackFcnAndModule As String) As Boolean
            Dim m = FindMenu(DocumentType, MenuItemString)
            If m Is Nothing Then Return False
            Menus.Remove(m)
            Return True
        End Function

    End Class

    ''' <summary>The main window frame; keeps the status bar text (the host's print shows it).</summary>
    Public Class Frame
        Friend StatusText As String = ""

        Public Sub SetStatusBarText(Text As String)
            StatusText = If(Text, "")
        End Sub
    End Class

    Friend Class HostMenu
        Friend DocType As Integer
        Friend Title As String
        Friend ReadOnly Items As New List(Of HostMenuItem)
    End Class

    Friend Class HostMenuItem
        Friend Text, Callback, EnableMethod, Hint As String
        Friend Cookie As Integer
        Friend ReadOnly Property IsSeparator As Boolean
            Get
                Return String.IsNullOrEmpty(Text)
            End Get
        End Property
    End Class

End Namespace
