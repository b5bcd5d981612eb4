' Tests of the windows About, Options and User data, opened through the add-in's menu items.
Imports SWSKAddin
Imports Xunit

Public Class FormTests

    ''' <summary>
    ''' Lets pending window messages run, so that shows and closes triggered by menu items or
    ''' buttons take effect. It then returns the one open form of type T, or Nothing when none is
    ''' open. SingleOrDefault throws when two are open, so a duplicate window fails the test.
    ''' </summary>
    Private Function openForm(Of T As Form)() As T
        Application.DoEvents()
        Return Application.OpenForms.OfType(Of T)().SingleOrDefault()
    End Function

    <Fact>
    Public Sub AboutOpensOnceAndAgainAfterClosing()
        Dim addin = TestHost.Start()
        addin.MnuAbout()
        Dim first As about = openForm(Of about)()
        Assert.NotNull(first)
        Assert.True(SW.bAbout)
        Assert.Contains(GetType(about).Assembly.GetName().Version.ToString(), first.lblVersion.Text)
        Assert.Contains("©", first.lblCopyright.Text)

        addin.MnuAbout()
        ' The second menu call, made while SW.bAbout is still set, must not open another window.
        Assert.Single(Application.OpenForms.OfType(Of about)())

        first.OKButton.PerformClick()
        Assert.False(SW.bAbout)
        ' OK closes the form and clears the flag, so the next menu call builds a new instance.
        Assert.Null(openForm(Of about)())
        addin.MnuAbout()
        Dim second As about = openForm(Of about)()
        Assert.NotNull(second)
        Assert.NotSame(first, second)
        second.Close()
    End Sub

    <Fact>
    Public Sub OptionsApplyOnOk()
        Dim addin = TestHost.Start()
        addin.MnuOptions()
        Dim options As frmOptions = openForm(Of frmOptions)()
        Assert.True(SW.bOptions)
        ' NumericUpDown values are Decimal, hence the 3D literal; three decimal places is the
        ' starting value.
        Assert.Equal(3D, options.nudNachkommastellen.Value)
        Assert.False(options.nudZaehnezahl.Enabled)
        options.nudNachkommastellen.Value = 1
        options.chkZaehnezahl.Checked = True
        ' The tooth-count field is enabled only while its checkbox is ticked.
        Assert.True(options.nudZaehnezahl.Enabled)
        options.nudZaehnezahl.Value = 4
        options.cmbVerbindungsart.SelectedIndex = 1
        options.OKButton.PerformClick()

        Assert.False(SW.bOptions)
        Assert.Equal(1, Allgemeines.nodecimalplaces)
        Assert.True(Allgemeines.useToothCount)
        Assert.Equal(4, Allgemeines.toothCount)
        Assert.Equal(1, Allgemeines.connectionType)
        Allgemeines.bevelgear = New ClBevelgear()
        Allgemeines.bevelgear.meanNormalModule = 3.14159
        ' With one decimal place, 3.14159 comes back as "3.1". The expected value is formatted in
        ' the current culture, like the table text.
        Assert.Equal((3.1).ToString(), SW.GetTableData("bevelgear_meanNormalModule", 2))

        ' A gear built afterwards (behind the licence) patterns toothCount + 1 teeth.
        IO.File.Copy(TestHost.Data("gear_external_spur.xml"), Allgemeines.calcfile)
        Allgemeines.gear = New ClGear
        Assert.True(Global.SWSKAddin.data.PartDataFile("ExternalGear", 0, "---"))
        SW.swgear()
        Dim gear As String = App.GetOpenDocumentByName("Part1").Dump()
        ' The space after 5 stops the pattern from accepting a count such as 50, and [^\n]* keeps
        ' the match inside the pattern's own line.
        Assert.Matches("\[CirPattern\] seeds=Cut-Extrude1 [^\n]*count=5 ", gear)
        Assert.Contains("dim eA_Anz=5", gear)
    End Sub

    <Fact>
    Public Sub OptionsCancelKeepsTheValues()
        Dim addin = TestHost.Start()
        addin.MnuOptions()
        Dim options As frmOptions = openForm(Of frmOptions)()
        options.nudNachkommastellen.Value = 0
        options.chkZaehnezahl.Checked = True
        options.CancelButton_.PerformClick()
        Assert.False(SW.bOptions)
        ' Cancel leaves the starting values: three places, tooth count off.
        Assert.Equal(3, Allgemeines.nodecimalplaces)
        Assert.False(Allgemeines.useToothCount)
    End Sub

    <Fact>
    Public Sub UserdataGoesToTheNextModule()
        Dim addin = TestHost.Start()
        ' The account is cleared, so only the values typed into the form can reach the service.
        Userdata.userName = ""
        Userdata.password = ""
        addin.MnuUserdata()
        Dim form As Userdata = openForm(Of Userdata)()
        Assert.True(SW.bUserdata)
        form.txtUser.Text = " maria "
        form.txtPassword.Text = "geheim"
        form.OKButton.PerformClick()
        Assert.False(SW.bUserdata)

        addin.MnuTimingbelt()
        Dim service = addin.modulProcess
        Assert.True(service.WaitForExit(30000))
        Assert.Equal(0, service.ExitCode)
        ' The user name arrives trimmed and quoted at the end of the command line. The password
        ' travels only in the environment variable.
        Assert.EndsWith(" -user ""maria""", service.StartInfo.Arguments)
        Assert.DoesNotContain("geheim", service.StartInfo.Arguments)
        Assert.Equal("geheim", service.StartInfo.EnvironmentVariables("CALCSERVICE_PASSWORD"))
    End Sub

End Class
