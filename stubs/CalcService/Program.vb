' STAND-IN for the outside calculation service, which can't be had here. It calculates nothing:
' it prints what it was asked and, when it was handed data, stores that data unchanged as the
' result in the given calcfile, as the service's "save to CAD" would.
'
' Command line (as OpenModul/OpenHelp in src/SWSKAddin/SWSKAddin.CalcService.vb build it):
'   CalcService.exe <module key> -lang <language> [-data <transfer file>] [-name <data name>]
'                   [-index <n>] [-calcfile <result file>] [-user <account name>]
' The account's password comes in the environment variable CALCSERVICE_PASSWORD, never on the
' command line; it is never printed.
Imports System.IO

Module Program

    Function Main(ByVal args() As String) As Integer
        If args.Length = 0 OrElse args(0).StartsWith("-") Then
            Console.Error.WriteLine("usage: CalcService <module key> -lang <language> [-data <file>] [-name <name>] [-index <n>] [-calcfile <file>] [-user <name>]")
            Return 2
        End If

        Dim options As New Dictionary(Of String, String)
        For i As Integer = 1 To args.Length - 1 Step 2
            If Not args(i).StartsWith("-") OrElse i + 1 >= args.Length Then
                Console.Error.WriteLine("CalcService: bad argument " & args(i))
                Return 2
            End If
            options(args(i).Substring(1)) = args(i + 1)
        Next

        ' The report is written at once, so that it is not mixed with the output of other processes.
        Dim report As New System.Text.StringBuilder()
        report.AppendLine("CalcService (stand-in): module " & args(0))
        report.AppendLine("  language: " & valueOf(options, "lang"))
        report.AppendLine("  data: " & valueOf(options, "data"))
        report.AppendLine("  name: " & valueOf(options, "name"))
        report.AppendLine("  index: " & valueOf(options, "index"))
        report.AppendLine("  calcfile: " & valueOf(options, "calcfile"))
        If options.ContainsKey("user") Then
            report.AppendLine("  account: " & options("user") & " (password handed over: " &
                              If(String.IsNullOrEmpty(Environment.GetEnvironmentVariable("CALCSERVICE_PASSWORD")), "no", "yes") & ")")
        Else
            report.AppendLine("  account: none")
        End If

        If options.ContainsKey("data") Then
            If Not options.ContainsKey("calcfile") Then
                Console.Write(report.ToString())
                Console.Error.WriteLine("CalcService: data given without -calcfile")
                Return 2
            End If
            Try
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(options("calcfile"))))
                File.Copy(options("data"), options("calcfile"), True)
            Catch ex As Exception
                Console.Write(report.ToString())
                Console.Error.WriteLine("CalcService: " & ex.Message)
                Return 1
            End Try
            report.AppendLine("  result: the data stored unchanged in " & options("calcfile"))
        End If
        Console.Write(report.ToString())
        Return 0
    End Function

    Private Function valueOf(ByVal options As Dictionary(Of String, String), ByVal name As String) As String
        If options.ContainsKey(name) Then Return options(name)
        Return "none"
    End Function

End Module
