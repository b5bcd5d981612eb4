Imports System.Diagnostics
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml

Namespace SWSKAddin
Partial Public Class SWSKAddin

    ''' <summary>
    ''' The calculation service's process last started by OpenModul or OpenHelp (Nothing before
    ''' the first start or when the start failed). The add-in does not wait for it.
    ''' </summary>
    Friend modulProcess As Process

    ''' <summary>
    ''' Opens the calculation module XMLPath of the calculation service (Allgemeines.calcService).
    ''' Data from the part (bdata, not "" and not "---") goes to the module in a transfer file;
    ''' the module stores its result in calcfile. The account from Userdata is handed over only
    ''' when neither earegistriert nor earegistered is set; earegistered holds for this one start.
    ''' </summary>
    Sub OpenModul(ByVal XMLPath As String, ByVal earegistriert As Boolean, ByVal modulename As String, ByVal bdata As String, ByVal index As Short)
        Dim arguments As String
        Dim transferfile As String
        Dim password As String = Nothing

        arguments = quote(XMLPath) & " -lang " & quote(activeLang)

        'Berechnungsdaten aus dem Bauteil übergeben
        If bdata <> "" And bdata <> "---" Then
            transferfile = Path.Combine(Path.GetTempPath(), "SWSKAddin_" & XMLPath & ".xml")
            Try
                ' Saved through XmlDocument so the file's bytes match the encoding its declaration
                ' names; PreserveWhitespace keeps the text otherwise as stored.
                Dim objXML As New XmlDocument()
                objXML.XmlResolver = Nothing
                objXML.PreserveWhitespace = True
                objXML.LoadXml(bdata)
                objXML.Save(transferfile)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, msgboxHeadline)
                Exit Sub
            End Try
            arguments = arguments & " -data " & quote(transferfile)
        End If
        If modulename <> "" Then arguments = arguments & " -name " & quote(modulename)
        arguments = arguments & " -index " & index & " -calcfile " & quote(calcfile)

        'Zugangsdaten nur für Module, die eine Anmeldung brauchen
        If Not earegistriert And Not earegistered And Userdata.userName <> "" Then
            arguments = arguments & " -user " & quote(Userdata.userName)
            password = Userdata.password
        End If
        earegistered = False

        startService(arguments, password)
    End Sub

    ''' <summary>
    ''' Opens the calculation service's help in the active language, without an account.
    ''' </summary>
    Sub OpenHelp()
        startService(quote("help") & " -lang " & quote(activeLang), Nothing)
    End Sub

    ''' <summary>
    ''' Starts the service program with the arguments; the password, if any, goes in the
    ''' environment variable CALCSERVICE_PASSWORD so it never shows on a command line.
    ''' </summary>
    Private Sub startService(ByVal arguments As String, ByVal password As String)
        Dim startInfo As New ProcessStartInfo(calcService, arguments)
        startInfo.UseShellExecute = False
        startInfo.EnvironmentVariables.Remove("CALCSERVICE_PASSWORD")
        If password IsNot Nothing Then startInfo.EnvironmentVariables("CALCSERVICE_PASSWORD") = password

        If modulProcess IsNot Nothing Then modulProcess.Dispose()
        modulProcess = Nothing
        Try
            modulProcess = Process.Start(startInfo)
        Catch ex As Exception
            MsgBox(lang.getText("err_calcservice") & " " & calcService & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, msgboxHeadline)
        End Try
    End Sub

    ''' <summary>
    ''' One command-line argument in quotes, with quotes and the backslashes before them escaped.
    ''' </summary>
    Private Function quote(ByVal value As String) As String
        value = Regex.Replace(value, "(\\*)""", "$1$1\""")
        Return """" & Regex.Replace(value, "(\\+)$", "$1$1") & """"
    End Function

End Class
End Namespace
