''' <summary>
''' Keeps the shared capture state (capture object, camera filter, counters, video path) in one
''' module-level structure and applies the frame size from application settings. ConfParamCam stops
''' capture, sets the size, increments Counter, then restarts the preview, restoring the preview
''' before rethrowing if any step fails.
''' </summary>
Module ModCap
    Structure Active
        Dim CaptureInfo As DirectX.Capture.Capture
        Dim Camera As DirectX.Capture.Filter

        Dim Counter As Integer
        Dim CounterFrames As Integer

        Dim PathVideo As String



    End Structure

    Public CaptureInformation As Active
    Public Dispositivos As New DirectX.Capture.Filters

    Public Sub ConfParamCam()
        Try
            CaptureInformation.CaptureInfo.Stop()

            ' A missing or non-numeric ResolutionWidth or ResolutionHeight setting makes CType
            ' throw here.
            Dim newsize As New System.Drawing.Size(CType(System.Configuration.ConfigurationSettings.AppSettings("ResolutionWidth"), Integer), CType(System.Configuration.ConfigurationSettings.AppSettings("ResolutionHeight"), Integer))

            CaptureInformation.CaptureInfo.FrameSize = newsize


            CaptureInformation.Counter = CaptureInformation.Counter + 1


            CaptureInformation.CaptureInfo.RenderPreview()

        Catch ex As Exception
            CaptureInformation.CaptureInfo.RenderPreview()
            Throw
        End Try
    End Sub




End Module
