''' <summary>[003] Test Sceye main ocx and [004] Test Sceye Service.</summary>
Public Class ComponentTests
    Inherits CheckTest

    ''' <summary>Registers an OCX file beside its dependencies and returns its path.</summary>
    Private Function Ocx() As String
        Dim strOcx As String = Win(Path.Combine(Files("app", "sceye.ocx", "opencv_core231.dll", "opencv_imgproc231.dll", "opencv_highgui231.dll", "opencv_core243.dll", "opencv_imgproc243.dll", "opencv_highgui243.dll", "opencv_core249.dll", "opencv_imgproc249.dll", "opencv_highgui249.dll", "SCLogfile.dll", "Jpeg62.dll", "SCGraphicToolbox.dll", "SCGraphic.dll", "libtiff.dll", "tbb.dll"), "sceye.ocx"))
        ' Each of the three keys gets its default value (empty name) set to the OCX path. Lines
        ' [1] to [3] of the report echo that value back.
        SetReg("Software\Classes\TypeLib\{144BDA6D-5660-4E50-98F1-787CB755A57D}\1.0\0\win32", "", strOcx)
        SetReg("Software\Classes\CLSID\{C237BBC6-2FB2-445E-A9DB-B40D2BCAD38A}\InprocServer32", "", strOcx)
        SetReg("SOFTWARE\Classes\CLSID\{DF5FA10B-DF2F-4AF7-A225-334BF37CB7D1}\InprocServer32", "", strOcx)
        Return strOcx
    End Function

    ''' <summary>Registers the service program beside its dependencies and returns its path.</summary>
    Private Function Service() As String
        ' The service folder gets its own copies of the shared DLLs. The dependency check for
        ' [004] looks beside the service program, not in app.
        Dim strExe As String = Win(Path.Combine(Files("service", "sc_sceye_service.exe", "opencv_imgproc249.dll", "opencv_highgui249.dll", "SCLogfile.dll", "Jpeg62.dll", "SCGraphicToolbox.dll", "SCGraphic.dll", "libtiff.dll", "dfpd.dll", "dfpdusb.dll", "dsceyefw.dll", "dusbfwloader.dll", "DFpd.01040101.dhs", "DFpd.01040102.dhs", "DTKBarReader.dll"), "sc_sceye_service.exe"))
        SetReg("Software\Classes\TypeLib\{AC0CD506-27BE-4635-9640-A83F6A4074DF}\1.0\0\win32", "", strExe)
        SetReg("Software\Classes\CLSID\{0E58AE98-3CD0-4BFC-9A72-2AA5562FFE49}\LocalServer32", "", strExe)
        ' Unlike the two entries above, the AppID value is a class GUID rather than a path, and
        ' line [3] of the service report echoes that GUID.
        SetReg("SOFTWARE\Classes\AppID\SC_sceye_service.EXE", "AppID", "{0E58AE98-3CD0-4BFC-9A72-2AA5562FFE49}")
        Return strExe
    End Function

    <Fact>
    Public Sub MainOcx_reports_entries_file_and_dependencies()
        ' The helper's return value is needed because each expected line ends with the exact
        ' backslash path that was registered.
        Dim strOcx As String = Ocx()
        Assert.Equal({"[003] Test Sceye main ocx",
                      "      [1] Typelib entry [ok] entry found: " + strOcx,
                      "      [2] ClassID entry [ok] entry found: " + strOcx,
                      "      [3] PropertyPage entry [ok] entry found: " + strOcx,
                      "      [4] OCX file exists: [ok] file exists: " + strOcx,
                      "      [5] file dependencies: [ok] all files are present", "", ""},
                     Report(Sub(box) clsSysCheck.TestSceyeMainOCX(box)))
    End Sub

    <Fact>
    Public Sub SceyeService_reports_entries_file_and_dependencies()
        Dim strExe As String = Service()
        Assert.Equal({"[004] Test Sceye Service",
                      "      [1] Typelib entry [ok] entry found: " + strExe,
                      "      [2] ClassID entry [ok] entry found: " + strExe,
                      "      [3] AppID entry [ok] entry found: {0E58AE98-3CD0-4BFC-9A72-2AA5562FFE49}",
                      "      [4] Sceye Service file exists: [ok] file exists: " + strExe,
                      "      [5] file dependencies: [ok] all files are present", "", ""},
                     Report(Sub(box) clsSysCheck.TestSceyeService(box)))
    End Sub

    <Fact>
    Public Sub Ocx_and_service_name_a_missing_dependency()
        ' Both components are registered so that each check's report reaches [5] and names its own
        ' missing file.
        Ocx()
        Service()
        ' One file is deleted from each folder, and each [5] line must name exactly the file
        ' removed from its own folder.
        File.Delete(Path.Combine(Root, "app", "tbb.dll"))
        File.Delete(Path.Combine(Root, "service", "DTKBarReader.dll"))
        ' Both checks write into one box. Contains is used because the two reports follow each
        ' other and their line positions are not compared.
        Dim lines As String() = Report(Sub(box)
                                           clsSysCheck.TestSceyeMainOCX(box)
                                           clsSysCheck.TestSceyeService(box)
                                       End Sub)
        Assert.Contains("      [5] file dependencies: [fail] tbb.dll missing", lines)
        Assert.Contains("      [5] file dependencies: [fail] DTKBarReader.dll missing", lines)
        ' Neither report may still claim that all its files are present once one of them is
        ' missing.
        Assert.DoesNotContain("      [5] file dependencies: [ok] all files are present", lines)
    End Sub

End Class
