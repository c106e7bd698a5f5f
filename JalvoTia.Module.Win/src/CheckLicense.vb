Imports System.Data.SqlClient

''' <summary>
''' The licence checks. A licence key is bound to one machine's key in the licence database;
''' Register stores the full-version flag encrypted in the settings once the key is accepted.
''' </summary>
Public Class CheckLicense
    Private Const LicenseDb As String = "Data Source=license-db.example;Initial Catalog=YOUR_DATABASE;User Id=YOUR_DB_USER;Password=YOUR_DB_PASSWORD"

    ''' <summary>
    ''' True once checklicensevalidity has reached the licence database.
    ''' </summary>
    Public Shared httpsuccess As Boolean

    ''' <summary>
    ''' Whether this installation runs the full version.
    ''' </summary>
    Public Shared Function Checklicense() As Boolean
        Return EncryptionClass.Decrypt(My.Settings.FullVersion, "YOUR_SETTINGS_ENCRYPTION_KEY") = "True"
    End Function

    ''' <summary>
    ''' Looks the key up online: valid only when it is bound to this machine's key.
    ''' </summary>
    Public Shared Function checklicensevalidity(ByVal licensekey As String, ByVal uniquekey As String) As Boolean
        httpsuccess = False
        Try
            Using connection As New SqlConnection(LicenseDb)
                connection.Open()
                httpsuccess = True
                Dim command As New SqlCommand("SELECT processkey FROM businessmanagementlicense WHERE amalgatekey=@amalgatekey", connection)
                command.Parameters.AddWithValue("@amalgatekey", If(licensekey, String.Empty))
                Dim processkey = command.ExecuteScalar()
                Return processkey IsNot Nothing AndAlso Not IsDBNull(processkey) AndAlso CStr(processkey) = uniquekey
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Binds the key to this machine's key on its first use; afterwards only that machine's key
    ''' matches.
    ''' </summary>
    Public Shared Function returnlicensekey(ByVal licensekey As String, ByVal uniquekey As String) As Boolean
        Try
            Using connection As New SqlConnection(LicenseDb)
                connection.Open()
                Dim command As New SqlCommand("SELECT processkey FROM businessmanagementlicense WHERE amalgatekey=@amalgatekey", connection)
                command.Parameters.AddWithValue("@amalgatekey", If(licensekey, String.Empty))
                Dim processkey = command.ExecuteScalar()
                If processkey Is Nothing Then Return False
                If Not IsDBNull(processkey) Then Return CStr(processkey) = uniquekey
                Dim bind As New SqlCommand("UPDATE businessmanagementlicense SET processkey=@processkey WHERE amalgatekey=@amalgatekey", connection)
                bind.Parameters.AddWithValue("@processkey", If(uniquekey, String.Empty))
                bind.Parameters.AddWithValue("@amalgatekey", If(licensekey, String.Empty))
                bind.ExecuteNonQuery()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
