' Stand-in for the Windows service manager, which this machine lacks, with only what the [008]
' check calls. It reads the service table where Windows keeps it: each subkey of
' HKLM\SYSTEM\CurrentControlSet\Services is one service, named by the subkey and shown by its
' DisplayName value (the subkey's name where that is absent). The stand-in's own DWORD value Status
' holds the service's state as a ServiceControllerStatus number, Stopped where absent.
Namespace System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        Running = 4
    End Enum

    Public Class ServiceController

        Public ReadOnly Property ServiceName As String
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property Status As ServiceControllerStatus

        Private Sub New(ByVal service As RegistryKey, ByVal strServiceName As String)
            ServiceName = strServiceName
            DisplayName = CStr(service.GetValue("DisplayName", strServiceName))
            Status = CType(service.GetValue("Status", ServiceControllerStatus.Stopped), ServiceControllerStatus)
        End Sub

        Public Shared Function GetServices() As ServiceController()
            Dim lstServices As New List(Of ServiceController)
            Using services As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services")
                If services IsNot Nothing Then
                    For Each strName As String In services.GetSubKeyNames()
                        Using service As RegistryKey = services.OpenSubKey(strName)
                            lstServices.Add(New ServiceController(service, strName))
                        End Using
                    Next
                End If
            End Using
            Return lstServices.ToArray()
        End Function

    End Class

End Namespace
