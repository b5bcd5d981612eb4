#Region "Imports"

Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

#End Region

''' <summary>
''' Reading the calculation data, the language and the licence check.
''' </summary>
Module XML

    'Öffentlicher Schlüssel, mit dem die Prüfsumme der Lizenzdateien gegengeprüft wird
    Private Const LICENCEKEY As String = "<RSAKeyValue><Modulus>rvLdNgwpREtY4hJWExsNrtQ3rTW2U1EwVkJ3EXKIpnEGk+ID385dDwTvpPdkWoc15Qf9StWS8ijE7ONoEahZKr0k8cFjzhmnU2XusWNByxwUOhit5elU5xfjdNpz/EUImzB+bK0X4XIq8Qa8LBS9LTg/JJq+ylXOUUzljKLEnxWkEKHo2hn/P7IcoctNwsP48GZXAiCk4fz3Ajo/64zQGGy4slnpeHLMsr4ngbDBISGEHZSk8p+DgUzv3UNC+5gMm633UTVbAzIqYAf/qU5bNFeoJQ4XTbS6W5AXULZfNGqF8eK6DsNxxx0pkeEOXbngS70HYCTb90sFQJVzTm5Rnw==</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"

    ''' <summary>
    ''' The result file's document when its Calculation/@type is calctype, else Nothing (also when
    ''' the file does not exist).
    ''' </summary>
    Public Function LoadXML(ByVal calcfile As String, ByVal calctype As String) As XmlDocument
        If Not File.Exists(calcfile) Then Return Nothing
        Dim objCalcXML As New XmlDocument()
        objCalcXML.XmlResolver = Nothing
        objCalcXML.Load(calcfile)
        If getCalculationType(objCalcXML) = calctype Then Return objCalcXML
        Return Nothing
    End Function

    ''' <summary>
    ''' The type of the calculation in calcfile, "" when there is no file.
    ''' </summary>
    Public Function GetCalcType() As String
        If Not File.Exists(calcfile) Then Return ""
        Dim objCalcXML As New XmlDocument()
        objCalcXML.XmlResolver = Nothing
        objCalcXML.Load(calcfile)
        Return getCalculationType(objCalcXML)
    End Function

    Private Function getCalculationType(ByVal objCalcXML As XmlDocument) As String
        Dim calculation As XmlNode = objCalcXML.GetElementsByTagName("Calculation")(0)
        If calculation Is Nothing Then Return ""
        Return getAttrValue(calculation, "type")
    End Function

    ''' <summary>
    ''' Loads the texts of the language file lang_language.xml beside the add-in.
    ''' </summary>
    Public Sub SetLanguage(ByVal language As String)
        Dim langXML As New XmlDocument()
        langXML.XmlResolver = Nothing
        langXML.Load(Path.Combine(addinFolder(), "lang_" & language & ".xml"))
        lang.texts.Clear()
        For Each textNode As XmlNode In langXML.GetElementsByTagName("text")
            lang.texts(getAttrValue(textNode, "key")) = textNode.InnerText
        Next
        readErrorText = lang.getText("txt_readError")
    End Sub

    Public Function getAttrValue(ByVal node As XmlNode, ByVal name As String) As String
        Dim attr As XmlNode = node.Attributes.GetNamedItem(name)
        If attr Is Nothing Then Return ""
        Return attr.Value
    End Function

    ''' <summary>
    ''' The attribute as a number written with a decimal point; 0 when the attribute is missing.
    ''' </summary>
    Public Function getAttrValuedbl(ByVal node As XmlNode, ByVal name As String) As Double
        Dim value As String = getAttrValue(node, name)
        If value = "" Then Return 0
        Return Double.Parse(value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Licence check of a module: its file name.lic in the licence folder holds lines key=value
    ''' and last the line checksum=, the signature of the lines before it. A missing file or a
    ''' wrong checksum gives False. A file that can't be read shows its error here and sets
    ''' fileError, so the caller shows nothing more.
    ''' </summary>
    Public Function checksum(ByVal name As String) As Boolean
        Dim licencefile As String = Path.Combine(licenceFolder, name & ".lic")
        Dim content As String
        Try
            content = File.ReadAllText(licencefile).Replace(vbCr, "")
        Catch ex As FileNotFoundException
            Return False
        Catch ex As DirectoryNotFoundException
            Return False
        Catch ex As Exception
            fileError = True
            MsgBox(lang.getText("err_licencefile") & " " & licencefile & vbNewLine & ex.Message, , msgboxHeadline)
            Return False
        End Try

        Dim pos As Integer = content.LastIndexOf("checksum=")
        If pos < 0 Then Return False
        Dim signature() As Byte
        Try
            signature = Convert.FromBase64String(content.Substring(pos + 9).Trim())
        Catch ex As FormatException
            Return False
        End Try
        Using rsa As New RSACryptoServiceProvider()
            rsa.FromXmlString(LICENCEKEY)
            Return rsa.VerifyData(Encoding.UTF8.GetBytes(content.Substring(0, pos)), "SHA256", signature)
        End Using
    End Function

End Module
