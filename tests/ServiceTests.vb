''' <summary>[008] Test Service entries, read by the service manager's stand-in (stubs/).</summary>
Public Class ServiceTests
    Inherits CheckTest

    Private Const Services As String = "SYSTEM\CurrentControlSet\Services\"
    Private Const Running As Integer = 4
    Private Const Stopped As Integer = 1

    <Fact>
    Public Sub ServiceEntry_reports_running_and_stopped_services()
        SetReg(Services + "sc_sceye_service", "Status", Running)
        SetReg(Services + "RpcSs", "Status", Stopped)
        SetReg(Services + "RpcEptMapper", "Status", Stopped)
        SetReg(Services + "DcomLaunch", "Status", Running)
        Assert.Equal({"[008] Test Service entries",
                      "      [1] Service entry found: [ok] Service running",
                      "      [2] RPC Service entry found: [fail] RPC Service not running",
                      "      [3] RPC Endpoint Mapper Service entry found: [fail] RPC Endpoint Mapper Service not running",
                      "      [4] DCOM-Server-Prozessstart Service entry found: [ok] DCOM-Server-Prozessstart Service running", "", ""},
                     Report(Sub(box) clsSysCheck.TestInstallation_CheckServiceEntry(box)))
    End Sub

    <Fact>
    Public Sub ServiceEntry_stopped_service_matches_by_either_name_and_missing_ones_are_not_configured()
        ' CheckTest empties HKLM first, so none of the four services exists, and each line reports
        ' "entry not found".
        Dim lines As String() = Report(Sub(box) clsSysCheck.TestInstallation_CheckServiceEntry(box))
        Assert.Equal("      [1] Service entry not found: [fail] no service configured", lines(1))
        Assert.Equal("      [2] RPC Service entry not found: [fail] RPC service not configured", lines(2))
        Assert.Equal("      [3] RPC Endpoint Mapper Service entry not found: [fail] RPC Endpoint Mapper Service not configured", lines(3))
        Assert.Equal("      [4] DCOM-Server-Prozessstart Service entry not found: [fail] DCOM-Server-Prozessstart Service not configured", lines(4))
        SetReg(Services + "sceye", "DisplayName", "SC_Sceye_Service")
        Assert.Equal("      [1] Service entry found: [undef] Service not running", Report(Sub(box) clsSysCheck.TestInstallation_CheckServiceEntry(box))(1))
        Registry.LocalMachine.DeleteSubKeyTree(Services + "sceye")
        ' This time the match is through the subkey name in upper case, which gives the same [1]
        ' line as the display-name match above.
        SetReg(Services + "SC_SCEYE_SERVICE", "Status", Stopped)
        Assert.Equal("      [1] Service entry found: [undef] Service not running", Report(Sub(box) clsSysCheck.TestInstallation_CheckServiceEntry(box))(1))
    End Sub

End Class
