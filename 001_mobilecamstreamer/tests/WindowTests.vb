' The window's pages, tray menu and configuration options, as the user drives them.
Public Class WindowTests

    <Fact>
    Public Sub MenuButtonsTrayMenuAndSelectShowTheirPages()
        Using h As New FormHarness()
            Assert.True(h.WaitFor(Function() h.Find(Of ComboBox)("cmbCams").Items.Count > 0))
            Dim pages = {"gboxHome", "gboxConfiguration", "gboxSetup", "gboxHelp"}
            ' Evaluated afresh on each call, returning whichever of the four pages are visible.
            Dim shown = Function() pages.Where(Function(p) h.Find(Of GroupBox)(p).Visible).ToArray()
            h.Find(Of Button)("btnHelp").PerformClick()
            Assert.Equal({"gboxHelp"}, shown())
            h.Find(Of Button)("btnAccountSetup").PerformClick()
            Assert.Equal({"gboxSetup"}, shown())
            h.Find(Of Button)("btnConfiguration").PerformClick()
            Assert.Equal({"gboxConfiguration"}, shown())
            ' The Configuration page carries a preview image.
            Assert.NotNull(h.Find(Of PictureBox)("pboxCapture").Image)

            ' Select with a camera that is not registered opens Account Setup.
            h.Find(Of Button)("btnSelectCam").PerformClick()
            Assert.Equal({"gboxSetup"}, shown())
            h.Form.mnuHelp.PerformClick()
            Assert.Equal({"gboxHelp"}, shown())
            ' The link handler is called with no event arguments.
            h.Invoke("linklblHelpText1_LinkClicked", h.Find(Of LinkLabel)("linklblHelpText1"), Nothing)
            ' Control+1 raises a box with the product version. It is waited for because the
            ' harness records and closes boxes only on its timer.
            h.Invoke("frmDetection_KeyDown", h.Form, New KeyEventArgs(Keys.Control Or Keys.D1))
            Assert.True(h.WaitFor(Function() h.Messages.Count > 0))
            Assert.Equal({"Version- " & h.Form.ProductVersion}, h.Messages.ToArray())

            h.Form.Hide()
            h.Form.mnuOpen.PerformClick()
            ' Open in the tray menu brings a hidden window back.
            Assert.True(h.Form.Visible)
            h.Form.mnuExit.PerformClick()
            ' Exit disposes the form, so the harness's Dispose skips closing it.
            Assert.True(h.Form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub ACameraThatCannotTakeTheConfiguredSizeSaysSoAndShowsItsPreview()
        Using h As New FormHarness()
            Dim cams = h.Find(Of ComboBox)("cmbCams")
            Assert.True(h.WaitFor(Function() cams.Items.Count > 0))
            Dim preview = h.Find(Of PictureBox)("pboxCapture")
            Dim before = preview.Image
            ' A width that is not a number. It is put back in Finally because the setting is
            ' process-wide and later tests stream at 160.
            FormHarness.SetAppSetting("ResolutionWidth", "wide")
            Try
                h.Invoke("cmbCams_SelectedIndexChanged", cams, EventArgs.Empty)
            Finally
                FormHarness.SetAppSetting("ResolutionWidth", "160")
            End Try
            Assert.Equal(1, h.Messages.Count)
            ' Exactly one message is raised, and the preview image is still replaced.
            Assert.NotSame(before, preview.Image)
        End Using
    End Sub

    ''' <summary>
    ''' Reads the exe-config layout, with appSettings under configuration, unlike Data.xml, whose
    ''' root is appSettings.
    ''' </summary>
    Private Shared Function ConfigValue(ByVal file As String, ByVal key As String) As String
        Dim doc As New Xml.XmlDocument()
        doc.Load(file)
        Return doc.SelectSingleNode("configuration/appSettings/add[@key='" & key & "']").Attributes("value").Value
    End Function

    <Fact>
    Public Sub LaunchAtStartTogglesItsBoxAndSwitchingItOffWritesTheConfig()
        Dim config = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
        Dim original = File.ReadAllText(config)
        ' The config is rewritten with StartOnLaunch True before the form is made, and put back in
        ' Finally because every test reads this same file.
        File.WriteAllText(config, original.Replace("""StartOnLaunch"" value=""False""", """StartOnLaunch"" value=""True"""))
        Try
            Using h As New FormHarness()
                Dim box = h.Find(Of PictureBox)("pboxChkLaunch")
                h.Invoke("pboxChkLaunch_Click", box, EventArgs.Empty)
                Dim selected = box.Image
                Assert.NotNull(selected)
                Assert.Equal("True", ConfigValue(config, "StartOnLaunch"))
                h.Invoke("pboxChkLaunch_Click", box, EventArgs.Empty)
                Assert.NotSame(selected, box.Image)
                Assert.Equal("False", ConfigValue(config, "StartOnLaunch"))
            End Using
        Finally
            File.WriteAllText(config, original)
        End Try
    End Sub

    <Fact>
    Public Sub AFirstRunSetsItselfOffAndCloses()
        ' The program itself, from a folder of its own whose config says FirstRun True.
        Dim folder = Path.Combine(Path.GetTempPath(), "mcs-first-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' The executable and the files beside it are copied so that it runs from a folder of its
        ' own.
        For Each name In {"mobilecamstreamer.exe", "DirectX.Capture.dll", "Data.xml", "webcamicons_disabled_16x16.ico"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(folder, name))
        Next
        Dim config = Path.Combine(folder, "mobilecamstreamer.exe.config")
        File.WriteAllText(config, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "mobilecamstreamer.exe.config")).Replace("""FirstRun"" value=""False""", """FirstRun"" value=""True"""))
        ' Started under mono and given 30 seconds; a first run must exit by itself and leave
        ' FirstRun False in its config.
        Dim start As New ProcessStartInfo("mono", "mobilecamstreamer.exe") With {.UseShellExecute = False, .WorkingDirectory = folder}
        Using program = Process.Start(start)
            Assert.True(program.WaitForExit(30000))
        End Using
        Assert.Equal("False", ConfigValue(config, "FirstRun"))
        Directory.Delete(folder, True)
    End Sub
End Class
