Imports System
Imports System.Text
''' <summary>
''' Holds the global connection settings and builds every server endpoint URL from them.
''' </summary>
Module modMain

    Public Host As String
    Public Port As String
    Public Version As String
    Public Resolution As String
    Public AppID As String
    Public WebCamID As String
    Public Password As String
    Public AppPath As String = AppDomain.CurrentDomain.BaseDirectory
    Public oldWebCamID As String
    ''' <summary>
    ''' Goes into the ping URL only when it is non-empty.
    ''' </summary>
    Public ServerToken As String
    ''' <summary>
    ''' Used as the whole host part, with no separate port appended, for the edit, ping, push,
    ''' unregister and stop URLs.
    ''' </summary>
    Public NewHost As String
    Public PingInterwal As String
    Public SkipInterwal As String
    Public ConfigImageCount As String
    Public DaysToPing As String
    Public ConnectionInterval As String
    Public StartOnLaunch As Boolean
    Public adrServerIP As String
    Public adrRegister As String
    Public adrEdit As String
    Public adrPing As String
    Public adrPushStream As String
    Public adrUnregister As String
    Public adrStop As String


    ''' <summary>
    ''' Overwrites these fields from the application settings each time it is called; a missing key
    ''' leaves its field as Nothing.
    ''' </summary>
    Public Sub GetConfigValues()
        Host = System.Configuration.ConfigurationSettings.AppSettings("Host")
        Port = System.Configuration.ConfigurationSettings.AppSettings("Port")
        Version = System.Configuration.ConfigurationSettings.AppSettings("Version")
        Resolution = System.Configuration.ConfigurationSettings.AppSettings("Resolution")
        ConfigImageCount = System.Configuration.ConfigurationSettings.AppSettings("ImageCount")
        DaysToPing = System.Configuration.ConfigurationSettings.AppSettings("DaysToPing")
        ConnectionInterval = System.Configuration.ConfigurationSettings.AppSettings("ConnectionInterval")
    End Sub

    Public Sub SetAddresses()
        GetConfigValues()
        adrServerIP = "http://" & Host & ":" & Port & "/webcamview/getServerIp.do?app_id=" & Net.WebUtility.UrlEncode(AppID) & "&web_cam_id=" & Net.WebUtility.UrlEncode(WebCamID) & "&version=" & Version
        ' The password is Base64-encoded and then URL-encoded, because Base64 output can contain
        ' "+", "/" and "=". For example, "ab" becomes "YWI=" and then "YWI%3D".
        adrRegister = "http://" & Host & ":" & Port & "/webcamview/register.do?app_id=" & Net.WebUtility.UrlEncode(AppID) & "&web_cam_id=" & Net.WebUtility.UrlEncode(WebCamID) & "&pwd=" & Net.WebUtility.UrlEncode(base64Encode(Password)) & "&version=" & Version
        adrEdit = "http://" & NewHost & "/webcamview/update.do?app_id=" & Net.WebUtility.UrlEncode(AppID) & "&web_cam_id=" & Net.WebUtility.UrlEncode(WebCamID) & "&pwd=" & Net.WebUtility.UrlEncode(base64Encode(Password)) & "&version=" & Version & "&old_web_cam_id=" & Net.WebUtility.UrlEncode(oldWebCamID)

        ' In VB, comparing Nothing with String.Empty gives True, so an unset token also takes the
        ' token-less branch; a token that is set is appended unencoded.
        If ServerToken = String.Empty Then
            adrPing = "http://" & NewHost & "/webcamview/ping.do?app_id=" & Net.WebUtility.UrlEncode(AppID) & "&web_cam_id=" & Net.WebUtility.UrlEncode(WebCamID) & "&version=" & Version
        Else
            adrPing = "http://" & NewHost & "/webcamview/ping.do?app_id=" & Net.WebUtility.UrlEncode(AppID) & "&web_cam_id=" & Net.WebUtility.UrlEncode(WebCamID) & "&version=" & Version & "&token=" & ServerToken
        End If

        adrPushStream = "http://" & NewHost & "/webcamview/pushStream.do?app_id=" & Net.WebUtility.UrlEncode(AppID) & "&web_cam_id=" & Net.WebUtility.UrlEncode(WebCamID) & "&version=" & Version
        adrUnregister = "http://" & NewHost & "/webcamview/delete.do?app_id=" & Net.WebUtility.UrlEncode(AppID) & "&web_cam_id=" & Net.WebUtility.UrlEncode(WebCamID) & "&version=" & Version

        adrStop = "http://" & NewHost & "/webcamview/stop.do?app_id=" & Net.WebUtility.UrlEncode(AppID) & "&web_cam_id=" & Net.WebUtility.UrlEncode(WebCamID) & "&version=" & Version
    End Sub

    ''' <summary>
    ''' Encodes the text as UTF-8 bytes and then as Base64, and rethrows any failure with the
    ''' original message added after a fixed prefix.
    ''' </summary>
    Function base64Encode(ByVal StringToEncode) As String
        Try
            Dim Buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(StringToEncode)

            Dim encodedString As String = Convert.ToBase64String(Buffer)

            Return encodedString
        Catch ex As Exception
            Throw New Exception("Error in base64Enecode" & ex.Message)
        End Try
    End Function

    Function base64Decode(ByVal data As String) As String
        Try
            Dim encoder As New System.Text.UTF8Encoding()
            Dim utf8Decode As System.Text.Decoder = encoder.GetDecoder()
            Dim todecode_byte As Byte() = Convert.FromBase64String(data)
            ' Counts the characters first so the array below is sized exactly. Empty input gives a
            ' count of 0, a bound of -1, an empty array and an empty string.
            Dim charCount As Integer = utf8Decode.GetCharCount(todecode_byte, 0, todecode_byte.Length)
            Dim decoded_char(charCount - 1) As Char
            utf8Decode.GetChars(todecode_byte, 0, todecode_byte.Length, decoded_char, 0)
            Dim result As String = New [String](decoded_char)
            Return result
        Catch ex As Exception
            ' Invalid Base64 input fails in FromBase64String and is rethrown here, with its
            ' message added after a fixed prefix.
            Throw New Exception("Error in base64Decode" & ex.Message)
        End Try
    End Function


End Module
