' Helpers of the tests: a connected add-in on a new host stand-in, the test data, and answers to
' the modal dialogs the jobs show.
'
' Run all tests (what README and .ci/run do):
'   dotnet build tests/SWSKAddin.Tests.vbproj
'   MONO_IOMAP=all xvfb-run -a mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe \
'       tests/bin/Debug/net48/SWSKAddin.Tests.dll -noshadow [-class AddinTests.SomeTests]
Imports System.IO
Imports SWSKAddin
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestHost

    Public App As SldWorks.SldWorks
    Private answers As New Queue(Of Object)
    Private dialogTimer As Timer
    Private answered As Form

    ''' <summary>The texts ("caption: message") of the dialogs seen since Start.</summary>
    Public Dialogs As New List(Of String)

    ''' <summary>
    ''' A new host stand-in with the add-in connected as the host's start does it; no licence, an
    ''' empty result file name in a new temporary folder.
    ''' </summary>
    Public Function Start() As Global.SWSKAddin.SWSKAddin.SWSKAddin
        Dim addin As New Global.SWSKAddin.SWSKAddin.SWSKAddin()
        App = New SldWorks.SldWorks()
        addin.ConnectToSW(App, 1)
        Dim folder As String = Path.Combine(Path.GetTempPath(), "swsk-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Allgemeines.calcfile = Path.Combine(folder, "result.xml")
        Allgemeines.licenceFolder = Path.Combine(folder, "licence")
        Allgemeines.useToothCount = False
        Allgemeines.connectionType = 0
        Allgemeines.nodecimalplaces = 3
        answers.Clear()
        Dialogs.Clear()
        If dialogTimer IsNot Nothing Then dialogTimer.Dispose()
        dialogTimer = New Timer() With {.Interval = 50}
        AddHandler dialogTimer.Tick, AddressOf answerDialog
        dialogTimer.Start()
        Return addin
    End Function

    ''' <summary>The path of a file under tests/data.</summary>
    Public Function Data(ByVal name As String) As String
        Return Path.Combine(Path.GetDirectoryName(GetType(TestHost).Assembly.Location), "data", name)
    End Function

    ''' <summary>
    ''' Queues the answers to the next modal dialogs: a button's text ("Yes", "OK" ...) to press, or
    ''' an Action(Of Form) that fills the dialog and closes it. A dialog with no answer queued gets
    ''' OK, No or Cancel, the first it has, so no test hangs.
    ''' </summary>
    Public Sub Answer(ByVal ParamArray answer() As Object)
        For Each a As Object In answer
            answers.Enqueue(a)
        Next
    End Sub

    Private Sub answerDialog(ByVal sender As Object, ByVal e As EventArgs)
        For Each frm As Form In New ArrayList(Application.OpenForms)
            If frm.Modal AndAlso frm.Visible AndAlso frm IsNot answered Then
                answered = frm
                Dim message = frm.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Dialogs.Add(frm.Text & ": " & If(message Is Nothing, frm.Name, message.GetValue(frm)))
                Dim a As Object = If(answers.Count > 0, answers.Dequeue(), Nothing)
                If TypeOf a Is Action(Of Form) Then
                    CType(a, Action(Of Form))(frm)
                Else
                    For Each text As String In If(a Is Nothing, {"OK", "No", "Cancel"}, {CStr(a)})
                        Dim button As Button = findButton(frm, text)
                        If button IsNot Nothing Then
                            button.PerformClick()
                            Exit For
                        End If
                    Next
                End If
                Exit For
            End If
        Next
    End Sub

    Private Function findButton(ByVal parent As Control, ByVal text As String) As Button
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = text Then Return c
            Dim inner As Button = findButton(c, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

End Module
