' Sends an SMS by filling a URL template with the phone number and message, then making an HTTP
' GET through Chilkat. Any response containing "Success" counts as sent.
Imports Chilkat
Imports System.Windows.Forms
Public Class SendSMS
    Public Property Recipient As String
    Property SMSContentType As SMSType
    Public Enum SMSType
        text
        unicode
    End Enum
    Private Const APIKey = "YOUR_API_KEY"
    Public Property MSGBody As String
    Public Property SenderID As String
    Public Function StartSending(smsconnectionstring As String, phone As String, message As String) As String
        Dim stb As New StringBuilder
        stb.Append(message)
        ' Only the message is URL-encoded as UTF-8. The phone number is inserted as given, so it
        ' must already be URL-safe.
        stb.Encode("url", "utf-8")
        smsconnectionstring = smsconnectionstring.Replace("{message}", stb.GetAsString)
        smsconnectionstring = smsconnectionstring.Replace("{phone}", phone)
        Dim httpObj As New Chilkat.Http()
        Dim success As Boolean
        success = httpObj.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
        Dim result As String
        result = httpObj.QuickGetStr(smsconnectionstring)
        ' A null result means the request failed outright. A reply without the substring "Success"
        ' is also treated as failure: the error is shown and the filled URL is copied to the
        ' clipboard.
        If result IsNot Nothing Then
            If result.Contains("Success") Then
                Return "Success"
            End If
        End If
        MsgBox(httpObj.LastErrorText)
        Clipboard.SetText(smsconnectionstring)
        Return "Error occured. Error: " & result
    End Function

End Class
