''' <summary>[005] C++ runtime, [006] .Net runtime and [007] system32 dlls.</summary>
Public Class RuntimeTests
    Inherits CheckTest

    ''' <summary>
    ''' The trailing backslash lets each version subkey be appended directly, as in NDP + "v3.5".
    ''' </summary>
    Private Const NDP As String = "Software\Microsoft\NET Framework Setup\NDP\"

    <Fact>
    Public Sub CppRuntime_reports_found_and_missing_products()
        ' A product key with a ProductName value counts as found, and [1] echoes that name. With
        ' no entry for the second runtime, [2] reports [undef] rather than [fail].
        SetReg("Software\Classes\Installer\Products\6E815EB96CCE9A53884E7857C57002F0", "ProductName", "Microsoft Visual C++ 2008 Redistributable - x86 9.0.30729")
        Assert.Equal({"[005] Test Microsoft C++ runtime",
                      "      [1] Microsoft C++ Runtime 2008: [ok] found version Microsoft Visual C++ 2008 Redistributable - x86 9.0.30729",
                      "      [2] Microsoft C++ Runtime 2010: [undef] not found in registry", "", ""},
                     Report(Sub(box) clsSysCheck.TestInstallation_CheckCppRuntime(box)))
    End Sub

    <Fact>
    Public Sub DotNetRuntime_reports_each_version()
        ' Install = 1 marks a version as installed, and the SP number is appended as " SP n".
        ' Version 3 has no key here, so [2] reports not installed.
        SetReg(NDP + "v2.0.50727", "Install", 1)
        SetReg(NDP + "v2.0.50727", "SP", 2)
        SetReg(NDP + "v3.5", "Install", 1)
        SetReg(NDP + "v3.5", "SP", 1)
        ' For version 4, the full subkey alone gives "Full Profile", and no SP part is shown.
        SetReg(NDP + "v4\full", "Install", 1)
        Assert.Equal({"[006] Test Microsoft .Net Runtime",
                      "      [1] Microsoft .Net 2 [ok] installed Version 2 SP 2",
                      "      [2] Microsoft .Net 3 [fail] not installed",
                      "      [3] Microsoft .Net 3.5 [ok] installed Version 3.5 SP 1",
                      "      [4] Microsoft .Net 4 [ok] installed Version 4 Full Profile", "", ""},
                     Report(Sub(box) clsSysCheck.TestInstallation_CheckDotNetRuntime(box)))
    End Sub

    <Fact>
    Public Sub DotNetRuntime_sp_picks_the_text_and_full_comes_before_client()
        SetReg(NDP + "v2.0.50727", "Install", 1)
        ' SP 0 leaves out the " SP" part entirely: "installed Version 2".
        SetReg(NDP + "v2.0.50727", "SP", 0)
        SetReg(NDP + "v3.0", "Install", 1)
        SetReg(NDP + "v3.0", "SP", 1)
        ' Install = 0 counts the same as a missing key: not installed.
        SetReg(NDP + "v3.5", "Install", 0)
        SetReg(NDP + "v4\client", "Install", 1)
        SetReg(NDP + "v4\full", "Install", 1)
        Dim lines As String() = Report(Sub(box) clsSysCheck.TestInstallation_CheckDotNetRuntime(box))
        Assert.Equal("      [1] Microsoft .Net 2 [ok] installed Version 2", lines(1))
        Assert.Equal("      [2] Microsoft .Net 3 [ok] installed Version 3 SP 1", lines(2))
        Assert.Equal("      [3] Microsoft .Net 3.5 [fail] not installed", lines(3))
        Assert.Equal("      [4] Microsoft .Net 4 [ok] installed Version 4 Full Profile", lines(4))
        SetReg(NDP + "v4\full", "Install", 0)
        Assert.Equal("      [4] Microsoft .Net 4 [ok] installed Version 4 Client Profile", Report(Sub(box) clsSysCheck.TestInstallation_CheckDotNetRuntime(box))(4))
    End Sub

    <Fact>
    Public Sub System32_reports_all_dlls_present()
        ' Ten files are created in a system32 folder below Root. The [ok] line needs every one of
        ' them.
        Files(Path.Combine("windows", "system32"), "mfc42.dll", "mfc42u.dll", "msvcp60.dll", "msvcp100.dll", "msvcr100.dll", "vcomp100.dll", "msvbvm60.dll", "msvcrt.dll", "comctl32.dll", "msmapi32.ocx")
        ' The check finds system32 through windir, which is pointed at Root/windows.
        Environment.SetEnvironmentVariable("windir", Win(Path.Combine(Root, "windows")))
        Assert.Equal({"[007] Test system32/SysWoW64 dlls",
                      "      [1] file dependencies: [ok] all files are present", "", ""},
                     Report(Sub(box) clsSysCheck.TestInstallation_CheckSystem32(box)))
    End Sub

End Class
