''' <summary>
''' Drives the form through a FormHarness in four ways: from start-up, through the private Data.xml
''' key helpers, through the sound toggle across two runs, and through the account form's input
''' checks. Each test builds its own harness, so every form starts from a fresh folder and Data.xml,
''' and both are removed when its Using ends. Private methods are reached through the harness's
''' Invoke. Message boxes are checked by the texts the harness collected as it closed them.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub TheFormStartsThroughTheProgressPicturesAndListsTheCameras()
        Using h As New FormHarness()
            Dim progress = h.Find(Of PictureBox)("pboxProgress")
            ' Both the progress picture and the camera list are polled, because they only appear
            ' while WaitFor pumps the form's messages.
            Assert.True(h.WaitFor(Function() progress.Image IsNot Nothing))
            Assert.True(h.WaitFor(Function() h.Find(Of ComboBox)("cmbCams").Items.Count > 0))
            Assert.Equal({"Test Camera"}, h.Find(Of ComboBox)("cmbCams").Items.Cast(Of String)().ToArray())
            Assert.True(h.Find(Of GroupBox)("gboxConfiguration").Visible)
            Assert.False(progress.Visible)
            Assert.True(h.Find(Of Button)("btnSelectCam").Enabled)
            Assert.Equal("Home", h.Find(Of Button)("btnHome").Text)
            Assert.Empty(h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub DataXmlKeysAreAddedAtTheFirstFreeIndexUpdatedReadAndDeleted()
        Using h As New FormHarness()
            Assert.True(h.Invoke("KeyExists", "StartPing"))
            Assert.Equal("False", h.Invoke("GetKeyValue", "StartPing"))
            ' An absent key reads back as "False", the same text as a stored false, so GetKeyValue
            ' alone cannot tell the two apart; KeyExists can.
            Assert.Equal("False", h.Invoke("GetKeyValue", "Missing"))

            ' AddKeyInConfig takes a stem and writes at the first free index: "CameraName" becomes
            ' CameraName1, then CameraName2.
            h.Invoke("AddKeyInConfig", "CameraName", "one")
            h.Invoke("AddKeyInConfig", "CameraName", "two")
            Assert.Equal("one", h.DataValue("CameraName1"))
            Assert.Equal("two", h.DataValue("CameraName2"))

            h.Invoke("UpdateConfig", "CameraName1", "three")
            Assert.Equal("three", h.DataValue("CameraName1"))
            ' The harness unwraps the reflection wrapper, so the ArgumentNullException that
            ' UpdateConfig raises for an absent key is what reaches Assert.Throws.
            Assert.Throws(Of ArgumentNullException)(Sub() h.Invoke("UpdateConfig", "Missing", "x"))

            h.Invoke("DeleteFromConfig", "CameraName1")
            Assert.Null(h.DataValue("CameraName1"))
            Assert.False(h.Invoke("KeyExists", "CameraName1"))
            ' CameraName1 is deleted while CameraName2 still exists, so the next add fills the gap
            ' at index 1 rather than going on to 3.
            h.Invoke("AddKeyInConfig", "CameraName", "four")
            Assert.Equal("four", h.DataValue("CameraName1"))
        End Using
    End Sub

    <Fact>
    Public Sub PlaySoundIsToggledInDataXmlAndReadBackAtTheNextStart()
        Dim data As String
        Using h As New FormHarness()
            Dim box = h.Find(Of PictureBox)("pboxPlaySound")
            ' pboxChkLaunch_Click is given the PlaySound box as sender, so the sender decides
            ' which setting flips.
            h.Invoke("pboxChkLaunch_Click", box, EventArgs.Empty)
            Assert.Equal("True", h.DataValue("PlaySound"))
            ' The first harness deletes its folder on Dispose, so the file is read out here and
            ' handed to the second run as its Data.xml.
            data = File.ReadAllText(Path.Combine(h.Folder, "Data.xml"))
        End Using
        Using h As New FormHarness(data)
            Assert.NotNull(h.Find(Of PictureBox)("pboxPlaySound").Image)
            h.Invoke("pboxChkLaunch_Click", h.Find(Of PictureBox)("pboxPlaySound"), EventArgs.Empty)
            Assert.Equal("False", h.DataValue("PlaySound"))
        End Using
    End Sub

    <Fact>
    Public Sub AccountSetupChecksTheCameraIdAndPasswordsBeforeAnyRequest()
        Using h As New FormHarness()
            Assert.True(h.WaitFor(Function() h.Find(Of ComboBox)("cmbCams").Items.Count > 0))
            h.Find(Of Button)("btnAccountSetup").PerformClick()
            ' Each case is camera ID, password and confirmation, with the resource key of the one
            ' message expected. Each case fills in what the one before failed on, so the checks
            ' pass in turn until the next one fails.
            Dim cases = {({"", "", ""}, "MSGEnterCamera"), ({"abc", "", ""}, "MSGCameraLength"),
                         ({"camera1", "", ""}, "MSGEnterPassword"), ({"camera1", "abc", ""}, "MSGPasswordLength"),
                         ({"camera1", "secret1", ""}, "MSGConfirmPassword"), ({"camera1", "secret1", "abc"}, "MSGConfirmPasswordLength"),
                         ({"camera1", "secret1", "secret2"}, "MSGPasswordMatch")}
            For Each c In cases
                h.Find(Of TextBox)("txtCameraID").Text = c.Item1(0)
                h.Find(Of TextBox)("txtPassword").Text = c.Item1(1)
                h.Find(Of TextBox)("txtConfirmPassword").Text = c.Item1(2)
                ' Cleared for each case, so exactly one box is expected: the first check that
                ' fails.
                h.Messages.Clear()
                h.Find(Of Button)("btnSubmit").PerformClick()
                Assert.Equal({h.Message(c.Item2)}, h.Messages.ToArray())
            Next
            ' No case got past the input checks, so no camera was stored.
            Assert.Null(h.DataValue("CameraName1"))
        End Using
    End Sub
End Class
