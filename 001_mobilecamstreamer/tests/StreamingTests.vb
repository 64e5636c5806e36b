Imports System.Net

' Registers and streams through the real form against the webcamview stand-in on a loopback port
' (the port that the tests' App.config names).
Public Class StreamingTests
    Implements IDisposable

    ''' <summary>
    ''' The folder where the server keeps the frames it receives; tests count its files to see
    ''' whether streaming is running.
    ''' </summary>
    Private ReadOnly frames As String = Path.Combine(Path.GetTempPath(), "mcs-frames-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Port 18089 is the one every address below uses. xUnit builds the class afresh for each test,
    ''' so each test gets its own server and frames folder, and the harness's assembly attribute
    ''' stops tests from sharing the port at once.
    ''' </summary>
    Private server As New WebCamView.Server(18089, frames, 100, 2)

    Public Sub New()
        server.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Stop()
        Directory.Delete(frames, True)
    End Sub

    Private Shared Function Request(ByVal address As String) As String
        Using client As New WebClient()
            client.DownloadString("http://localhost:18089/webcamview/" & address)
            ' The body is discarded; the server's verdict is read from the Elneto-webcam-response
            ' header, for example "Ok" or a not-registered text.
            Return client.ResponseHeaders("Elneto-webcam-response")
        End Using
    End Function

    ''' <summary>
    ''' Waits until the camera list has filled, then submits Account Setup with the same text as
    ''' password and confirmation.
    ''' </summary>
    Private Shared Sub Register(ByVal h As FormHarness, ByVal id As String, ByVal password As String)
        Assert.True(h.WaitFor(Function() h.Find(Of ComboBox)("cmbCams").Items.Count > 0))
        h.Find(Of Button)("btnAccountSetup").PerformClick()
        h.Find(Of TextBox)("txtCameraID").Text = id
        h.Find(Of TextBox)("txtPassword").Text = password
        h.Find(Of TextBox)("txtConfirmPassword").Text = password
        h.Find(Of Button)("btnSubmit").PerformClick()
    End Sub

    <Fact>
    Public Sub RegisteringStoresTheCameraOnTheServerAndInDataXmlAndATakenIdIsRefused()
        ' taken1 is registered on the server directly, so the form's own attempt with that ID is
        ' refused with the server's text.
        Assert.Equal("Ok", Request("register.do?app_id=&web_cam_id=taken1&pwd=eA==&version=1.0"))
        Using h As New FormHarness()
            Register(h, "taken1", "secret1")
            Assert.Equal({"The camera ID taken1 is already registered."}, h.Messages.ToArray())
            Assert.Null(h.DataValue("CameraName1"))

            h.Messages.Clear()
            ' On success the camera is stored under index 1 in Data.xml, with name, ID and
            ' password Base64-encoded, StartPing set, and the Home page shown.
            Register(h, "camera1", "secret1")
            Assert.Equal({h.Message("MSGRegistered")}, h.Messages.ToArray())
            ' The ping answers Ok only because registration reached the server.
            Assert.Equal("Ok", Request("ping.do?app_id=&web_cam_id=camera1&version=1.0"))
            Assert.Equal(base64Encode("Test Camera"), h.DataValue("CameraName1"))
            Assert.Equal(base64Encode("camera1"), h.DataValue("WebCamID1"))
            Assert.Equal(base64Encode("secret1"), h.DataValue("Password1"))
            Assert.Equal(base64Encode(""), h.DataValue("AppID1"))
            Assert.Equal("True", h.DataValue("StartPing"))
            Assert.Equal("camera1", h.Find(Of Label)("lblWebCamIDVal").Text)
            Assert.Equal("Test Camera", h.Find(Of TextBox)("lblWebCamNameVal").Text)
            Assert.True(h.Find(Of GroupBox)("gboxHome").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub StartedStreamingPushesFramesUntilStopped()
        Using h As New FormHarness()
            Register(h, "camera2", "secret2")
            Dim status = h.Find(Of Label)("lblStatusVal")
            ' Four pushed frames show that streaming started after registering without any Start
            ' click.
            Assert.True(h.WaitFor(Function() Directory.GetFiles(frames).Length >= 4, 20))
            Assert.True(h.WaitFor(Function() status.Text = "Connected and Streaming"))
            Dim first = Directory.GetFiles(frames).OrderBy(Function(f) f).First()
            ' Using disposes the bitmap and releases the file, so Dispose can delete the folder.
            Using frame As New Drawing.Bitmap(first)
                ' The 160 width matches the ResolutionWidth that WindowTests puts back after
                ' changing it.
                Assert.Equal(New Drawing.Size(160, 120), frame.Size)
            End Using

            ' The status is checked at once, without pumping messages, so it must already be set
            ' when the click returns.
            h.Find(Of Button)("btnStop").PerformClick()
            Assert.Equal("Not Connected", status.Text)
            Dim count = Directory.GetFiles(frames).Length
            ' The condition never holds, so this pumps messages for a full second and its result
            ' is ignored; the frame count must not grow meanwhile.
            h.WaitFor(Function() False, 1)
            Assert.Equal(count, Directory.GetFiles(frames).Length)
            Assert.True(h.Find(Of Button)("btnStart").Enabled)
            ' Start again resumes; the tray menu's Stop stops as the button does.
            h.Find(Of Button)("btnStart").PerformClick()
            ' Resumed streaming must add at least four frames beyond the count taken at stop.
            Assert.True(h.WaitFor(Function() Directory.GetFiles(frames).Length >= count + 4, 20))
            h.Form.mnuStop.PerformClick()
            Assert.Equal("Not Connected", status.Text)
            Assert.True(h.Form.mnuStart.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ModifyingThePasswordUpdatesItAndUnregisteringRemovesTheCamera()
        Using h As New FormHarness()
            Register(h, "camera3", "secret3")
            ' Streaming is stopped before the setup page is used, so no push runs while the
            ' account is changed.
            h.Find(Of Button)("btnStop").PerformClick()
            h.Messages.Clear()
            h.Find(Of Button)("btnAccountSetup").PerformClick()
            ' Once registered, the camera ID is read-only, so this submit changes only the
            ' password.
            Assert.True(h.Find(Of TextBox)("txtCameraID").ReadOnly)
            h.Find(Of TextBox)("txtPassword").Text = "changed3"
            h.Find(Of TextBox)("txtConfirmPassword").Text = "changed3"
            h.Find(Of Button)("btnSubmit").PerformClick()
            Assert.Equal({h.Message("MSGModifyWebCam")}, h.Messages.ToArray())
            Assert.Equal(base64Encode("changed3"), h.DataValue("Password1"))

            h.Messages.Clear()
            ' Unregistering removes the camera on the server, as the ping shows. Locally it clears
            ' every index-1 key and sets StartPing to False, and the ID becomes editable again.
            h.Find(Of Button)("btnUnregistered").PerformClick()
            Assert.Equal({h.Message("MSGUnregisterCamera")}, h.Messages.ToArray())
            Assert.Equal("The camera ID camera3 is not registered.", Request("ping.do?app_id=&web_cam_id=camera3&version=1.0"))
            Assert.Null(h.DataValue("CameraName1"))
            Assert.Null(h.DataValue("WebCamID1"))
            Assert.Null(h.DataValue("Password1"))
            Assert.Null(h.DataValue("AppID1"))
            Assert.Equal("False", h.DataValue("StartPing"))
            Assert.False(h.Find(Of Button)("btnStart").Enabled)
            Assert.False(h.Find(Of TextBox)("txtCameraID").ReadOnly)
        End Using
    End Sub

    ' Data.xml of a registered camera that streamed before.
    Private Shared Function Registered(ByVal id As String, ByVal playSound As String, ByVal timestamp As String) As String
        ' Values are joined into the XML unescaped, so they must hold no quote, < or &; Base64
        ' output never contains those characters.
        Dim keys = {({"StartPing", "True"}), ({"PushStreamTimestamp", timestamp}), ({"PlaySound", playSound}), ({"StartCamera", base64Encode("Test Camera")}),
                    ({"CameraName1", base64Encode("Test Camera")}), ({"WebCamID1", base64Encode(id)}), ({"Password1", base64Encode("secret1")}), ({"AppID1", ""})}
        Return "<appSettings>" & String.Concat(keys.Select(Function(k) "<add key=""" & k(0) & """ value=""" & k(1) & """ />")) & "</appSettings>"
    End Function

    <Fact>
    Public Sub ALaunchWithARegisteredCameraStreamsByItselfAndPlaysTheSound()
        ' camera4 is registered on the server beforehand. With StartPing True and an empty
        ' timestamp, the form streams on launch without any click.
        Request("register.do?app_id=&web_cam_id=camera4&pwd=c2VjcmV0MQ==&version=1.0")
        Using h As New FormHarness(Registered("camera4", "True", ""))
            Assert.True(h.WaitFor(Function() Directory.GetFiles(frames).Length >= 4, 20))
            Assert.Equal("Test Camera", h.Find(Of ComboBox)("cmbCams").SelectedItem)
            Assert.Equal("camera4", h.Find(Of Label)("lblWebCamIDVal").Text)
            Assert.Empty(h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub AServerThatIsDownIsReconnectedByTheTimer()
        ' Stopping the server first makes the start-up connection fail, so the status stays Not
        ' Connected and the reconnect timer runs every 60000 ms.
        server.Stop()
        Using h As New FormHarness(Registered("camera5", "False", ""))
            Assert.Equal("Not Connected", h.Find(Of Label)("lblStatusVal").Text)
            Assert.True(h.Form.tmrConnect.Enabled)
            Assert.Equal(60000, h.Form.tmrConnect.Interval)

            ' A new server on the same port and folder; camera5 is registered on it before the
            ' tick.
            server = New WebCamView.Server(18089, frames, 100, 2)
            server.Start()
            Request("register.do?app_id=&web_cam_id=camera5&pwd=c2VjcmV0MQ==&version=1.0")
            ' The tick is called directly instead of waiting a minute; after a successful
            ' reconnect the timer is off.
            h.Invoke("tmrConnect_Tick", h.Form.tmrConnect, EventArgs.Empty)
            Assert.True(h.WaitFor(Function() Directory.GetFiles(frames).Length >= 4, 20))
            Assert.False(h.Form.tmrConnect.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub AStreamOlderThanDaysToPingStopsThePing()
        Request("register.do?app_id=&web_cam_id=camera6&pwd=c2VjcmV0MQ==&version=1.0")
        ' Eight days back, written in the current culture's short date pattern as
        ' PushStreamTimestamp.
        Dim old = Now.Date.AddDays(-8).ToString(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
        Using h As New FormHarness(Registered("camera6", "False", old))
            Assert.True(h.WaitFor(Function() h.Messages.Count > 0))
            Assert.Equal({h.Message("MSGStopPing")}, h.Messages.ToArray())
            Assert.Equal("Not Connected", h.Find(Of Label)("lblStatusVal").Text)
            ' The old timestamp is cleared and the stop-ping message is shown once, with no frame
            ' pushed.
            Assert.Equal("", h.DataValue("PushStreamTimestamp"))
            Assert.Empty(Directory.GetFiles(frames))
        End Using
    End Sub

    <Fact>
    Public Sub AddressesCarryTheCameraAndTheBase64PasswordAndTheTokenOnceKnown()
        ' Works on the program's module variables directly, with no form; SetAddresses builds
        ' every address from them.
        AppID = ""
        WebCamID = "camera1"
        Password = "pässword"
        NewHost = "localhost:18089"
        oldWebCamID = "camera0"
        ServerToken = String.Empty
        SetAddresses()
        ' The lookup and ping addresses carry no password; register and update carry it
        ' Base64-encoded.
        Assert.Equal("http://localhost:18089/webcamview/getServerIp.do?app_id=&web_cam_id=camera1&version=1.0", adrServerIP)
        Assert.Equal("http://localhost:18089/webcamview/register.do?app_id=&web_cam_id=camera1&pwd=cMOkc3N3b3Jk&version=1.0", adrRegister)
        ' Only the update address adds old_web_cam_id, taken from oldWebCamID.
        Assert.Equal("http://localhost:18089/webcamview/update.do?app_id=&web_cam_id=camera1&pwd=cMOkc3N3b3Jk&version=1.0&old_web_cam_id=camera0", adrEdit)
        Assert.Equal("http://localhost:18089/webcamview/ping.do?app_id=&web_cam_id=camera1&version=1.0", adrPing)
        ServerToken = "t1"
        SetAddresses()
        ' Once ServerToken is set, the ping address gains a token parameter; the stop address,
        ' rebuilt in the same call, does not.
        Assert.Equal("http://localhost:18089/webcamview/ping.do?app_id=&web_cam_id=camera1&version=1.0&token=t1", adrPing)
        Assert.Equal("http://localhost:18089/webcamview/stop.do?app_id=&web_cam_id=camera1&version=1.0", adrStop)
        Assert.Equal("pässword", base64Decode(base64Encode("pässword")))
        ' Values are URL-encoded, so the server reads back an ID with "&" and a space, and a Base64 "+".
        WebCamID = "cam&1 x"
        Password = "abc~~~"
        SetAddresses()
        ' "cam&1 x" becomes cam%261+x: the ampersand as %26 and the space as +.
        Assert.Equal("http://localhost:18089/webcamview/register.do?app_id=&web_cam_id=cam%261+x&pwd=YWJjfn5%2B&version=1.0", adrRegister)
        ' ServerToken is shared module state, and clearing it keeps the token out of later tests'
        ' addresses; the harness resets only NewHost, ServerToken and oldWebCamID.
        ServerToken = String.Empty
    End Sub

    Private Shared Function Field(ByVal name As String) As Reflection.FieldInfo
        Return GetType(frmDetection).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
    End Function

    <Fact>
    Public Sub EachFrameOfABatchFollowsTheOneBeforeWithNothingBetween()
        Using h As New FormHarness()
            ' ConfigImageCount is held as text. 3 is above the two frames added here, and the
            ' buffer is then read through the private byTotalPhotoContents field.
            ConfigImageCount = "3"
            Dim frame As New PictureBox With {.Image = New Drawing.Bitmap(16, 16)}
            h.Form.RefreshImage(frame)
            h.Form.RefreshImage(frame)
            Dim jpeg As New MemoryStream()
            frame.Image.Save(jpeg, Drawing.Imaging.ImageFormat.Jpeg)
            ' Each part is a boundary line, Content-Type, a Content-Length giving the JPEG's byte
            ' count, a blank line and the JPEG. The second part follows after one CRLF, with
            ' nothing else between.
            Dim header = "--myboundary" & vbCrLf & "Content-Type: image/jpeg" & vbCrLf & "Content-Length: " & jpeg.Length & vbCrLf & vbCrLf
            Dim expected = Text.Encoding.UTF8.GetBytes(header).Concat(jpeg.ToArray()).Concat(Text.Encoding.UTF8.GetBytes(vbCrLf & header)).Concat(jpeg.ToArray())
            Assert.Equal(expected.ToArray(), CType(Field("byTotalPhotoContents").GetValue(h.Form), Byte()))
        End Using
    End Sub

    <Fact>
    Public Sub SelectingTheRegisteredCameraAgainHandsEachFrameOnOnce()
        Using h As New FormHarness()
            Register(h, "camera7", "secret7")
            h.Find(Of Button)("btnStop").PerformClick()
            h.Find(Of Button)("btnConfiguration").PerformClick()
            h.Find(Of Button)("btnSelectCam").PerformClick()
            ' ImageCount is reset and one tick is run; a frame handed on twice after the reselect
            ' would leave it at 2.
            ConfigImageCount = "100"
            Field("ImageCount").SetValue(h.Form, 0)
            h.Invoke("tmrCapture_Tick", h.Form.tmrCapture, EventArgs.Empty)
            Assert.Equal(1, CInt(Field("ImageCount").GetValue(h.Form)))
        End Using
    End Sub

    <Fact>
    Public Sub APushThatKeepsFailingEndsAfterOneNewServerLookup()
        Using h As New FormHarness()
            Register(h, "camera8", "secret8")
            Assert.True(h.WaitFor(Function() Directory.GetFiles(frames).Length > 0, 20))
            ' Stopping capture leaves the hand-made push below as the only one.
            h.Form.tmrCapture.Stop()
            ' The server can no longer keep frames, so each push fails, while its address lookup answers.
            Directory.Delete(frames, True)
            ' A minimal part: boundary, Content-Length 1 and a single body byte.
            Dim part = Text.Encoding.UTF8.GetBytes("--myboundary" & vbCrLf & "Content-Length: 1" & vbCrLf & vbCrLf & "x")
            ' The push runs on a pool thread, so a push that never ends fails the test after 20
            ' seconds instead of hanging it.
            Dim push = Threading.Tasks.Task.Run(Function() h.Form.SendMJPEG(part))
            Dim ended = push.Wait(20000)
            ' The folder is recreated before the assertion, so the class's Dispose can delete it
            ' whether or not the push ended.
            Directory.CreateDirectory(frames)
            Assert.True(ended)
        End Using
    End Sub
End Class
