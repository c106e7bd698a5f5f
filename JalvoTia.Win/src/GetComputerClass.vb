Imports System.Management
Imports Microsoft.Win32
Imports System.Data.SqlClient
''' <summary>
''' Builds a hardware fingerprint for this machine and checks it against a license table in SQL
''' Server.
''' </summary>
Public Class GetComputerClass

    ''' <summary>
    ''' Concatenates the first processor ProcessorId, the literal "bios", the first baseboard
    ''' Product and the first IP-enabled adapter MAC, then strips colons; for example
    ''' "ABC"+"bios"+"B1"+"00:11:22" gives "ABCbiosB1001122".
    ''' </summary>
    Public Shared Function getcomputerkey() As String
        Dim strid_processor As String
        Dim strid_bios As String
        Dim strid_baseboard As String
        Dim field As String
        strid_processor = ""
        strid_bios = ""
        strid_baseboard = ""
        field = ""

        Dim obj As ManagementObject = New ManagementObject

        Dim lstobj As ManagementObjectSearcher
        Dim lstobjCollection As ManagementObjectCollection

        ''''''''''''''' processor
        lstobj = New ManagementObjectSearcher("Select *from Win32_Processor")
        lstobjCollection = lstobj.Get

        ' Only the first processor is used, so extra sockets do not change the key.
        For Each obj In lstobjCollection
            If strid_processor = String.Empty Then
                strid_processor = obj.Properties("ProcessorId").Value.ToString
            End If
        Next

        '''''''''''''''''''''' bios key
        lstobj = New ManagementObjectSearcher("Select *from Win32_BIOS")
        lstobjCollection = lstobj.Get

        For Each obj In lstobjCollection
            If strid_bios = String.Empty Then
                ' Only the presence of a BIOS instance counts, so no BIOS-specific data enters the
                ' key.
                strid_bios = "bios"
            End If
        Next

        '''''''''''''''''''''' motherboard key
        lstobj = New ManagementObjectSearcher("Select *from Win32_BaseBoard")
        lstobjCollection = lstobj.Get

        For Each obj In lstobjCollection
            If strid_baseboard = String.Empty Then
                strid_baseboard = obj.Properties("Product").Value.ToString
            End If
        Next

        Dim MACADDRESS As String = String.Empty
        Dim mc As ManagementClass = New ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim moc As ManagementObjectCollection = mc.GetInstances()
        For Each mo As ManagementObject In moc
            ' VB And does not short-circuit, so IPEnabled is read for every adapter even after a
            ' MAC is found.
            If (MACADDRESS = String.Empty And CBool(mo.Properties("IPEnabled").Value) = True) Then
                MACADDRESS = mo.Properties("MacAddress").Value.ToString()

            End If

        Next

        field = strid_processor + strid_bios + strid_baseboard + "" + MACADDRESS
        field = field.Replace(":", "")

        Return field
    End Function
    ''' <summary>
    ''' Returns True when the row for licensekey already holds uniquekey, or when that row has no
    ''' stored key yet and uniquekey is written into it; returns False for a missing row, a
    ''' different stored key, or any exception.
    ''' </summary>
    Public Shared Function returnlicensekey(ByVal licensekey As String, ByVal uniquekey As String) As Boolean
        Dim processkey As String = String.Empty
        Dim connString As String = "Data Source=license-db.example;Initial Catalog=YOUR_DATABASE;User Id=YOUR_DB_USER;Password=YOUR_DB_PASSWORD"
        Try
            Dim sqlConnection1 As New SqlClient.SqlConnection(connString)
            sqlConnection1.Open()
            Dim sql As String = "SELECT * FROM businessmanagementlicense WHERE amalgatekey=@amalgatekey"

            Dim command As New SqlClient.SqlCommand(sql, sqlConnection1)
            command.Parameters.AddWithValue("@amalgatekey", If(licensekey, String.Empty))

            ' CloseConnection makes closing the reader also close sqlConnection1.
            Dim reader As SqlDataReader = command.ExecuteReader(CommandBehavior.CloseConnection)
            If reader.HasRows Then
                reader.Read()
                ' Reads the second column by position, while the UPDATE writes processkey by name,
                ' so both refer to the same value only if processkey is that second column.
                If (Not (IsDBNull(reader(1)))) Then
                    processkey = CStr(reader(1))
                    If (uniquekey = processkey) Then
                        returnlicensekey = True
                    Else
                        returnlicensekey = False
                    End If
                Else

                    ' The reader must be closed before the connection runs another command, and
                    ' the connection is reopened because closing the reader closed it.
                    reader.Close()
                    sqlConnection1.Close()
                    sql = "UPDATE businessmanagementlicense SET processkey=@processkey WHERE amalgatekey=@amalgatekey"
                    sqlConnection1.Open()
                    Dim command2 As New SqlClient.SqlCommand(sql, sqlConnection1)
                    command2.Parameters.AddWithValue("@processkey", If(uniquekey, String.Empty))
                    command2.Parameters.AddWithValue("@amalgatekey", If(licensekey, String.Empty))
                    ' The affected row count is ignored, so True is returned whatever the UPDATE
                    ' changed.
                    Dim i As Integer = command2.ExecuteNonQuery
                    returnlicensekey = True

                End If
            Else
                returnlicensekey = False
            End If
            reader.Close()
            sqlConnection1.Close()
            sqlConnection1.Dispose()
            sqlConnection1 = Nothing

        Catch ex As Exception
            ' Any failure, including an unreachable database, is shown to the user and counted as
            ' an invalid license.
            MsgBox(ex.Message)
            returnlicensekey = False


        End Try


    End Function

End Class
