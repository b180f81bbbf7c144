' Stand-in for the framework's System.Management (WMI, a Windows service that is not here).
' It answers "SELECT * FROM Win32_SerialPort" from the ports listed in the environment variable
' WMI_SERIAL_PORTS, as "DeviceID=Description" separated by ";" (e.g. "COM3=CP2102 USB to UART Bridge").
' With no list, there is no port.
Public Class ManagementObjectSearcher
    Private ReadOnly Query As String

    Public Sub New(scope As String, query As String)
        Me.Query = query
    End Sub

    Public Function [Get]() As List(Of ManagementObject)
        [Get] = New List(Of ManagementObject)
        If Not Query.EndsWith("FROM Win32_SerialPort", StringComparison.OrdinalIgnoreCase) Then Exit Function
        For Each port In (If(Environment.GetEnvironmentVariable("WMI_SERIAL_PORTS"), "")).Split(";"c)
            Dim fields = port.Split("="c)
            If fields.Length = 2 Then [Get].Add(New ManagementObject(fields(0).Trim, fields(1).Trim))
        Next
    End Function
End Class

Public Class ManagementObject
    Private ReadOnly Properties As New Dictionary(Of String, Object)

    Friend Sub New(deviceID As String, description As String)
        Properties("DeviceID") = deviceID
        Properties("Description") = description
    End Sub

    Default Public ReadOnly Property Item(propertyName As String) As Object
        Get
            Return Properties(propertyName)
        End Get
    End Property
End Class
