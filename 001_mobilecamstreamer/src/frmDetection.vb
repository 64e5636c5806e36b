Imports System.IO
Imports System.Xml
Imports System.Threading
Imports System.Text
Imports System.Net
Imports System.Drawing.Text
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Configuration
Imports System.Globalization

''' <summary>
''' Main window of the program: it finds video capture devices, registers one camera with a remote
''' server and streams that camera's frames. Settings are kept in two places. Data.xml holds the
''' registration keys and the StartPing, StartCamera, PlaySound and PushStreamTimestamp values. The
''' application's .config holds FirstRun and StartOnLaunch. Streaming runs as a chain of timers:
''' tmrPing asks the server whether to proceed, tmrCapture grabs frames, RefreshImage batches them
''' as multipart JPEG parts, and SendMJPEG uploads each batch.
''' </summary>
Public Class frmDetection

    ''' <summary>
    ''' Every request method below shares request and response. Each method assigns both, and its
    ''' Finally block closes whatever response the field holds at that moment.
    ''' </summary>
    Private request As HttpWebRequest
    Private response As HttpWebResponse = Nothing
    ''' <summary>
    ''' Holds the first value of the server's reply header from the latest request. Ping,
    ''' StopStreming, UnRegister, EditWebCam and RegisterWebCam each compare it with "Ok".
    ''' </summary>
    Private result As String = String.Empty

    ''' <summary>
    ''' True when Data.xml already holds a slot-1 registration. In that case btnSubmit_Click sends
    ''' an update instead of a new registration, and txtCameraID_Validating skips its duplicate-ID
    ''' check.
    ''' </summary>
    Private EditMode As Boolean = False
    ''' <summary>
    ''' A tab click in btnHome_Click sets its own flag and clears the other three. The hover and
    ''' leave handlers use these flags to keep the selected tab's "on" image in place.
    ''' </summary>
    Private IsHomeClicked As Boolean
    Private IsConfigurationClicked As Boolean
    Private IsAccountSetupClicked As Boolean
    Private IsHelpClicked As Boolean
    ''' <summary>
    ''' Tracks whether the Startup-folder shortcut exists. It is set at load from the folder itself
    ''' and flipped by pboxChkLaunch_Click.
    ''' </summary>
    Private IsAutomaticLaunch As Boolean
    ''' <summary>
    ''' CheckPlaySound loads this from PlaySound in Data.xml. When it is set, tmrPing_Tick plays a
    ''' sound as capture begins.
    ''' </summary>
    Private IsPlaySound As Boolean


    ''' <summary>
    ''' The culture captured at load. It serves as the UI culture for resource lookups and also
    ''' formats and parses PushStreamTimestamp, so the stored date is read back under the same
    ''' culture that wrote it.
    ''' </summary>
    Private ci As System.Globalization.CultureInfo
    Private resources As ComponentModel.ComponentResourceManager

    ''' <summary>
    ''' Counts tmrProgress ticks. The splash images and the device scan are tied to specific counts.
    ''' </summary>
    Private pbCount As Integer

    ''' <summary>
    ''' The upload client used by SendMJPEG. After each upload completes, its ResponseHeaders
    ''' reflect that upload.
    ''' </summary>
    Private myWebClient As New WebClient
    Private postStream As Stream

    ''' <summary>
    ''' The number of video input devices found by AddWebCams. A count of zero disables the
    ''' navigation buttons in tmrProgress_Tick.
    ''' </summary>
    Private WebCamCount As Integer

    ''' <summary>
    ''' Only a server "Ok" to a registration or an update sets this to True. btnSubmit_Click stops
    ''' when it is False after the request.
    ''' </summary>
    Private ISRegister As Boolean
    ''' <summary>
    ''' Data.xml is loaded once in frmDetection_Load. Every key helper reads and saves this same
    ''' in-memory document, so the load must happen before any of them run.
    ''' </summary>
    Private xmlDocData As XmlDocument

    ''' <summary>
    ''' Records the numeric suffix chosen by the most recent AddKeyInConfig call.
    ''' </summary>
    Private KeyIndex As Integer
    ''' <summary>
    ''' Set after a successful ping and cleared by an "Ok" stop. mnuExit_Click sends a stop request
    ''' only while it is set.
    ''' </summary>
    Private SendingStream As Boolean = False

    ''' <summary>
    ''' The multipart body being built. Each captured frame appends a part header and its JPEG bytes
    ''' until the batch is sent, and then the buffer is reset to Nothing.
    ''' </summary>
    Private byTotalPhotoContents() As Byte

    ''' <summary>
    ''' The path is resolved against the process working directory when the form is constructed, not
    ''' against the executable's folder.
    ''' </summary>
    Private XmlPath As String = Path.Combine(Directory.GetCurrentDirectory(), "Data.xml")

    ''' <summary>
    ''' Counts frames appended since the last successful batch. RefreshImage compares it with
    ''' ConfigImageCount.
    ''' </summary>
    Private ImageCount As Integer
    ''' <summary>
    ''' Set when the user stops streaming. While it is set, GetServerIP does not arm the reconnect
    ''' timer after a failed lookup.
    ''' </summary>
    Private StoppedByUser As Boolean = False

    ''' <summary>
    ''' Shows the hover image for the tab under the pointer, unless that tab is the selected one.
    ''' Any failure, such as an image that can't be loaded, leaves the current image in place.
    ''' </summary>
    Private Sub btnHome_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHome.MouseHover, btnConfiguration.MouseHover, btnAccountSetup.MouseHover, btnHelp.MouseHover
        Try
            Dim btn As Button
            btn = CType(sender, Button)

            If btn.Name = btnHome.Name Then
                If IsHomeClicked = False Then
                    btnHome.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.home_over.png"))
                End If
            ElseIf btn.Name = btnConfiguration.Name Then
                If IsConfigurationClicked = False Then
                    btnConfiguration.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.configuration_over.png"))
                End If
            ElseIf btn.Name = btnAccountSetup.Name Then
                If IsAccountSetupClicked = False Then
                    btnAccountSetup.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.setup_over.png"))
                End If
            ElseIf btn.Name = btnHelp.Name Then
                If IsHelpClicked = False Then
                    btnHelp.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.help_over.png"))
                End If
            End If

        Catch ex As Exception
            Return
        Finally
        End Try
    End Sub

    Private Function GetEmbeddedResourceNames() As String()
        Return System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceNames
    End Function
    ''' <summary>
    ''' Resource names are exact manifest names, and the lookup is case-sensitive. An unknown name
    ''' yields Nothing, and building a Bitmap from Nothing throws.
    ''' </summary>
    Protected Function GetEmbeddedResourceStream( _
     ByVal ResourceName As String) As Stream
        Return System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(ResourceName)
    End Function
    ''' <summary>
    ''' One handler serves all six buttons, which are told apart by Name. Each of the four tab
    ''' branches sets the selection flags, swaps the images and shows one group box at
    ''' pboxProgress's location. Start and Stop enable or disable the camera and configuration
    ''' controls and the tray menu items, so the device can't be changed while a stream runs.
    ''' </summary>
    Private Sub btnHome_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHome.Click, btnConfiguration.Click, btnAccountSetup.Click, btnHelp.Click, btnStart.Click, btnStop.Click
        Dim btn As Button
        btn = CType(sender, Button)
        ' Reapplies the captured culture to the UI thread, so resource strings follow it.
        SetLanguage()
        Try

            If btn.Name = btnHome.Name Then
                IsHomeClicked = True
                IsConfigurationClicked = False
                IsAccountSetupClicked = False
                IsHelpClicked = False

                btnHome.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.home_on.png"))
                btnConfiguration.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.configuration_off.png"))
                btnAccountSetup.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.setup_off.png"))
                btnHelp.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.help_off.png"))
                ' An empty oldWebCamID means no camera is registered yet. Home then shows the
                ' progress splash and starts tmrProgress, which scans for devices on its 22nd
                ' tick.
                If oldWebCamID = String.Empty Then
                    pboxProgress.Visible = True
                    gboxConfiguration.Visible = False
                    gboxSetup.Visible = False
                    gboxHelp.Visible = False
                    tmrProgress.Start()
                    lblAssign.Visible = False
                    pboxAssign.Visible = False
                Else
                    pboxProgress.Visible = False
                    gboxConfiguration.Visible = False
                    gboxSetup.Visible = False
                    gboxHelp.Visible = False
                    gboxHome.Left = pboxProgress.Location.X
                    gboxHome.Top = pboxProgress.Location.Y
                    gboxHome.Size = New System.Drawing.Size(554, 292)
                    pboxCapture.Left = pboxImageCapture.Location.X
                    pboxCapture.Top = pboxImageCapture.Location.Y
                    gboxHome.Controls.Add(pboxCapture)
                    pboxCapture.BringToFront()
                    pboxImageCapture.Hide()
                    gboxHome.Visible = True
                    lblAssign.Visible = False
                    pboxAssign.Visible = False
                    btnSubmit.Enabled = True
                End If


            ElseIf btn.Name = btnConfiguration.Name Then
                IsHomeClicked = False
                IsConfigurationClicked = True
                IsAccountSetupClicked = False
                IsHelpClicked = False

                btnConfiguration.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.configuration_on.png"))
                btnHome.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.home_off.png"))
                btnAccountSetup.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.setup_off.png"))
                btnHelp.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.help_off.png"))
                pboxProgress.Visible = False
                gboxHome.Visible = False
                gboxHelp.Visible = False
                gboxSetup.Visible = False
                gboxConfiguration.Left = pboxProgress.Location.X
                gboxConfiguration.Top = pboxProgress.Location.Y
                gboxConfiguration.Size = New System.Drawing.Size(554, 293)
                gboxConfiguration.Visible = True
                lblAssign.Visible = False
                pboxAssign.Visible = False
                ' The preview moves into this tab only when a camera is registered. Otherwise it
                ' stays in whichever container held it last.
                If oldWebCamID <> String.Empty Then
                    pboxCapture.Left = pboxImageCapture.Location.X
                    pboxCapture.Top = pboxImageCapture.Location.Y
                    gboxConfiguration.Controls.Add(pboxCapture)
                    pboxCapture.BringToFront()

                End If
            ElseIf btn.Name = btnAccountSetup.Name Then
                IsHomeClicked = False
                IsConfigurationClicked = False
                IsAccountSetupClicked = True
                IsHelpClicked = False

                btnAccountSetup.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.setup_on.png"))
                btnConfiguration.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.configuration_off.png"))
                btnHome.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.home_off.png"))
                btnHelp.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.help_off.png"))
                pboxProgress.Visible = False
                gboxConfiguration.Visible = False
                gboxHelp.Visible = False
                gboxSetup.Left = pboxProgress.Location.X
                gboxSetup.Top = pboxProgress.Location.Y
                gboxSetup.Size = New System.Drawing.Size(554, 292)
                gboxSetup.Visible = True
                gboxHome.Visible = False
                ' Only the account tab shows the assignment indicator and its label.
                pboxAssign.Visible = True
                lblAssign.Visible = True

            ElseIf btn.Name = btnHelp.Name Then
                IsHomeClicked = False
                IsConfigurationClicked = False
                IsAccountSetupClicked = False
                IsHelpClicked = True

                btnHelp.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.help_on.png"))
                btnAccountSetup.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.setup_off.png"))
                btnConfiguration.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.configuration_off.png"))
                btnHome.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.home_off.png"))
                pboxProgress.Visible = False
                gboxConfiguration.Visible = False
                gboxHome.Visible = False
                gboxSetup.Visible = False
                gboxHelp.Left = pboxProgress.Location.X
                gboxHelp.Top = pboxProgress.Location.Y
                gboxHelp.Size = New System.Drawing.Size(554, 292)
                gboxHelp.Visible = True
                lblAssign.Visible = False
                pboxAssign.Visible = False
            ElseIf btn.Name = btnStart.Name Then
                StoppedByUser = False
                btnStop.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.StopService_on.png"))
                btnStart.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.StartService_off.png"))

                lblStatusVal.Text = "Connecting"
                btnAccountSetup.Enabled = False
                btnConfiguration.Enabled = False
                pboxProgress.Visible = False
                cmbCams.Enabled = False
                btnSelectCam.Enabled = False
                ' The first ping fires after the timer's current Interval. Ping later replaces
                ' that interval with the value the server sends.
                tmrPing.Start()
                btn.Enabled = False
                btnStop.Enabled = True
                mnuStart.Enabled = False
                mnuStop.Enabled = True
            ElseIf btn.Name = btnStop.Name Then
                ' The stop is marked as user-initiated before StopStreming runs. A lookup failure
                ' during the stop request therefore won't arm the reconnect timer.
                StoppedByUser = True
                pboxProgress.Visible = False
                btnStart.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.StartService_on.png"))
                btnStop.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.StopService_off.png"))
                btnAccountSetup.Enabled = True
                btnConfiguration.Enabled = True
                cmbCams.Enabled = True
                btnSelectCam.Enabled = True
                btnSubmit.Enabled = True
                btn.Enabled = False
                btnStart.Enabled = True
                StopStreming()
                mnuStart.Enabled = True
                mnuStop.Enabled = False
            End If
        Catch wex As WebException
            MessageBox.Show(wex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Puts back the "off" image when the pointer leaves, unless the tab is the selected one.
    ''' </summary>
    Private Sub btnAccountSetup_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAccountSetup.MouseLeave, btnConfiguration.MouseLeave, btnHome.MouseLeave, btnHelp.MouseLeave
        Dim btn As Button
        btn = CType(sender, Button)

        If btn.Name = btnHome.Name Then
            If IsHomeClicked = False Then
                btnHome.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.home_off.png"))
            End If
        ElseIf btn.Name = btnConfiguration.Name Then
            If IsConfigurationClicked = False Then
                btnConfiguration.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.configuration_off.png"))
            End If
        ElseIf btn.Name = btnAccountSetup.Name Then
            If IsAccountSetupClicked = False Then
                btnAccountSetup.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.setup_off.png"))
            End If
        ElseIf btn.Name = btnHelp.Name Then
            If IsHelpClicked = False Then
                btnHelp.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.help_off.png"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the combo with device names from ModCap.Dispositivos. Selecting index 0 raises
    ''' cmbCams_SelectedIndexChanged, which opens the first camera. Exceptions are swallowed, so
    ''' WebCamCount keeps its last assigned value.
    ''' </summary>
    Private Sub AddWebCams()
        Try
            Dim vidcap As DirectX.Capture.Filter
            Dim i As Short

            WebCamCount = ModCap.Dispositivos.VideoInputDevices.Count

            ' The combo is rebuilt in device order, so its SelectedIndex doubles as the device
            ' index used in cmbCams_SelectedIndexChanged.
            cmbCams.Items.Clear()
            For i = 0 To WebCamCount - 1
                vidcap = ModCap.Dispositivos.VideoInputDevices.Item(i)
                cmbCams.Items.Add(vidcap.Name)
            Next

            If WebCamCount > 0 Then
                cmbCams.SelectedIndex = 0
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Switching devices tears down the previous capture before building a new one bound to
    ''' pboxCapture. It then reloads the slot-1 registration to choose between register mode and
    ''' edit mode.
    ''' </summary>
    Private Sub cmbCams_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCams.SelectedIndexChanged

        If ModCap.CaptureInformation.CaptureInfo IsNot Nothing Then
            ModCap.CaptureInformation.CaptureInfo.PreviewWindow = Nothing
            ModCap.CaptureInformation.CaptureInfo.Dispose()
        End If


        Try
            ClearControl()
            ISRegister = False
            ' oldWebCamID is cleared here and refilled by IsCameraRegistered. This keeps a
            ' previous selection's ID out of the next submission when nothing is stored.
            oldWebCamID = String.Empty
            ModCap.CaptureInformation.Camera = ModCap.Dispositivos.VideoInputDevices.Item(cmbCams.SelectedIndex)
            ModCap.CaptureInformation.CaptureInfo = New DirectX.Capture.Capture(ModCap.CaptureInformation.Camera, Nothing)
            ModCap.CaptureInformation.CaptureInfo.PreviewWindow = pboxCapture
            ModCap.ConfParamCam()

            ' IsCameraRegistered looks only at CameraName1. This test therefore tells whether any
            ' registration is stored, not whether this particular device is the registered one.
            If IsCameraRegistered("CameraName") = False Then
                btnUnregistered.Enabled = False
                EditMode = False
                txtCameraID.ReadOnly = False
                txtAppID.ReadOnly = False
            Else
                EditMode = True
                btnUnregistered.Enabled = True
                txtCameraID.Text = WebCamID
                txtAppID.Text = AppID
                txtCameraID.ReadOnly = True
                txtAppID.ReadOnly = True
                pboxAssign.Visible = False
                lblAssign.Visible = False
            End If
            btnSubmit.Enabled = True
            btnSelectCam.Enabled = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ClearControl()
        txtCameraID.Text = String.Empty
        txtConfirmPassword.Text = String.Empty
        txtPassword.Text = String.Empty
        txtAppID.Text = String.Empty
    End Sub


    ''' <summary>
    ''' Sets the value attribute of the first appSettings child whose key matches, then writes
    ''' Data.xml at once. A missing key throws ArgumentNullException instead of adding the key;
    ''' AddKeyInConfig is the way to create keys. Callers that pass a Boolean get "True" or "False"
    ''' through VB's implicit string conversion.
    ''' </summary>
    Private Sub UpdateConfig(ByVal strKey As String, ByVal newValue As String)


        If Not KeyExists(strKey) Then
            Throw New ArgumentNullException("Key", "<" + strKey + "> does not exist in the configuration. Update failed.")
        End If

        ' SelectSingleNode on the document is relative to the document itself, so the root element
        ' of Data.xml must be appSettings. Every child must carry a key attribute, or the
        ' comparison below throws.
        Dim xmlNode As XmlNode = xmlDocData.SelectSingleNode("appSettings")
        For Each node As XmlNode In xmlNode
            If node.Attributes("key").Value = strKey Then
                node.Attributes("value").Value = newValue
                Exit For
            End If
        Next
        xmlDocData.Save(XmlPath)
    End Sub

    ''' <summary>
    ''' Edits the application's own .config file, not Data.xml. Keys and values are matched by
    ''' attribute position: the first attribute is the key and the second is the value. Every
    ''' matching entry is changed, and an absent key changes nothing. The document is saved to the
    ''' running config file and also to App.config two folders above the base directory.
    ''' </summary>
    Private Sub UpdateLaunchKeyInConfig(ByVal KeyName As String, ByVal KeyValue As String)
        Dim doc As New System.Xml.XmlDocument
        doc.XmlResolver = Nothing
        doc.Load(System.AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        For Each element As XmlElement In doc.DocumentElement
            If element.Name = "appSettings" Then
                For Each currentChild As XmlNode In element.ChildNodes
                    If currentChild.Attributes(0).Value = KeyName Then
                        currentChild.Attributes(1).Value = KeyValue
                    End If
                Next

            End If
        Next
        doc.Save(System.AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        doc.Save(System.AppDomain.CurrentDomain.BaseDirectory() & "..\\" & "..\\" & "App.config")
    End Sub
    ''' <summary>
    ''' Removes the first child with a matching key and saves Data.xml. Like UpdateConfig, it throws
    ''' when the key is absent.
    ''' </summary>
    Private Sub DeleteFromConfig(ByVal strKey As String)


        If Not KeyExists(strKey) Then
            Throw New ArgumentNullException("Key", "<" + strKey + "> does not exist in the configuration. Update failed.")
        End If

        Dim xmlNode As XmlNode = xmlDocData.SelectSingleNode("appSettings")
        For Each node As XmlNode In xmlNode
            If node.Attributes("key").Value = strKey Then

                ' Exit For comes straight after RemoveChild, so the loop never continues over a
                ' node list that has just changed.
                xmlNode.RemoveChild(node)
                Exit For
            End If
        Next
        xmlDocData.Save(XmlPath)
    End Sub

    ''' <summary>
    ''' A linear scan of the appSettings children, using an exact, case-sensitive comparison on the
    ''' key attribute.
    ''' </summary>
    Private Function KeyExists(ByVal strKey As String) As Boolean
        Dim xmlNode As XmlNode = xmlDocData.SelectSingleNode("appSettings")
        For Each node As XmlNode In xmlNode
            If node.Attributes("key").Value = strKey Then
                Return True
            End If
        Next
        Return False
    End Function
    Private Function GetKeyValue(ByVal strKey As String) As String
        Dim xmlNode As XmlNode = xmlDocData.SelectSingleNode("appSettings")
        For Each node As XmlNode In xmlNode
            If node.Attributes("key").Value = strKey Then
                Return node.Attributes("value").Value
            End If
        Next
        ' When the key is absent, the result is CStr(False), which is the string "False", not
        ' Nothing or an empty string.
        Return CStr(False)
    End Function
    ''' <summary>
    ''' Clearing XmlResolver stops the load from fetching external entities or DTDs. Load throws if
    ''' Data.xml is missing from the working directory, and frmDetection_Load calls this before its
    ''' Try block.
    ''' </summary>
    Private Sub LoadFromXML()
        xmlDocData = New XmlDocument()
        xmlDocData.XmlResolver = Nothing
        xmlDocData.Load(XmlPath)
    End Sub
    ''' <summary>
    ''' Submits the account form. In edit mode it sends an update for the existing registration.
    ''' Otherwise it sends a new registration and, on success, wires the camera to RefreshImage and
    ''' starts streaming. Both paths need ISRegister to be True and NewHost to be resolved before
    ''' they continue.
    ''' </summary>
    Private Sub btnSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        Try
            If IsValid() = False Then
                Exit Sub
            End If


            If ModCap.CaptureInformation.CaptureInfo Is Nothing Then
                MessageBox.Show(GetMessages("MSGSelectCamera"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' These shared fields must be set before SetAddresses runs, and SetAddresses is called
            ' again whenever a lookup changes NewHost.
            AppID = txtAppID.Text
            WebCamID = txtCameraID.Text
            Password = txtPassword.Text

            SetAddresses()
            If EditMode = True Then
                EditWebCam()
                If ISRegister = False Then
                    Exit Sub
                End If
                ' The update can succeed while the host is still unknown. If the lookup here
                ' fails, the method exits before the frame handler is attached.
                If NewHost = String.Empty Then
                    GetServerIP()
                    If NewHost = String.Empty Then
                        Exit Sub
                    End If
                    SetAddresses()
                End If
                ' Removing the handler before adding it stops a repeated submission from adding a
                ' second subscription, which would append each captured frame twice.
                RemoveHandler ModCap.CaptureInformation.CaptureInfo.FrameCaptureComplete, AddressOf RefreshImage
                AddHandler ModCap.CaptureInformation.CaptureInfo.FrameCaptureComplete, AddressOf RefreshImage

                txtConfirmPassword.Text = String.Empty
                txtPassword.Text = String.Empty
                txtCameraID.ReadOnly = True

            Else
                RegisterWebCam()
                If ISRegister = False Then
                    Exit Sub
                End If
                If NewHost = String.Empty Then
                    GetServerIP()
                    If NewHost = String.Empty Then
                        Exit Sub
                    End If
                    SetAddresses()

                End If

                ' Reading slot 1 again after registration puts the form into edit mode for the
                ' next submission.
                If IsCameraRegistered("CameraName") = False Then
                    EditMode = False
                Else
                    EditMode = True
                End If

                txtConfirmPassword.Text = String.Empty
                txtPassword.Text = String.Empty
                txtCameraID.ReadOnly = True
                lblWebCamIDVal.Text = txtCameraID.Text
                lblWebCamNameVal.Text = ModCap.CaptureInformation.Camera.Name.ToString
                oldWebCamID = txtCameraID.Text
                btnUnregistered.Enabled = True

                RemoveHandler ModCap.CaptureInformation.CaptureInfo.FrameCaptureComplete, AddressOf RefreshImage
                AddHandler ModCap.CaptureInformation.CaptureInfo.FrameCaptureComplete, AddressOf RefreshImage
                btnStart.Enabled = True

                btnStart.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.StartService_on.png"))
                lblStatusVal.Text = "Not Connected"
                ' Home moves the preview into place, because oldWebCamID was just set. Start then
                ' begins the ping sequence.
                btnHome.PerformClick()
                btnStart.PerformClick()

                ' StartPing makes the next launch go through StartCameraOnLaunch. StartCamera
                ' stores the encoded device name so that launch can select the same device again.
                UpdateConfig("StartPing", True)
                UpdateConfig("StartCamera", base64Encode(ModCap.CaptureInformation.Camera.Name))
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the fields in order and stops at the first failure, showing a localized message and
    ''' moving focus to the field. IDs and passwords must be 6 to 12 characters long, inclusive: 5
    ''' characters are rejected and 12 are accepted.
    ''' </summary>
    Private Function IsValid() As Boolean

        If txtCameraID.Text = String.Empty Then
            MessageBox.Show(GetMessages("MSGEnterCamera"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtCameraID.Focus()
            Return False
        End If

        If txtCameraID.Text.Length < 6 Or txtCameraID.Text.Length > 12 Then
            MessageBox.Show(GetMessages("MSGCameraLength"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtCameraID.Text = String.Empty
            txtCameraID.Focus()
            Return False
        End If

        If txtPassword.Text = String.Empty Then
            MessageBox.Show(GetMessages("MSGEnterPassword"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtPassword.Focus()
            Return False
        End If

        If txtPassword.Text.Length < 6 Or txtPassword.Text.Length > 12 Then
            MessageBox.Show(GetMessages("MSGPasswordLength"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtPassword.Text = String.Empty
            txtPassword.Focus()
            Return False
        End If

        If txtConfirmPassword.Text = String.Empty Then
            MessageBox.Show(GetMessages("MSGConfirmPassword"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtConfirmPassword.Focus()
            Return False
        End If

        If txtConfirmPassword.Text.Length < 6 Or txtConfirmPassword.Text.Length > 12 Then
            MessageBox.Show(GetMessages("MSGConfirmPasswordLength"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtConfirmPassword.Text = String.Empty
            txtConfirmPassword.Focus()
            Return False
        End If

        ' Exit Function returns the Boolean default, False, the same result as the other failures.
        If txtPassword.Text <> txtConfirmPassword.Text Then
            MessageBox.Show(GetMessages("MSGPasswordMatch"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtConfirmPassword.Text = String.Empty
            txtPassword.Focus()
            Exit Function
        End If

        Return True
    End Function

    ''' <summary>
    ''' Captures the thread's formatting culture once. SetLanguage, GetMessages and the timestamp
    ''' code reuse it.
    ''' </summary>
    Private Sub getCurrentculture()
        ci = Thread.CurrentThread.CurrentCulture
    End Sub
    ''' <summary>
    ''' Handles both checkboxes, which are drawn as picture boxes. Auto-launch works by copying the
    ''' installed shortcut from the programs menu folder into the user's Startup folder. The .config
    ''' flag is set to True only when that shortcut exists. The sound option is a plain flag in
    ''' Data.xml.
    ''' </summary>
    Private Sub pboxChkLaunch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pboxChkLaunch.Click, pboxPlaySound.Click
        Dim pb As PictureBox
        pb = CType(sender, PictureBox)
        Dim strStartPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Startup)

        If pb.Name = "pboxChkLaunch" Then
            If IsAutomaticLaunch = False Then
                pboxChkLaunch.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.selectBox.png"))
                IsAutomaticLaunch = True
                ' Any existing copy is deleted first, because File.Copy without overwrite throws
                ' when the target file already exists.
                If File.Exists(System.IO.Path.Combine(strStartPath, "MobileCamStreamer™.appref-ms")) Then
                    File.Delete(System.IO.Path.Combine(strStartPath, "MobileCamStreamer™.appref-ms"))
                End If

                If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Programs) & "\elneTo, Inc\MobileCamStreamer™.appref-ms") Then
                    File.Copy(Environment.GetFolderPath(Environment.SpecialFolder.Programs) & "\elneTo, Inc\MobileCamStreamer™.appref-ms", System.IO.Path.Combine(strStartPath, "MobileCamStreamer™.appref-ms"))
                    UpdateLaunchKeyInConfig("StartOnLaunch", "True")
                End If
            Else
                pboxChkLaunch.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.deselectBox.png"))
                IsAutomaticLaunch = False
                If File.Exists(System.IO.Path.Combine(strStartPath, "MobileCamStreamer™.appref-ms")) Then
                    File.Delete(System.IO.Path.Combine(strStartPath, "MobileCamStreamer™.appref-ms"))
                End If
                UpdateLaunchKeyInConfig("StartOnLaunch", "False")
            End If
        ElseIf pb.Name = "pboxPlaySound" Then
            If IsPlaySound = False Then
                pboxPlaySound.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.selectBox.png"))
                IsPlaySound = True
                UpdateConfig("PlaySound", "True")
            Else
                pboxPlaySound.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.deselectBox.png"))
                IsPlaySound = False
                UpdateConfig("PlaySound", "False")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uploads one batch built by RefreshImage, with a closing boundary appended, through
    ''' WebClient.OpenWrite (which uses POST by default). It makes up to four tries, then one host
    ''' lookup and up to four more tries on the new host. No result is assigned, so it always
    ''' returns Nothing.
    ''' </summary>
    Public Function SendMJPEG(ByVal bytPhotoContents() As Byte) As String

        Dim utf8 As UTF8Encoding = New UTF8Encoding
        Dim attempt As Integer
        Dim lookedUp As Boolean
        Dim bufferPlusBoundry As Byte()
        Dim Boundary As Byte()
        Do
            Try

                ' The terminator is 18 bytes: CRLF, "--myboundary--" and CRLF. A 1,000-byte batch
                ' therefore becomes a 1,018-byte body.
                Boundary = utf8.GetBytes(vbCrLf & "--myboundary--" & vbCrLf)

                ' ReDim takes the upper bound, which is why 1 is subtracted: 1,000 + 18 - 1 =
                ' 1,017 gives indexes 0 to 1,017.
                ReDim bufferPlusBoundry(bytPhotoContents.Length + Boundary.Length - 1)

                System.Buffer.BlockCopy(bytPhotoContents, 0, bufferPlusBoundry, 0, bytPhotoContents.Length)
                System.Buffer.BlockCopy(Boundary, 0, bufferPlusBoundry, bytPhotoContents.Length, Boundary.Length)

                postStream = myWebClient.OpenWrite(adrPushStream)
                postStream.Write(bufferPlusBoundry, 0, bufferPlusBoundry.Length)
                ' WebClient finishes the upload when the stream closes, so the response headers
                ' read below are only available after this line.
                postStream.Close()

                ' Records today's date in the culture's short-date pattern. Ping counts the days
                ' since this date and stops once DaysToPing days pass without a successful upload.
                UpdateConfig("PushStreamTimestamp", Format(Now.Date, ci.DateTimeFormat.ShortDatePattern))


                ' On a "No" answer, capture stops and pinging resumes. tmrPing_Tick restarts
                ' capture only after a later "Ok".
                If myWebClient.ResponseHeaders.GetValues("Elneto-webcam-response") IsNot Nothing Then
                    If myWebClient.ResponseHeaders.GetValues("Elneto-webcam-response").GetValue(0) = "No" Then
                        tmrCapture.Stop()
                        lblStatusVal.Text = "Connected to MobileCamStreamer  Server"
                        tmrPing.Start()
                    End If
                End If
                Exit Do

            Catch wex As WebException
                ' attempt counts earlier failures. Failures with attempt at 0, 1 and 2 each retry,
                ' and the fourth failure, with attempt at 3, triggers a lookup. lookedUp allows
                ' that lookup only once, so a second run of four failures exits the loop.
                If attempt <= 2 Then
                    attempt += 1
                Else
                    GetServerIP()

                    If NewHost = String.Empty OrElse lookedUp Then
                        Exit Do
                    Else
                        SetAddresses()
                        attempt = 0
                        lookedUp = True
                    End If
                End If
            Catch ex As Exception
                If attempt <= 2 Then
                    attempt += 1
                Else
                    GetServerIP()

                    If NewHost = String.Empty OrElse lookedUp Then
                        Exit Do
                    Else
                        SetAddresses()
                        attempt = 0
                        lookedUp = True
                    End If
                End If
            Finally
                ' SendMJPEG never assigns response, so this line closes whatever response the
                ' previous request method left in the shared field.
                If response IsNot Nothing Then
                    response.Close()
                End If
                ' The upload stream is closed on the error path too, before a retry opens a new one;
                ' closing a stream whose write failed throws that failure again.
                If postStream IsNot Nothing Then
                    Try
                        postStream.Close()
                    Catch
                    End Try
                    postStream = Nothing
                End If
            End Try
        Loop
    End Function


    ''' <summary>
    ''' Asks the server to stop the stream. Only an "Ok" stops both timers, clears SendingStream and
    ''' shows the disabled tray icon; any other answer leaves everything running. It uses the same
    ''' four-try, single-lookup pattern as SendMJPEG. On a failed lookup it returns without touching
    ''' the UI, because GetServerIP has already reset it.
    ''' </summary>
    Private Sub StopStreming()
        Dim attempt As Integer
        Dim lookedUp As Boolean
        Do
            Try
                request = DirectCast(HttpWebRequest.Create(adrStop), HttpWebRequest)
                response = DirectCast(request.GetResponse(), HttpWebResponse)
                ' GetValues returns Nothing when the header is missing, and calling GetValue on
                ' that throws. The exception then goes through the generic retry path.
                result = response.Headers.GetValues("Elneto-webcam-response").GetValue(0)
                If result = "Ok" Then
                    tmrCapture.Stop()
                    tmrPing.Stop()
                    SendingStream = False
                    lblStatusVal.Text = "Not Connected"
                    nIco.Icon = New Icon(AppPath & "webcamicons_disabled_16x16.ico")

                End If
                Exit Do
            Catch wex As WebException
                If attempt <= 2 Then
                    attempt += 1
                Else
                    GetServerIP()
                    If NewHost = String.Empty OrElse lookedUp Then

                        Return
                    Else
                        SetAddresses()
                        attempt = 0
                        lookedUp = True
                    End If
                End If
            Catch ex As Exception
                If attempt <= 2 Then
                    attempt += 1
                Else
                    GetServerIP()
                    If NewHost = String.Empty OrElse lookedUp Then

                        Return
                    Else
                        SetAddresses()
                        attempt = 0
                        lookedUp = True
                    End If
                End If
            Finally
                If response IsNot Nothing Then
                    response.Close()
                End If
            End Try
        Loop
    End Sub
    ''' <summary>
    ''' On "Ok", RemoveKeyFromConfig removes the slot-1 keys and returns the form to the
    ''' unregistered state. Any other answer ends the loop with nothing changed and no message
    ''' shown.
    ''' </summary>
    Private Sub UnRegister()
        Dim attempt As Integer
        Dim lookedUp As Boolean
        Do
            Try
                request = DirectCast(HttpWebRequest.Create(adrUnregister), HttpWebRequest)
                response = DirectCast(request.GetResponse(), HttpWebResponse)
                result = response.Headers.GetValues("Elneto-webcam-response").GetValue(0)

                If result = "Ok" Then
                    pboxAssign.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.deselectBox.png"))
                    MessageBox.Show(GetMessages("MSGUnregisterCamera"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    btnUnregistered.Enabled = False
                    RemoveKeyFromConfig()
                End If
                Exit Do

            Catch wex As WebException
                If attempt <= 2 Then
                    attempt += 1
                Else
                    GetServerIP()
                    If NewHost = String.Empty OrElse lookedUp Then

                        Return
                    Else
                        SetAddresses()
                        attempt = 0
                        lookedUp = True
                    End If
                End If
            Catch ex As Exception
                If attempt <= 2 Then
                    attempt += 1
                Else
                    GetServerIP()
                    If NewHost = String.Empty OrElse lookedUp Then

                        Return
                    Else
                        SetAddresses()
                        attempt = 0
                        lookedUp = True
                    End If
                End If
            Finally
                If response IsNot Nothing Then
                    response.Close()
                End If
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Called from tmrPing_Tick. It first enforces the DaysToPing limit on the time since the last
    ''' upload, then requests adrPing and adopts the server's token and intervals. It returns the
    ''' reply value, or Nothing when the limit is reached or every try and lookup fails.
    ''' </summary>
    Private Function Ping() As String

        Dim attempt As Integer
        Dim lookedUp As Boolean
        If GetPushStreamTimeStamp() <> String.Empty Then
            ' Both dates are cut to whole days before DateDiff, so the count is in calendar days.
            ' For example, a last upload on the 1st with today being the 4th gives 3, which stops
            ' pinging when DaysToPing is 3.
            If DateDiff(DateInterval.Day, System.Convert.ToDateTime(System.Convert.ToDateTime(GetPushStreamTimeStamp(), ci.DateTimeFormat).ToShortDateString), System.Convert.ToDateTime(Now.Date.ToShortDateString)) >= System.Convert.ToInt16(DaysToPing) Then
                tmrPing.Stop()
                lblStatusVal.Text = "Not Connected"
                btnStart.Enabled = True
                btnStop.Enabled = False
                btnStart.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.StartService_on.png"))
                btnStop.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.StopService_off.png"))
                MessageBox.Show(GetMessages("MSGStopPing"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Clearing the timestamp means the next Start is not stopped at once by the same
                ' old date.
                UpdateConfig("PushStreamTimestamp", String.Empty)
                Return Nothing
            End If
        End If

        Do
            Try

                request = DirectCast(HttpWebRequest.Create(adrPing), HttpWebRequest)
                response = DirectCast(request.GetResponse(), HttpWebResponse)
                result = response.Headers.GetValues("Elneto-webcam-response").GetValue(0)
                lblStatusVal.Text = "Connected to MobileCamStreamer  Server"
                nIco.Icon = New Icon(AppPath & "webcamicons_connected_16x16.ico")
                ' The status and tray icon are set before these headers are read. A reply missing
                ' one of them therefore shows "Connected" for a moment but still goes through the
                ' retry path.
                ServerToken = response.Headers.GetValues("Elneto-webcam-token").GetValue(0)
                PingInterwal = response.Headers.GetValues("Elneto-webcam-pinginterwal").GetValue(0)
                SkipInterwal = response.Headers.GetValues("Elneto-webcam-skipinterval").GetValue(0)
                ' The skip interval is used directly as milliseconds, while the ping interval is
                ' in seconds: a ping value of 30 sets tmrPing to 30,000 ms.
                tmrCapture.Interval = SkipInterwal
                tmrPing.Interval = (PingInterwal * 1000)

                UpdateConfig("StartCamera", base64Encode(ModCap.CaptureInformation.Camera.Name))

                SendingStream = True

                ' adrPing is rebuilt with the new token, so each ping carries the token from the
                ' previous reply. The IDs are URL-encoded because the user types them.
                adrPing = "http://" & NewHost & "/webcamview/ping.do?app_id=" & WebUtility.UrlEncode(AppID) & "&web_cam_id=" & WebUtility.UrlEncode(WebCamID) & "&version=" & Version & "&token=" & ServerToken
                Return result
            Catch wex As WebException
                If attempt <= 2 Then
                    attempt += 1
                Else
                    GetServerIP()
                    If NewHost = String.Empty OrElse lookedUp Then

                        Return Nothing
                    Else
                        SetAddresses()
                        attempt = 0
                        lookedUp = True
                    End If
                End If
            Catch ex As Exception
                If attempt <= 2 Then
                    attempt += 1
                Else
                    GetServerIP()
                    If NewHost = String.Empty OrElse lookedUp Then

                        Return Nothing
                    Else
                        SetAddresses()
                        attempt = 0
                        lookedUp = True
                    End If
                End If
            Finally
                If response IsNot Nothing Then
                    response.Close()
                End If
            End Try
        Loop
    End Function


    ''' <summary>
    ''' Resolves the current host by requesting adrServerIP and reading the reply header into
    ''' NewHost. NewHost is cleared first, so callers detect failure by testing it for String.Empty.
    ''' After four failed tries, it puts the form back in its stopped state and, for a registered
    ''' camera the user did not stop, arms tmrConnect.
    ''' </summary>
    Private Sub GetServerIP()
        NewHost = String.Empty
        Dim attempt As Integer
        Do
            Try
                request = DirectCast(HttpWebRequest.Create(adrServerIP), HttpWebRequest)
                response = DirectCast(request.GetResponse(), HttpWebResponse)
                NewHost = response.Headers.GetValues("Elneto-webcam-response").GetValue(0)
                SetAddresses()
                Exit Do
            Catch wex As WebException
                If attempt <= 2 Then
                    attempt += 1
                Else
                    btnStart.Enabled = True
                    btnStop.Enabled = False
                    mnuStart.Enabled = True
                    mnuStop.Enabled = False
                    btnStart.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.StartService_on.png"))
                    cmbCams.Enabled = True
                    btnSelectCam.Enabled = True
                    btnConfiguration.Enabled = True
                    btnAccountSetup.Enabled = True
                    tmrCapture.Stop()
                    tmrPing.Stop()
                    lblStatusVal.Text = "Not Connected"
                    nIco.Icon = New Icon(AppPath & "webcamicons_disabled_16x16.ico")
                    If IsCameraRegistered("CameraName") = True Then
                        If StoppedByUser = False Then
                            ' ConnectionInterval is in minutes. A value of 5 gives 5 × 60,000 =
                            ' 300,000 ms between reconnect attempts.
                            tmrConnect.Interval = Convert.ToInt32(ConnectionInterval) * 60000
                            tmrConnect.Start()
                        End If

                    End If
                    Return
                End If
            Catch ex As Exception
                If attempt <= 2 Then
                    attempt += 1
                Else
                    btnStart.Enabled = True
                    btnStop.Enabled = False
                    mnuStart.Enabled = True
                    mnuStop.Enabled = False
                    btnStart.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.StartService_on.png"))
                    cmbCams.Enabled = True
                    btnSelectCam.Enabled = True
                    btnConfiguration.Enabled = True
                    btnAccountSetup.Enabled = True
                    tmrCapture.Stop()
                    tmrPing.Stop()
                    lblStatusVal.Text = "Not Connected"
                    nIco.Icon = New Icon(AppPath & "webcamicons_disabled_16x16.ico")
                    If IsCameraRegistered("CameraName") = True Then
                        If StoppedByUser = False Then
                            tmrConnect.Interval = Convert.ToInt32(ConnectionInterval) * 60000
                            tmrConnect.Start()
                        End If
                    End If
                    Return
                End If
            Finally
                If response IsNot Nothing Then
                    response.Close()
                End If
            End Try
        Loop
    End Sub


    ''' <summary>
    ''' Sends the changed password for the existing registration, which oldWebCamID identifies. The
    ''' URL is rebuilt from NewHost on every try, so a retry after a lookup goes to the new host.
    ''' The encoded password is URL-encoded before it is put into the query.
    ''' </summary>
    Private Sub EditWebCam()
        Dim attempt As Integer
        Dim lookedUp As Boolean
        Do
            Try
                adrEdit = "http://" & NewHost & "/webcamview/update.do?app_id=" & WebUtility.UrlEncode(AppID) & "&web_cam_id=" & WebUtility.UrlEncode(WebCamID) & "&pwd=" & WebUtility.UrlEncode(base64Encode(Password)) & "&version=" & Version & "&old_web_cam_id=" & WebUtility.UrlEncode(oldWebCamID)
                request = DirectCast(WebRequest.Create(adrEdit), HttpWebRequest)
                response = DirectCast(request.GetResponse(), HttpWebResponse)
                result = response.Headers.GetValues("Elneto-webcam-response").GetValue(0)
                If result = "Ok" Then
                    pboxAssign.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.selectBox.png"))
                    ISRegister = True
                    ' On success, EditConfig writes the new password into Data.xml. Any other
                    ' answer is shown to the user as received, and ISRegister is cleared.
                    EditConfig()

                    MessageBox.Show(GetMessages("MSGModifyWebCam"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

                Else
                    MessageBox.Show(result, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ISRegister = False
                End If
                Exit Do

            Catch wex As WebException
                If attempt <= 2 Then
                    attempt += 1
                Else
                    GetServerIP()
                    If NewHost = String.Empty OrElse lookedUp Then

                        Return
                    Else
                        SetAddresses()
                        attempt = 0
                        lookedUp = True
                    End If
                End If
            Catch ex As Exception
                If attempt <= 2 Then
                    attempt += 1
                Else
                    GetServerIP()
                    If NewHost = String.Empty OrElse lookedUp Then

                        Return
                    Else
                        SetAddresses()
                        attempt = 0
                        lookedUp = True
                    End If
                End If
            Finally
                If response IsNot Nothing Then
                    response.Close()
                End If
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Registers through adrRegister, which SetAddresses prepares; the lookup path calls
    ''' SetAddresses again before the retries. On "Ok", the four registration values are appended to
    ''' Data.xml, each under the next free numeric suffix.
    ''' </summary>
    Private Sub RegisterWebCam()
        Dim attempt As Integer
        Dim lookedUp As Boolean
        Do
            Try
                request = DirectCast(WebRequest.Create(adrRegister), HttpWebRequest)
                response = DirectCast(request.GetResponse(), HttpWebResponse)
                result = response.Headers.GetValues("Elneto-webcam-response").GetValue(0)
                If result = "Ok" Then
                    pboxAssign.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.selectBox.png"))
                    ISRegister = True

                    ' Each AddKeyInConfig call chooses its own suffix. On an empty store all four
                    ' keys land in slot 1, the only slot IsCameraRegistered reads.
                    AddKeyInConfig("CameraName", base64Encode(ModCap.CaptureInformation.Camera.Name))
                    AddKeyInConfig("WebCamID", base64Encode(WebCamID))
                    AddKeyInConfig("Password", base64Encode(Password))
                    AddKeyInConfig("AppID", base64Encode(AppID))
                    MessageBox.Show(GetMessages("MSGRegistered"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(result, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Exit Do

            Catch wex As WebException
                If attempt <= 2 Then
                    attempt += 1
                Else
                    GetServerIP()
                    If NewHost = String.Empty OrElse lookedUp Then

                        Return
                    Else
                        SetAddresses()
                        attempt = 0
                        lookedUp = True
                    End If
                End If
            Catch ex As Exception
                If attempt <= 2 Then
                    attempt += 1
                Else
                    GetServerIP()
                    If NewHost = String.Empty OrElse lookedUp Then

                        Return
                    Else
                        SetAddresses()
                        attempt = 0
                        lookedUp = True
                    End If
                End If
            Finally
                If response IsNot Nothing Then
                    response.Close()
                End If
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Examines suffix 1 only. If strKey &amp; "1" exists, it decodes the slot-1 ID, password and
    ''' app ID into the shared fields. It also sets oldWebCamID to the stored ID, so an update can
    ''' name the registration it replaces. Any exception is treated as unregistered.
    ''' </summary>
    Private Function IsCameraRegistered(ByVal strKey As String) As Boolean
        Dim icount As Integer = 1
        Try

            If KeyExists(strKey & icount) = True Then
                oldWebCamID = base64Decode(GetKeyValue("WebCamID" & icount))
                WebCamID = base64Decode(GetKeyValue("WebCamID" & icount))
                Password = base64Decode(GetKeyValue("Password" & icount))
                AppID = base64Decode(GetKeyValue("AppID" & icount))
                Return True
            Else
                Return False
            End If

        Catch ex As Exception

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies the culture captured at load to the UI thread.
    ''' </summary>
    Private Sub SetLanguage()
        Dim current As CultureInfo = ci
        System.Threading.Thread.CurrentThread.CurrentUICulture = current

    End Sub

    ''' <summary>
    ''' Only a close by the user hides the tray icon and disposes the form. Other close reasons fall
    ''' through to the default handling.
    ''' </summary>
    Private Sub frmDetection_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try

            If e.CloseReason = CloseReason.UserClosing Then
                nIco.Visible = False
                Me.Dispose()
                Me.Close()
            End If
        Catch ex As Exception
            nIco.Visible = False
            Me.Dispose()
            Me.Close()
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+1, on either the main row or the keypad, shows the version. It works whichever control
    ''' has focus, because Load sets KeyPreview.
    ''' </summary>
    Private Sub frmDetection_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Control AndAlso (e.KeyCode = Keys.D1 Or e.KeyCode = Keys.NumPad1) Then
            MessageBox.Show("Version- " & Me.ProductVersion, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' The startup sequence. Culture and Data.xml are set up first because everything after reads
    ''' them. On the first run, the .config flag is cleared and the form closes at once. Otherwise
    ''' the controls are localized, the checkbox states restored and the Startup shortcut refreshed,
    ''' and StartPing decides between resuming the stored camera and showing the device scan.
    ''' </summary>
    Private Sub frmDetection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.KeyPreview = True

        getCurrentculture()
        Thread.CurrentThread.CurrentUICulture = ci
        resources = New System.ComponentModel.ComponentResourceManager(GetType(frmDetection))
        LoadFromXML()
        Try

            ' Writing the flag back to the .config means later launches skip this path.
            If System.Configuration.ConfigurationSettings.AppSettings("FirstRun") = "True" Then
                UpdateLaunchKeyInConfig("FirstRun", "False")
                nIco.Visible = False

                Me.Dispose()
                Me.Close()
                Exit Sub
            End If
        Catch ex As Exception
            ' If reading the flag fails, the flag is still cleared and startup continues.
            UpdateLaunchKeyInConfig("FirstRun", "False")
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        ' Controls are localized by naming convention: the resource keys are the control's name
        ' plus ".Text" and ".Image". Only the form and three of the group boxes are walked, and
        ' controls nested deeper keep their designed values.
        For Each ctl As Control In Me.Controls

            ctl.Text = resources.GetString(ctl.Name + ".Text")
            ctl.BackgroundImage = CType(resources.GetObject(ctl.Name + ".Image"), System.Drawing.Image)

        Next ctl
        For Each ctl As Control In gboxConfiguration.Controls

            ctl.Text = resources.GetString(ctl.Name + ".Text")
            ctl.BackgroundImage = CType(resources.GetObject(ctl.Name + ".Image"), System.Drawing.Image)

        Next ctl

        For Each ctl As Control In gboxHome.Controls

            ctl.Text = resources.GetString(ctl.Name + ".Text")
            ctl.BackgroundImage = CType(resources.GetObject(ctl.Name + ".Image"), System.Drawing.Image)

        Next ctl
        For Each ctl As Control In gboxSetup.Controls

            ctl.Text = resources.GetString(ctl.Name + ".Text")
            ctl.BackgroundImage = CType(resources.GetObject(ctl.Name + ".Image"), System.Drawing.Image)

        Next ctl
        CheckPlaySound()
        ' StartOnLaunch is read from the .config on every start. When it is set, the shortcut is
        ' copied again so the Startup copy matches the installed one.
        If ConfigurationSettings.AppSettings("StartOnLaunch") = "True" Then
            StartOnLaunch = True
        Else
            StartOnLaunch = False
        End If

        If StartOnLaunch Then
            If System.IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Programs) & "\elneTo, Inc\MobileCamStreamer™.appref-ms") Then
                If File.Exists(System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.Startup), "MobileCamStreamer™.appref-ms")) Then
                    File.Delete(System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.Startup), "MobileCamStreamer™.appref-ms"))
                End If
                File.Copy(Environment.GetFolderPath(Environment.SpecialFolder.Programs) & "\elneTo, Inc\MobileCamStreamer™.appref-ms", System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.Startup), "MobileCamStreamer™.appref-ms"))
            End If
        End If

        ' The checkbox reflects the Startup folder's actual state, whatever the .config says.
        If System.IO.File.Exists(System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.Startup), "MobileCamStreamer™.appref-ms")) Then
            pboxChkLaunch.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.selectBox.png"))
            IsAutomaticLaunch = True
        End If

        ' StartPing in Data.xml becomes True after a successful registration and False after
        ' unregistering.
        If GetPingStatus() Then
            StartCameraOnLaunch()
        Else
            btnHome.PerformClick()
            btnStart.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.StartService_on.png"))
            btnStop.Enabled = False
            ' Without a stored registration, the tray menu offers neither Start nor Stop.
            mnuStart.Enabled = False
            mnuStop.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Handler for FrameCaptureComplete. It encodes the frame as JPEG, puts a multipart part header
    ''' in front, and appends both to byTotalPhotoContents. Once ConfigImageCount frames have built
    ''' up, it sends the batch through SendMJPEG. ImageCount rises before the Try, so a frame that
    ''' fails to encode still counts toward the batch.
    ''' </summary>
    Public Sub RefreshImage(ByVal Frame As PictureBox)

        ImageCount = ImageCount + 1

        Dim strJoin As String
        Dim intPhotoLength As Int64
        Dim bufferPlusBoundry As Byte()
        Dim bytPhotoContents As Byte()
        Dim bPhotoHeader As Byte()
        Dim bBoundary As Byte()

        Dim objMemStream As New MemoryStream()
        Dim utfEnconding As New UTF8Encoding()

        Dim sbPhotoHeader As New StringBuilder
        Try
            Frame.Image.Save(objMemStream, Imaging.ImageFormat.Jpeg)

            ' ReDim takes the upper bound, so Length - 1 allocates exactly Length bytes.
            ReDim bytPhotoContents(CInt(objMemStream.Length()) - 1)

            ' Saving leaves the stream position at the end, so it must be rewound or Read would
            ' return nothing.
            objMemStream.Seek(0, SeekOrigin.Begin)

            objMemStream.Read(bytPhotoContents, 0, CInt(objMemStream.Length))

            ' Only the first part of a batch starts directly with the boundary; each later part
            ' gets a leading CRLF that ends the previous JPEG's bytes. For example, a 10,000-byte
            ' JPEG sent as the first part gets a 65-byte header made of the boundary line, the
            ' Content-Type line, "Content-Length: 10000" and a blank line, adding 10,065 bytes.
            ' The same JPEG as a later part adds 10,067 bytes.
            If ImageCount = 1 Then
                sbPhotoHeader.Append("--myboundary" & vbCrLf)
            Else
                sbPhotoHeader.Append(vbCrLf & "--myboundary" & vbCrLf)
            End If
            sbPhotoHeader.Append("Content-Type: image/jpeg" & vbCrLf)
            sbPhotoHeader.Append("Content-Length: " + bytPhotoContents.Length.ToString() & vbCrLf & vbCrLf)

            bPhotoHeader = utfEnconding.GetBytes(sbPhotoHeader.ToString())

            If byTotalPhotoContents Is Nothing Then
                ReDim byTotalPhotoContents(bytPhotoContents.Length + bPhotoHeader.Length - 1)

                System.Buffer.BlockCopy(bPhotoHeader, 0, byTotalPhotoContents, 0, bPhotoHeader.Length)
                System.Buffer.BlockCopy(bytPhotoContents, 0, byTotalPhotoContents, bPhotoHeader.Length, bytPhotoContents.Length)
            Else
                ' The old length is saved before ReDim Preserve, so the new part is copied after
                ' the existing bytes. For example, with 10,065 bytes already present, a 67-byte
                ' header lands at offset 10,065 and a 10,000-byte JPEG at 10,132, for 20,132 bytes
                ' in total.
                intPhotoLength = byTotalPhotoContents.Length

                ReDim Preserve byTotalPhotoContents(byTotalPhotoContents.Length + bytPhotoContents.Length + bPhotoHeader.Length - 1)

                System.Buffer.BlockCopy(bPhotoHeader, 0, byTotalPhotoContents, intPhotoLength, bPhotoHeader.Length)
                System.Buffer.BlockCopy(bytPhotoContents, 0, byTotalPhotoContents, intPhotoLength + bPhotoHeader.Length, bytPhotoContents.Length)
            End If

            If ImageCount >= ConfigImageCount Then
                SendMJPEG(byTotalPhotoContents)
                ' An empty NewHost after the send means both the upload and the lookup failed. The
                ' batch and the count are then kept, so the next frame appends to the buffer and
                ' tries again with the larger body.
                If NewHost = String.Empty Then
                    Exit Sub
                Else
                    ImageCount = 0
                    byTotalPhotoContents = Nothing
                    lblStatusVal.Text = "Connected and Streaming"
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Moves the stream from connecting to capturing. An "Ok" stops pinging and starts tmrCapture.
    ''' Nothing, meaning the limit was reached or no server answered, stops pinging. Any other
    ''' answer leaves the timer running to ask again.
    ''' </summary>
    Private Sub tmrPing_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPing.Tick

        Try

            Dim result As String = Ping()
            If result = "Ok" Then
                tmrPing.Stop()
                If IsPlaySound = True Then
                    PlaySoundFile()
                End If
                tmrCapture.Start()
            Else
                ' VB string equality treats Nothing and "" as equal, so an empty header value also
                ' stops pinging.
                If result = Nothing Then
                    tmrPing.Stop()
                End If
            End If

        Catch wex As WebException
            MessageBox.Show(wex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub PlaySoundFile()
        ' AppPath is joined directly to the file name, so it must end with a path separator; the
        ' tray icon paths work the same way.
        My.Computer.Audio.Play(AppPath & "bleem.wav")

    End Sub

    ''' <summary>
    ''' Each tick requests one frame. The captured image arrives at RefreshImage through
    ''' FrameCaptureComplete, so that handler must already be attached. The interval is the server's
    ''' skip interval, set in Ping.
    ''' </summary>
    Private Sub tmrCapture_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrCapture.Tick
        Try

            If ModCap.CaptureInformation.CaptureInfo IsNot Nothing Then
                ModCap.CaptureInformation.CaptureInfo.CaptureFrame()
                ModCap.CaptureInformation.CounterFrames += 1
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs the progress splash. The images change at ticks 1, 5, 10 and 20, and tick 22 scans for
    ''' devices and opens the Configuration tab. pbCount is reset only when no camera was found, so
    ''' only that path lets the sequence start again from the first image.
    ''' </summary>
    Private Sub tmrProgress_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrProgress.Tick
        Try
            pbCount = pbCount + 1

            If pbCount = 1 Then
                pboxProgress.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.ProgressWindow1.PNG"))

            End If
            If pbCount = 5 Then
                pboxProgress.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.ProgressWindow2.PNG"))

            End If
            If pbCount = 10 Then
                pboxProgress.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.ProgressWindow3.PNG"))

            End If
            If pbCount = 20 Then
                pboxProgress.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.ProgressWindow4.PNG"))
            End If

            If pbCount = 22 Then
                AddWebCams()
                tmrProgress.Stop()
                btnConfiguration.PerformClick()
                ' The Configuration tab is opened even when no cameras exist. The navigation is
                ' then disabled, leaving the user on that tab with the warning.
                If WebCamCount = 0 Then
                    btnHome.Enabled = False
                    btnAccountSetup.Enabled = False
                    btnConfiguration.Enabled = False
                    btnSelectCam.Enabled = False
                    mnuStart.Enabled = False
                    mnuStop.Enabled = False
                    MessageBox.Show(GetMessages("MSGNoWebCamDetected"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    pbCount = 0
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Confirms the selected device. If it is unregistered, the user is sent to the account tab to
    ''' register. If it is registered, the host is resolved, the frame handler attached and Start
    ''' made available, but streaming is not started.
    ''' </summary>
    Private Sub btnSelectCam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectCam.Click
        If cmbCams.SelectedIndex = -1 Then
            MessageBox.Show(GetMessages("MSGSelectCamera"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If


        If IsCameraRegistered("CameraName") = False Then
            btnUnregistered.Enabled = False
            EditMode = False
            txtCameraID.ReadOnly = False
            txtAppID.ReadOnly = False

        Else
            EditMode = True
            btnUnregistered.Enabled = True
            txtCameraID.Text = WebCamID
            txtAppID.Text = AppID
            txtCameraID.ReadOnly = True
            txtAppID.ReadOnly = True
            pboxAssign.Visible = False
            lblAssign.Visible = False
        End If
        If EditMode = False Then


            btnAccountSetup.PerformClick()


        Else
            SetAddresses()
            GetServerIP()
            ' The labels are filled before the lookup result is checked, so the camera's identity
            ' shows even when the server can't be reached.
            lblWebCamIDVal.Text = WebCamID
            lblWebCamNameVal.Text = ModCap.CaptureInformation.Camera.Name.ToString
            lblStatusVal.Text = "Not Connected"
            If NewHost = String.Empty Then
                Exit Sub
            End If

            RemoveHandler ModCap.CaptureInformation.CaptureInfo.FrameCaptureComplete, AddressOf RefreshImage
            AddHandler ModCap.CaptureInformation.CaptureInfo.FrameCaptureComplete, AddressOf RefreshImage


            btnHome.PerformClick()
            btnStart.Enabled = True
            btnStop.Enabled = False

            btnStart.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.StartService_on.png"))
            UpdateConfig("StartCamera", base64Encode(ModCap.CaptureInformation.Camera.Name))
        End If

    End Sub

    ''' <summary>
    ''' Finds the lowest unused numeric suffix, counting up from 1. For example, with CameraName1
    ''' and CameraName2 present, strKey "CameraName" is written as CameraName3. The new node is a
    ''' clone of appSettings' first child with its key and value replaced, so Data.xml needs at
    ''' least one child with both attributes to serve as the template.
    ''' </summary>
    Private Sub AddKeyInConfig(ByVal strKey As String, ByVal strValue As String)
        Dim xmlNode As XmlNode = xmlDocData.SelectSingleNode("appSettings")
        Dim icount As Integer = 1
        Dim UnusedKey As Boolean

        Try
            While UnusedKey = False
                If KeyExists(strKey & icount) = True Then
                    icount = icount + 1
                Else
                    UnusedKey = True
                    KeyIndex = icount
                End If
            End While

            Dim node As XmlNode = xmlNode.FirstChild.Clone()
            node.Attributes("key").Value = strKey & icount
            node.Attributes("value").Value = strValue
            xmlNode.AppendChild(node)
            xmlDocData.Save(XmlPath)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Clears slot 1 only. Each DeleteFromConfig call saves Data.xml, and CameraName1 is removed
    ''' last, so the slot still reads as registered until the final delete succeeds. The form then
    ''' returns to the unregistered state, StartPing is cleared and the stored camera is forgotten.
    ''' </summary>
    Private Sub RemoveKeyFromConfig()
        Dim xmlNode As XmlNode = xmlDocData.SelectSingleNode("appSettings")

        Dim icount As Integer = 1

        Try
            Dim node As XmlNode = xmlNode.FirstChild.Clone()
            If KeyExists("CameraName" & icount) = True Then
                DeleteFromConfig("WebCamID" & icount)
                DeleteFromConfig("Password" & icount)
                DeleteFromConfig("AppID" & icount)
                DeleteFromConfig("CameraName" & icount)
                ClearControl()
                txtCameraID.ReadOnly = False
                txtAppID.ReadOnly = False
                btnStart.Enabled = False
                btnStop.Enabled = False
                mnuStart.Enabled = False
                mnuStop.Enabled = False
                cmbCams.Enabled = True
                btnSelectCam.Enabled = True
                EditMode = False
                ISRegister = False
                UpdateConfig("StartPing", False)
                UpdateConfig("StartCamera", String.Empty)


            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the new password into Password&lt;n&gt; for every n from 0 to the number of
    ''' appSettings children minus 1 where CameraName&lt;n&gt; exists; with 12 children, suffixes 0
    ''' to 11 are checked. The loop bound is evaluated once at entry, and UpdateConfig adds no
    ''' children, so the range stays fixed.
    ''' </summary>
    Private Sub EditConfig()

        Dim xmlNode As XmlNode = xmlDocData.SelectSingleNode("appSettings")
        Dim iCount As Integer = 1
        Try
            For iCount = 0 To xmlNode.ChildNodes.Count - 1
                If KeyExists("CameraName" & iCount) = True Then


                    UpdateConfig("Password" & iCount, base64Encode(txtPassword.Text))

                End If
            Next iCount

        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Read-only ID fields pass focus on to the next editable control, so tabbing into them can't
    ''' change a registered camera's ID or app ID.
    ''' </summary>
    Private Sub txtCameraID_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCameraID.GotFocus, txtAppID.GotFocus
        Dim txt As TextBox
        txt = CType(sender, TextBox)
        If txt.ReadOnly = True Then
            If txt.Name = "txtCameraID" Then
                txtPassword.Focus()
            End If
            If txt.Name = "txtAppID" Then
                btnSubmit.Focus()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Filters by character code. Codes below 48, from 58 to 64, from 91 to 96 and from 123 to 126
    ''' are rejected, such as '-' (45) and '_' (95). Digits, letters and codes of 127 and above
    ''' pass. Backspace and Space are then allowed again by comparing against the Keys values 8 and
    ''' 32.
    ''' </summary>
    Private Sub txtCameraID_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCameraID.KeyPress
        If Asc(e.KeyChar) < 48 Or (Asc(e.KeyChar) >= 58 And Asc(e.KeyChar) < 65) Or (Asc(e.KeyChar) >= 91 And Asc(e.KeyChar) < 97) Or (Asc(e.KeyChar) >= 123 And Asc(e.KeyChar) < 127) Then

            e.Handled = True
        End If
        If Asc(e.KeyChar) = Keys.Back Then
            e.Handled = False
        End If
        If Asc(e.KeyChar) = Keys.Space Then
            e.Handled = False
        End If
    End Sub

    Private Sub txtCameraID_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCameraID.LostFocus

    End Sub

    ''' <summary>
    ''' A duplicate check against slot 1 only. It compares the stored value with txtCameraID encoded
    ''' the same way, so no decode is needed. strKey is the key prefix, and any error counts as no
    ''' duplicate.
    ''' </summary>
    Private Function ISCameraExist(ByVal strKey As String) As Boolean
        Dim icount As Integer = 1
        Try
            If KeyExists(strKey & icount) = True Then
                If GetKeyValue(strKey & icount) = base64Encode(txtCameraID.Text) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception

            Return False
        End Try
    End Function


    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Try
            ' A stop request goes out only while SendingStream is set. An idle form closes without
            ' contacting the server.
            If SendingStream = True Then
                StopStreming()
            End If


            Me.Close()
            Me.Dispose()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads StartPing from Data.xml. When the key is absent, the loop ends without a Return, which
    ''' gives the Boolean default, False.
    ''' </summary>
    Private Function GetPingStatus() As Boolean
        Dim xmlNode As XmlNode = xmlDocData.SelectSingleNode("appSettings")
        Dim node As XmlNode = xmlNode.FirstChild.Clone()
        For Each node In xmlNode
            If node.Attributes("key").Value = "StartPing" Then
                If node.Attributes("value").Value = "True" Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns the stored upload date as text. When the key is absent, the function falls through
    ''' and returns Nothing, which Ping's &lt;&gt; String.Empty test treats as empty.
    ''' </summary>
    Private Function GetPushStreamTimeStamp() As String
        Dim xmlNode As XmlNode = xmlDocData.SelectSingleNode("appSettings")
        Dim node As XmlNode = xmlNode.FirstChild.Clone()
        For Each node In xmlNode
            If node.Attributes("key").Value = "PushStreamTimestamp" Then
                Return node.Attributes("value").Value

            End If
        Next
    End Function

    ''' <summary>
    ''' Restores the sound checkbox from PlaySound. It only ever turns the flag on, relying on
    ''' IsPlaySound starting out False.
    ''' </summary>
    Private Function CheckPlaySound() As Boolean
        Dim xmlNode As XmlNode = xmlDocData.SelectSingleNode("appSettings")
        Dim node As XmlNode = xmlNode.FirstChild.Clone()
        For Each node In xmlNode
            If node.Attributes("key").Value = "PlaySound" Then
                If node.Attributes("value").Value = "True" Then
                    pboxPlaySound.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.selectBox.png"))
                    IsPlaySound = True
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Restores a registered camera at startup. AddWebCams selects the first device, and the stored
    ''' StartCamera name then selects the saved device again if it is still attached. Each change
    ''' reopens capture through cmbCams_SelectedIndexChanged. After a host lookup the Home tab is
    ''' shown, and Start is pressed only if the lookup succeeded.
    ''' </summary>
    Private Sub StartCameraOnLaunch()
        Try
            Dim StoredCameraName As String = base64Decode(GetKeyValue("StartCamera"))

            AddWebCams()
            If WebCamCount = 0 Then
                btnHome.PerformClick()
                Exit Sub
            End If
            If IsCameraRegistered("CameraName") = False Then
                btnStart.Enabled = True
                btnStop.Enabled = False
                btnStart.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.StartService_on.png"))
                btnHome.PerformClick()

                Exit Sub

            Else
                ' Items holds device names as strings, so Contains and SelectedItem match on the
                ' exact name. If the saved device is gone, the first device stays selected.
                If cmbCams.Items.Contains(StoredCameraName) Then
                    cmbCams.SelectedItem = StoredCameraName

                End If
                ' Changing the selection has already run IsCameraRegistered again, which refilled
                ' the WebCamID and AppID values used below.
                btnUnregistered.Enabled = True
                EditMode = True
                SetAddresses()

                GetServerIP()

                lblWebCamIDVal.Text = WebCamID
                lblWebCamNameVal.Text = ModCap.CaptureInformation.Camera.Name.ToString
                lblStatusVal.Text = "Not Connected"
                txtCameraID.Text = WebCamID
                txtAppID.Text = AppID
                txtCameraID.ReadOnly = True
                txtAppID.ReadOnly = True
                pboxAssign.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.selectBox.png"))
                pboxAssign.Visible = False
                lblAssign.Visible = False
            End If

            btnHome.PerformClick()
            btnStart.Image = New Drawing.Bitmap(GetEmbeddedResourceStream("mobilecamstreamer.StartService_on.png"))
            btnStop.Enabled = False
            mnuStart.Enabled = True
            mnuStop.Enabled = False
            ' Captured frames are handed on even when the server is down now, so that the
            ' reconnect timer's start streams them.
            AddHandler ModCap.CaptureInformation.CaptureInfo.FrameCaptureComplete, AddressOf RefreshImage
            If NewHost = String.Empty Then
                Exit Sub
            End If

            btnStart.PerformClick()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Unregisters the slot-1 camera. The host is resolved first only when none is known, and
    ''' UnRegister runs whether or not that lookup worked, falling back on its own retries.
    ''' </summary>
    Private Sub btnUnregistered_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnregistered.Click
        Try
            If NewHost = String.Empty Then
                SetAddresses()
                GetServerIP()

            End If
            UnRegister()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    ''' <summary>
    ''' Restores and focuses the window from the tray icon or from its Open menu item.
    ''' </summary>
    Private Sub nIco_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles nIco.DoubleClick, mnuOpen.Click
        Me.Visible = True
        Me.WindowState = FormWindowState.Normal
        Me.Show()
        Activate()
        Me.BringToFront()
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Shows the form on the Help tab.
    ''' </summary>
    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        Me.Visible = True
        btnHelp.PerformClick()
    End Sub
    ''' <summary>
    ''' Reapplies the captured culture and builds a fresh resource manager on every call, then
    ''' returns the string for strMsg. A missing key yields Nothing.
    ''' </summary>
    Private Function GetMessages(ByVal strMsg As String) As String
        Thread.CurrentThread.CurrentUICulture = ci
        resources = New System.ComponentModel.ComponentResourceManager(GetType(frmDetection))
        Return resources.GetString(strMsg)
    End Function

    ''' <summary>
    ''' Maps each link label to a resource key that holds its target, so the addresses are localized
    ''' along with the rest of the text.
    ''' </summary>
    Private Sub linklblHelpText1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linklblHelpText1.LinkClicked, linklblHelpText2.LinkClicked, linklblHelpText3.LinkClicked, linklblHelpText4.LinkClicked, linklblAboutText1.LinkClicked
        Dim lnklbl As LinkLabel
        lnklbl = CType(sender, LinkLabel)
        If lnklbl.Name = "linklblHelpText1" Then
            OpenLink(GetMessages("HelpLink1"))
        ElseIf lnklbl.Name = "linklblHelpText2" Then
            OpenLink(GetMessages("HelpLink2"))
        ElseIf lnklbl.Name = "linklblHelpText3" Then
            OpenLink(GetMessages("HelpLink3"))
        ElseIf lnklbl.Name = "linklblHelpText4" Then
            OpenLink(GetMessages("HelpLink4"))
        ElseIf lnklbl.Name = "linklblAboutText1" Then
            OpenLink(GetMessages("AboutLink1"))
        End If

    End Sub

    ' Mono can't shell-execute an address on Linux: xdg-open opens it in the system's browser there.
    Private Sub OpenLink(ByVal address As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start("xdg-open", address)
        Else
            Process.Start(address)
        End If
    End Sub

    ''' <summary>
    ''' For new registrations only, this rejects an ID that equals the stored one before the form
    ''' can be submitted.
    ''' </summary>
    Private Sub txtCameraID_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtCameraID.Validating
        If EditMode = True Then
            Exit Sub
        End If

        If ISCameraExist("WebCamID") = True Then
            MessageBox.Show(GetMessages("MSGWebCamIDExistingInProperties"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtCameraID.Text = String.Empty
            txtCameraID.Focus()
        End If
    End Sub


    ''' <summary>
    ''' StoppedByUser is cleared before Start, so a later lookup failure can arm the reconnect timer
    ''' again. Home is shown first so the preview is in place.
    ''' </summary>
    Private Sub mnuStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStart.Click
        StoppedByUser = False
        btnHome.PerformClick()
        btnStart.PerformClick()

    End Sub

    Private Sub mnuStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStop.Click
        StoppedByUser = True
        btnHome.PerformClick()
        btnStop.PerformClick()

    End Sub

    ''' <summary>
    ''' Makes one lookup per tick, with no retries. On success it updates the host, restarts
    ''' streaming and stops the timer. Any failure is swallowed, and the timer stays armed for the
    ''' next interval.
    ''' </summary>
    Private Sub tmrConnect_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrConnect.Tick
        Try


            request = DirectCast(HttpWebRequest.Create(adrServerIP), HttpWebRequest)
            response = DirectCast(request.GetResponse(), HttpWebResponse)
            NewHost = response.Headers.GetValues("Elneto-webcam-response").GetValue(0)
            SetAddresses()
            btnHome.PerformClick()
            btnStart.PerformClick()
            tmrConnect.Stop()
        Catch ex As Exception

        Finally
            If response IsNot Nothing Then
                response.Close()
            End If
        End Try
    End Sub

End Class
