Imports System.Runtime.InteropServices
Imports System.IO

Imports Microsoft.Win32
Imports SWPublished


Namespace SWSKAddin
    ''' <summary><para>The COM registration class.</para></summary>
    <Guid("B99B48C7-F8FF-400e-B874-AC0C5C83DF8A")> _
    Partial Public Class SWSKAddin
        Implements SwAddin


#Region "Add-in now has access to the SolidWorks application"
        Dim WithEvents iSwApp As SldWorks.SldWorks

#End Region

        Dim addinID As Integer

        ''' <summary><para>The COM function to register the COM DLL into the registry</para></summary>
        <ComRegisterFunction()> _
        Public Shared Sub RegisterFunction(ByVal t As Type)
            Dim hklm As RegistryKey
            Dim hkcu As RegistryKey

            hklm = Registry.LocalMachine
            hkcu = Registry.CurrentUser

            'Create the addin key
            Dim keyname As String = "SOFTWARE\SolidWorks\Addins\{" _
                                  & t.GUID.ToString() & "}"
            ' CreateSubKey opens the key if it already exists, so registering again overwrites the
            ' values.
            Dim addinkey As RegistryKey = hklm.CreateSubKey(keyname)

            'Assign the addin title
            addinkey.SetValue(Nothing, 0)

            Dim MISATRO As String = ""
            Try
                MISATRO = System.Reflection.Assembly.GetExecutingAssembly.Location
                ' Keeps only the folder part of the path, without the trailing backslash, so the
                ' file name below is appended with its own backslash.
                MISATRO = MISATRO.Substring(0, MISATRO.LastIndexOf("\"))
            Catch ex As Exception

            End Try


            ' The branding depends only on whether the connector library sits in the add-in's
            ' folder.
            If File.Exists(MISATRO & "\MISATROConnect.dll") Then
                addinkey.SetValue("Description", "MISATRO CAD-PlugIn - SolidWorks")
                addinkey.SetValue("Title", "MISATRO")
            Else
                'Assign the addin title
                addinkey.SetValue("Description", "eAssistant CAD-PlugIn - SolidWorks")
                addinkey.SetValue("Title", "eAssistant")
            End If
            addinkey.Close()



            ' Must use the same GUID as the machine key so unregistering removes both.
            keyname = "Software\SolidWorks\AddInsStartup\{" _
                    & t.GUID.ToString() & "}"
            Dim addinkeyUser As RegistryKey = hkcu.CreateSubKey(keyname)
            addinkeyUser.SetValue(Nothing, 0)
            addinkeyUser.Close()

        End Sub

        ''' <summary><para>The COM function to unregister the COM DLL entries in the registry.</para></summary>
        <ComUnregisterFunction()> _
        Public Shared Sub UnregisterFunction(ByVal t As Type)
            Dim hklm As RegistryKey
            Dim hkcu As RegistryKey

            hklm = Registry.LocalMachine
            hkcu = Registry.CurrentUser
            Dim keyname As String
            Try
                keyname = "SOFTWARE\SolidWorks\Addins\{" _
                                  & t.GUID.ToString() & "}"
                ' An absent key is passed over, so a missing machine key does not keep the
                ' per-user key below.
                hklm.DeleteSubKeyTree(keyname, False)

                keyname = "Software\SolidWorks\AddInsStartup\{" _
                        & t.GUID.ToString() & "}"
                hkcu.DeleteSubKeyTree(keyname, False)


            Catch e As Exception

            End Try
        End Sub
    End Class
End Namespace
