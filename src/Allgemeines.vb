#Region "Imports"

Imports System.IO
Imports System.Xml

#End Region

''' <summary>
''' The add-in's global data: the calculation data of the current parts, the settings from
''' settings.xml and the options.
''' </summary>
Module Allgemeines

    'Berechnungsdaten, von PartDataFile gefüllt
    Public gear As ClGear
    Public bevelgear As ClBevelgear
    Public shaft As ClShaft
    Public profil As ClProfil

    'Meldungen
    Public msgboxHeadline As String = ""
    Public readErrorText As String = ""
    Public fileError As Boolean

    'Einstellungen (settings.xml)
    Public activeLang As String = "german"
    Public calcfile As String = ""
    Public calcService As String = ""
    Public licenceFolder As String = ""
    Public tbkVersion As Boolean
    Public earegistered As Boolean

    'Optionen
    Public nodecimalplaces As Integer = 3
    Public useToothCount As Boolean
    Public toothCount As Integer
    Public connectionType As Integer
    Public accuracy As Double = 0.001 'mm, kleinster Punktabstand der Kegelradprofile

    Public Function Pi() As Double
        Return Math.PI
    End Function

    ''' <summary>
    ''' The folder of the add-in's DLL, where its data files lie.
    ''' </summary>
    Public Function addinFolder() As String
        Return Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
    End Function

    ''' <summary>
    ''' Reads settings.xml beside the add-in. A relative path in it is taken from the add-in's
    ''' folder.
    ''' </summary>
    Public Sub LoadSettings()
        Dim settings As New XmlDocument()
        settings.XmlResolver = Nothing
        settings.Load(Path.Combine(addinFolder(), "settings.xml"))

        activeLang = settings.SelectSingleNode("/settings/language").InnerText
        calcfile = Path.Combine(addinFolder(), settings.SelectSingleNode("/settings/calcfile").InnerText)
        calcService = Path.Combine(addinFolder(), settings.SelectSingleNode("/settings/service").InnerText)
        licenceFolder = Path.Combine(addinFolder(), settings.SelectSingleNode("/settings/licence").InnerText)
    End Sub

End Module
