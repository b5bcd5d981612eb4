' Stand-in for the CAD host (not the real product, no geometry kernel): the host's start.
'   mono SldWorks.exe --register <add-in dll>     calls the add-in class's ComRegisterFunction (as regasm would)
'   mono SldWorks.exe --unregister <add-in dll>   calls its ComUnregisterFunction
'   mono SldWorks.exe <add-in dll>                loads the add-in registered under HKLM\SOFTWARE\SolidWorks\Addins\{guid},
'                                                 calls ConnectToSW(app, cookie) and runs a WinForms message loop;
'                                                 a second thread reads commands from standard input.
' Commands (each echoed as "> command", output flushed):
'   menus                   every menu item per document type (SldWorks.MenuListing)
'   run <callback>          the callback by name on the add-in object ("run <callback>: ok" / ": error <message>")
'   newpart | newdrawing    a new document from the default template
'   view <part title>       a view of that open part on the active drawing
'   select <name> <type>    selects as a click in the tree or on a view (type as SelectByID2: PLANE, SKETCH,
'   select+ <name> <type>   BODYFEATURE, AXIS, DRAWINGVIEW, NOTE (name@sheet), FACE (Face<n>@<feature>: a boss
'                           extrusion's start face 1, end face 2, cylinders 3...)); select+ adds to the selection
'   click <x> <y>           a click on the active drawing's sheet at (x, y) m: pick point + NewSelectionNotify;
'                           a job waiting for it runs to its end before the next command
'   print                   the active document's Dump() (and "status=<text>" while the status bar shows a prompt)
'   answer <button text>    presses that button on the open dialog (MsgBox or add-in form); prints the dialog's
'                           caption and, for a MsgBox, its message
'   set <control> <value>   sets a control (by name) on the open add-in window: NumericUpDown value (invariant),
'                           CheckBox/RadioButton "true"/"false", ComboBox index, else its Text
'   docs                    the open documents ("*" marks the active one)
'   quit                    DisconnectFromSW, then exit (end of input does the same)
' Each command runs on the UI thread through BeginInvoke, so a job waiting in a message loop (a dialog, a
' DoEvents loop waiting for a click) lets the next command through.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Win32

