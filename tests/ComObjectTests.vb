''' <summary>[009] Test COM objects, through the stand-ins of stubs/, and the start's report.</summary>
Public Class ComObjectTests
    Inherits CheckTest

    <Fact>
    Public Sub ComObjects_reports_the_running_service_and_the_camera_control()
        ' Starts a process that shows itself as sc_sceye_service: bash's exec -a replaces the
        ' shell with sleep under that argv[0], so the process lives for up to 30 seconds under the
        ' name the check looks for.
        Using service As Process = Process.Start("bash", "-c ""exec -a sc_sceye_service sleep 30""")
            Try
                ' Until exec has run, /proc/<pid>/cmdline still shows bash, so asserting at once
                ' could report the service as not running. SpinUntil gives up after 5 seconds
                ' without throwing, and the assertion below then shows the mismatch.
                Threading.SpinWait.SpinUntil(Function() File.ReadAllText("/proc/" & service.Id & "/cmdline").StartsWith("sc_sceye_service"), 5000)
                Assert.Equal({"[009] Test COM objects",
                              "      [1] Sceye service: [ok]: sc_sceye_service running, pid " & service.Id,
                              "      [2] Sceye OCX: [ok]: test ok", "", ""},
                             Report(Sub(box) clsSysCheck.TestInstallation_CheckCOMObjects(box)))
            Finally
                service.Kill()
                service.WaitForExit()
            End Try
        End Using
        Assert.Equal("      [1] Sceye service: [fail]: sc_sceye_service not running", Report(Sub(box) clsSysCheck.TestInstallation_CheckCOMObjects(box))(1))
    End Sub

    <Fact>
    Public Sub MainForm_shown_writes_the_nine_headings_in_order()
        ' The form is real, so its Shown handler runs every check against the registry and folders
        ' that this test leaves empty.
        Using form As New frmMain()
            form.Show()
            ' DoEvents processes the pending messages so that the Shown handler has run before the
            ' text is read.
            Application.DoEvents()
            Dim lines As String() = form.Controls(0).Text.Replace(vbCr, "").Split(ChrW(10))
            ' Only lines starting with "[00" are the nine headings. Sequence equality also checks
            ' their order, so a reordered call in frmMain_Shown fails here. So does an exception
            ' that ends the run early, because the later headings are then missing.
            Assert.Equal({"[001] Test file system installation", "[002] Test working directories", "[003] Test Sceye main ocx",
                          "[004] Test Sceye Service", "[005] Test Microsoft C++ runtime", "[006] Test Microsoft .Net Runtime",
                          "[007] Test system32/SysWoW64 dlls", "[008] Test Service entries", "[009] Test COM objects"},
                         lines.Where(Function(strLine) strLine.StartsWith("[00")))
        End Using
    End Sub

End Class
