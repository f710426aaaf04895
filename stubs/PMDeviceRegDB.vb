' Stand-in for the outside library PMDeviceRegDB (see README): registered client machines (table
' device_registrations), written from its callers in src/ (Logon, RegistrationCheck). A new device
' waits for approval (Status 0); an administrator sets Status 1 (enabled) or 2 (refused, ReturnMsg).

Namespace PMDeviceRegDB

    Public Class clsPMDeviceRegDB
        Inherits Global.DB.PMTable

        Public Function Retrieve(ByVal DeviceKey As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT [DR_ID], [DeviceKey], [HostName], [DeviceType], [LocalUserName], [Status], [ReturnMsg], [DT_Created] " &
                         "FROM device_registrations WHERE [DeviceKey] = ?", Columns, Data, Count, DeviceKey)
        End Function

        ''' <summary>Registers a device, pending approval; RegKey returns its registration id.</summary>
        Public Function Insert(ByVal HostName As String, ByVal DeviceType As String, ByVal LocalUserName As String, ByVal DeviceKey As String,
                               ByVal Notes As String, ByRef RegKey As String) As Integer
            Try
                If Len(DeviceKey) = 0 OrElse Len(HostName) = 0 Then Return Fail("A device needs a host name.")
                RegKey = Text(Value("INSERT INTO device_registrations ([DeviceKey], [HostName], [DeviceType], [LocalUserName], [Notes]) " &
                                    "VALUES (?, ?, ?, ?, ?) RETURNING [DR_ID]", DeviceKey, HostName, If(DeviceType, ""), If(LocalUserName, ""), If(Notes, "")))
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function
    End Class

End Namespace