Namespace SldWorks

    Friend Module Program
        Private Const Cookie As Integer = 1
        Private app As SldWorks
        Private addin As Object
        Private ui As Control
        Private exitCode As Integer
        Private quitting As Boolean

        <STAThread>
        Function Main(args As String()) As Integer
            Dim mode As String = ""
            Dim dll As String = Nothing
            For Each a In args
                If a = "--register" OrElse a = "--unregister" Then
                    mode = a
                Else
                    dll = a
                End If
            Next
            If dll Is Nothing Then
                Console.WriteLine("usage: SldWorks.exe [--register|--unregister] <add-in dll>")
                Return 2
            End If
            Dim asm As Assembly
            Try
                asm = Assembly.LoadFrom(Path.GetFullPath(dll))
            Catch ex As Exception
                Console.WriteLine("cannot load " & dll & ": " & ex.Message)
                Return 2
            End Try
            If mode <> "" Then Return Register(asm, mode = "--register")
            Return Run(asm)
        End Function

        Private Function LoadableTypes(asm As Assembly) As IEnumerable(Of Type)
            Try
                Return asm.GetTypes()
            Catch ex As ReflectionTypeLoadException
                Return ex.Types.Where(Function(t) t IsNot Nothing)
            End Try
        End Function

        ''' <summary>Calls each class's ComRegisterFunction / ComUnregisterFunction with the class's Type.</summary>
        Private Function Register(asm As Assembly, doRegister As Boolean) As Integer
            Dim attr As Type = If(doRegister, GetType(ComRegisterFunctionAttribute), GetType(ComUnregisterFunctionAttribute))
            Dim count As Integer = 0
            For Each t In LoadableTypes(asm)
                For Each m In t.GetMethods(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
                    If m.GetCustomAttributes(attr, False).Length = 0 Then Continue For
                    Try
                        m.Invoke(Nothing, New Object() {t})
                        Console.WriteLine(If(doRegister, "registered ", "unregistered ") & t.FullName & " {" & t.GUID.ToString().ToUpperInvariant() & "} (" & t.Name & "." & m.Name & ")")
                        count += 1
                    Catch ex As TargetInvocationException
                        Console.WriteLine(t.FullName & "." & m.Name & " failed: " & ex.InnerException.Message)
                        Return 1
                    End Try
                Next
            Next
            If count = 0 Then
                Console.WriteLine("no " & attr.Name & " in " & asm.GetName().Name)
                Return 1
            End If
            Return 0
        End Function

        ''' <summary>The class whose Guid is registered under HKLM\SOFTWARE\SolidWorks\Addins.</summary>
        Private Function RegisteredClass(asm As Assembly) As Type
            For Each t In LoadableTypes(asm)
                If Not t.IsClass OrElse t.GetCustomAttributes(GetType(GuidAttribute), False).Length = 0 Then Continue For
                Dim key = "SOFTWARE\SolidWorks\Addins\{" & t.GUID.ToString() & "}"
                Using k = Registry.LocalMachine.OpenSubKey(key)
                    If k IsNot Nothing Then Return t
                End Using
                Using k = Registry.LocalMachine.OpenSubKey(key.ToUpperInvariant())
                    If k IsNot Nothing Then Return t
                End Using
            Next
            Return Nothing
        End Function

        Private Function Run(asm As Assembly) As Integer
            Dim t = RegisteredClass(asm)
            If t Is Nothing Then
                Console.WriteLine("add-in not loaded: no class of " & asm.GetName().Name & " is registered under HKLM\SOFTWARE\SolidWorks\Addins")
                Return 1
            End If
            app = New SldWorks()
            app.Visible = True
            ui = New Control()
            Dim h = ui.Handle ' creates the window that BeginInvoke posts to
            Try
                addin = Activator.CreateInstance(t)
                Dim ok As Boolean = DirectCast(addin, SWPublished.SwAddin).ConnectToSW(app, Cookie)
                Console.WriteLine("loaded " & t.FullName & ": ConnectToSW=" & ok)
            Catch ex As Exception
                Console.WriteLine("add-in failed to load: " & Innermost(ex).Message)
                Return 1
            End Try
            Console.Out.Flush()
            Dim reader As New Thread(AddressOf ReadCommands) With {.IsBackground = True}
            reader.Start()
            Application.Run(New ApplicationContext())
            Return exitCode
        End Function

        ''' <summary>Set when the current command has finished (an "answer" when it pressed its button or gave up).</summary>
        Private ReadOnly commandDone As New AutoResetEvent(False)

        ''' <summary>Posts one command at a time: the next when the previous one has finished, or after 500 ms when
        ''' it is still running (then it waits in a dialog or a message loop, which runs the next command); after a
        ''' click, when the job that waited for it has finished, or after 10 s.</summary>
        Private Sub ReadCommands()
            Dim line As String = Console.ReadLine()
            While line IsNot Nothing
                Dim cmd = line.Trim()
                If cmd <> "" Then
                    Dim id = Interlocked.Increment(lastPosted)
                    commandDone.Reset()
                    ui.BeginInvoke(New Action(Sub() Execute(cmd, id)))
                    commandDone.WaitOne(If(cmd.StartsWith("click", StringComparison.OrdinalIgnoreCase), 10000, 500))
                End If
                line = Console.ReadLine()
            End While
            ui.BeginInvoke(New Action(Sub() Execute("quit", 0)))
        End Sub

        Private lastPosted As Integer

        ''' <summary>Signals the reader when command id is the one it waits for.</summary>
        Private Sub Finished(id As Integer)
            Console.Out.Flush()
            If id = Volatile.Read(lastPosted) Then commandDone.Set()
        End Sub

        Private Function Innermost(ex As Exception) As Exception
            While ex.InnerException IsNot Nothing
                ex = ex.InnerException
            End While
            Return ex
        End Function

        ''' <summary>How many commands are running (more than one when a command runs inside another's message loop).</summary>
        Private depth As Integer

        ''' <summary>A click that ran inside a waiting job's message loop: finished when that job is.</summary>
        Private clickId As Integer

        Private Sub Execute(cmd As String, id As Integer)
            If quitting Then Return
            Console.WriteLine("> " & cmd)
            depth += 1
            Try
                Dim sp = cmd.IndexOf(" "c)
                Dim verb = If(sp < 0, cmd, cmd.Substring(0, sp)).ToLowerInvariant()
                Dim rest = If(sp < 0, "", cmd.Substring(sp + 1).Trim())
                Select Case verb
                    Case "menus" : Console.Write(app.MenuListing())
                    Case "run" : RunCallback(rest)
                    Case "newpart" : NewDoc(SwConst.swUserPreferenceStringValue_e.swDefaultTemplatePart)
                    Case "newdrawing" : NewDoc(SwConst.swUserPreferenceStringValue_e.swDefaultTemplateDrawing)
                    Case "view" : AddView(rest)
                    Case "select", "select+" : SelectObject(rest, verb = "select+")
                    Case "click"
                        Click(rest)
                        If depth > 1 Then
                            ' The waiting loop sees the click only after a window message: a timer tick is one.
                            clickId = id
                            Dim tick As New Windows.Forms.Timer With {.Interval = 10}
                            AddHandler tick.Tick, Sub()
                                                      tick.Stop()
                                                      tick.Dispose()
                                                  End Sub
                            tick.Start()
                            Return
                        End If
                    Case "print" : PrintActive()
                    Case "answer"
                        Answer(rest, 0, id)
                        Return
                    Case "set" : SetControl(rest)
                    Case "docs" : ListDocs()
                    Case "quit" : Quit()
                    Case Else : Console.WriteLine("unknown command: " & verb)
                End Select
            Catch ex As Exception
                Console.WriteLine("error: " & Innermost(ex).Message)
            Finally
                depth -= 1
            End Try
            Finished(id)
            If depth = 0 AndAlso clickId <> 0 Then
                Finished(clickId)
                clickId = 0
            End If
            ' A quit that ran inside another command's message loop ends the host once that command is done.
            If quitting AndAlso depth = 0 Then Application.ExitThread()
        End Sub

        Private Sub RunCallback(name As String)
            Dim target As Object = Nothing
            If Not app.CallbackObjects.TryGetValue(Cookie, target) Then target = addin
            Try
                CallByName(target, name, CallType.Method)
                Console.WriteLine("run " & name & ": ok")
            Catch ex As Exception
                Console.WriteLine("run " & name & ": error " & Innermost(ex).Message)
            End Try
        End Sub

        Private Sub NewDoc(pref As Integer)
            Dim d = app.NewDocument(app.GetUserPreferenceStringValue(pref), 0, 0, 0)
            Console.WriteLine(If(d Is Nothing, "no document: template " & app.GetUserPreferenceStringValue(pref), "new " & d.Title))
        End Sub

        Private Sub AddView(partTitle As String)
            Dim dr = TryCast(app.Active, DrawingDoc)
            Dim part = app.FindDoc(partTitle)
            If dr Is Nothing Then
                Console.WriteLine("the active document is no drawing")
            ElseIf part Is Nothing OrElse part.Kind <> SwConst.swDocumentTypes_e.swDocPART Then
                Console.WriteLine("no open part " & partTitle)
            Else
                Dim v = dr.AddView(part)
                Console.WriteLine("view " & v.Name & " model=" & part.Title)
            End If
        End Sub

        Private Sub SelectObject(rest As String, append As Boolean)
            Dim sp = rest.LastIndexOf(" "c)
            If sp < 0 OrElse app.Active Is Nothing Then
                Console.WriteLine("usage: select <name> <type> (with an open document)")
                Return
            End If
            Dim name = rest.Substring(0, sp).Trim(), type = rest.Substring(sp + 1)
            Dim ok = app.Active.Ext.SelectByID2(name, type, 0, 0, 0, append, 0, Nothing, 0)
            Console.WriteLine(If(ok, "selected " & name, "not found: " & name & " " & type))
            Dim dr = TryCast(app.Active, DrawingDoc)
            If ok AndAlso dr IsNot Nothing Then dr.RaiseSelectionNotify()
        End Sub

        Private Sub Click(rest As String)
            Dim dr = TryCast(app.Active, DrawingDoc)
            Dim p = rest.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim x, y As Double
            If dr Is Nothing OrElse p.Length <> 2 OrElse Not Double.TryParse(p(0), NumberStyles.Float, CultureInfo.InvariantCulture, x) OrElse
               Not Double.TryParse(p(1), NumberStyles.Float, CultureInfo.InvariantCulture, y) Then
                Console.WriteLine("usage: click <x> <y> (metres, on an active drawing)")
                Return
            End If
            Console.WriteLine("clicked " & Fmt.Num(x) & " " & Fmt.Num(y))
            dr.Click(x, y)
        End Sub

        Private Sub PrintActive()
            If app.Active Is Nothing Then
                Console.WriteLine("no document")
            Else
                Console.Write(app.Active.Dump())
            End If
            If app.MainFrame.StatusText <> "" Then Console.WriteLine("status=" & app.MainFrame.StatusText)
        End Sub

        ''' <summary>Presses the button with that text on the open dialog; while there is none yet, tries again
        ''' every 100 ms for up to 5 s (the job may not have opened it yet).</summary>
        Private Sub Answer(text As String, tries As Integer, id As Integer)
            Dim want = text.Replace("&", "")
            For Each f In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                If Not f.Visible Then Continue For
                Dim b = FindButton(f, want)
                If b IsNot Nothing Then
                    ' a MsgBox (Mono's MessageBoxForm) keeps its message in the private field msgbox_text
                    Dim msg = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    Console.WriteLine("pressed " & want & " on """ & f.Text & """" & If(msg Is Nothing, "", ": " & Fmt.Esc(CStr(msg.GetValue(f)))))
                    b.PerformClick()
                    ' Mono runs BeginInvoke'd calls inside its wait for the next window message, and a modal
                    ' loop sees that its dialog closed only after a window message: a timer tick is one, so
                    ' the next command is let through from the tick, after the dialog's loop has ended.
                    Dim tick As New Windows.Forms.Timer With {.Interval = 10}
                    AddHandler tick.Tick, Sub()
                                              tick.Stop()
                                              tick.Dispose()
                                              Finished(id)
                                          End Sub
                    tick.Start()
                    Return
                End If
            Next
            If tries >= 50 Then
                Console.WriteLine("no open dialog with a button " & want)
                Finished(id)
                Return
            End If
            Dim tm As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler tm.Tick, Sub()
                                    tm.Stop()
                                    tm.Dispose()
                                    Answer(text, tries + 1, id)
                                End Sub
            tm.Start()
        End Sub

        Private Function FindButton(c As Control, text As String) As IButtonControl
            For Each ch As Control In c.Controls
                Dim b = TryCast(ch, IButtonControl)
                If b IsNot Nothing AndAlso ch.Visible AndAlso String.Equals(ch.Text.Replace("&", ""), text, StringComparison.OrdinalIgnoreCase) Then Return b
                Dim inner = FindButton(ch, text)
                If inner IsNot Nothing Then Return inner
            Next
            Return Nothing
        End Function

        Private Sub SetControl(rest As String)
            Dim sp = rest.IndexOf(" "c)
            Dim name = If(sp < 0, rest, rest.Substring(0, sp)), value = If(sp < 0, "", rest.Substring(sp + 1))
            For Each f In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                If Not f.Visible Then Continue For
                Dim c = f.Controls.Find(name, True).FirstOrDefault()
                If c Is Nothing Then Continue For
                If TypeOf c Is NumericUpDown Then
                    DirectCast(c, NumericUpDown).Value = Decimal.Parse(value, CultureInfo.InvariantCulture)
                ElseIf TypeOf c Is CheckBox Then
                    DirectCast(c, CheckBox).Checked = Boolean.Parse(value)
                ElseIf TypeOf c Is RadioButton Then
                    DirectCast(c, RadioButton).Checked = Boolean.Parse(value)
                ElseIf TypeOf c Is ComboBox Then
                    DirectCast(c, ComboBox).SelectedIndex = Integer.Parse(value, CultureInfo.InvariantCulture)
                Else
                    c.Text = value
                End If
                Console.WriteLine("set " & name & " on """ & f.Text & """")
                Return
            Next
            Console.WriteLine("no open window with a control " & name)
        End Sub

        Private Sub ListDocs()
            If app.Docs.Count = 0 Then Console.WriteLine("no documents")
            For Each d In app.Docs
                Console.WriteLine(If(d Is app.Active, "* ", "  ") & d.Title & " " & d.KindName())
            Next
        End Sub

        Private Sub Quit()
            If quitting Then Return
            quitting = True
            Try
                Dim ok = DirectCast(addin, SWPublished.SwAddin).DisconnectFromSW()
                Console.WriteLine("DisconnectFromSW=" & ok)
            Catch ex As Exception
                Console.WriteLine("DisconnectFromSW failed: " & Innermost(ex).Message)
                exitCode = 1
            End Try
            Console.Out.Flush()
            If depth = 1 Then Application.ExitThread()
        End Sub
    End Module

End Namespace
