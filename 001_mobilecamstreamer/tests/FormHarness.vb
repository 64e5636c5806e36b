Imports System.Reflection
Imports System.Xml

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs the real form as the program does, from a folder of the test's own holding Data.xml, with
' the DirectX.Capture stand-in's "Test Camera". Message boxes are closed as they open and their
' texts kept, so no test waits on one.
Public Class FormHarness
    Implements IDisposable

    Public ReadOnly Form As frmDetection
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "mcs-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly closer As New Timer With {.Interval = 50}

    Shared Sub New()
        ' Before anything touches ModCap, whose camera list is read once.
        Environment.SetEnvironmentVariable("DIRECTX_CAPTURE_DEVICES", "Test Camera")
    End Sub

    Public Sub New(Optional ByVal dataXml As String = Nothing)
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Path.Combine(Folder, "Data.xml"), If(dataXml, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data.xml"))))
        Directory.SetCurrentDirectory(Folder)
        ' The program's module state starts afresh, as in a new run.
        NewHost = String.Empty
        ServerToken = String.Empty
        oldWebCamID = String.Empty
        ModCap.CaptureInformation = New ModCap.Active()
        ' A program's base folder ends with a separator; the test domain's does not.
        AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/"
        AddHandler closer.Tick, AddressOf CloseMessageBoxes
        closer.Start()
        Form = New frmDetection()
        Form.Show()
    End Sub

    Private Sub CloseMessageBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot Form).ToList()
            Messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
            box.Close()
        Next
    End Sub

    Public Function Find(Of T As Control)(ByVal name As String) As T
        Return CType(Form.Controls.Find(name, True)(0), T)
    End Function

    ' Pumps the form's messages until the condition holds or the time is up.
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 10) As Boolean
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > deadline Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    ' Changes one of the settings that the program reads from its config (Mono keeps them in its
    ' client configuration system).
    Public Shared Sub SetAppSetting(ByVal key As String, ByVal value As String)
        Dim system = GetType(Configuration.ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim config = CType(system.GetType().GetField("cfg", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(system), Configuration.Configuration)
        config.AppSettings.Settings(key).Value = value
    End Sub

    Public Function Message(ByVal name As String) As String
        Return New ComponentModel.ComponentResourceManager(GetType(frmDetection)).GetString(name)
    End Function

    Public Function DataValue(ByVal key As String) As String
        Dim doc As New XmlDocument()
        doc.Load(Path.Combine(Folder, "Data.xml"))
        Dim node As XmlNode = doc.SelectSingleNode("appSettings/add[@key='" & key & "']")
        Return If(node Is Nothing, Nothing, node.Attributes("value").Value)
    End Function

    ' Calls one of the form's own private methods.
    Public Function Invoke(ByVal method As String, ParamArray ByVal args As Object()) As Object
        Try
            Return GetType(frmDetection).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        closer.Stop()
        If Not Form.IsDisposed Then
            Form.Close()
            Form.Dispose()
        End If
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Directory.Delete(Folder, True)
    End Sub
End Class
