''' <summary>[001] Test file system installation and [002] Test working directories.</summary>
Public Class InstallationTests
    Inherits CheckTest

    ''' <summary>
    ''' Declares libc's symlink(target, linkpath) for making the links below. Its return value (0 on
    ''' success) is not checked.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("libc")>
    Private Shared Function symlink(ByVal strTarget As String, ByVal strLink As String) As Integer
    End Function

    ''' <summary>
    ''' Writes install path and version, and a tree with the file counts of 6.2.7 and 6.2.9.
    ''' CheckSubfolders and CheckFileCount name RegisterApp and SceyeMonitor in different case,
    ''' which Windows ignores: the lower-case spellings are links to the same folders.
    ''' </summary>
    Private Function Install(ByVal strVersion As String) As String
        ' The expected number of files in each folder. For example, tools gets 20 files, named
        ' 1.dll to 20.dll. The same counts pass for both 6.2.7 and 6.2.9, as the next two tests
        ' show.
        Dim counts As New Dictionary(Of String, Integer) From {{"app", 86}, {"components", 50}, {"driver", 8}, {"RegisterApp", 22}, {"SceyeMonitor", 15}, {"tools", 20}, {"twain", 10}}
        For Each folder As KeyValuePair(Of String, Integer) In counts
            ' Each folder is created below Root/sceye6 and filled with empty files named by
            ' Enumerable.Range(1, N).
            Files(Path.Combine("sceye6", folder.Key), Enumerable.Range(1, folder.Value).Select(Function(i) i & ".dll").ToArray())
        Next
        ' The link targets are relative, so they resolve next to the link: sceye6/registerapp
        ' leads to sceye6/RegisterApp. Either spelling then finds the same files.
        symlink("RegisterApp", Path.Combine(Root, "sceye6", "registerapp"))
        symlink("SceyeMonitor", Path.Combine(Root, "sceye6", "sceyemonitor"))
        ' The backslash form is stored as InstPath, and lines [1] and [3] of the report echo it.
        Dim strPath As String = Win(Path.Combine(Root, "sceye6"))
        SetReg("Software\Telratro\sceye6", "InstPath", strPath)
        ' The version value is echoed on line [2]. It is also the only input that differs between
        ' the two versions this helper serves.
        SetReg("Software\Telratro\sceye6", "version", strVersion)
        Return strPath
    End Function

    <Fact>
    Public Sub Installation_reports_path_version_folders_and_file_counts()
        Dim strPath As String = Install("6.2.7")
        ' Only one trailing empty string appears here: unlike the other checks, the [001] report
        ' ends with a single newline and no blank line.
        Assert.Equal({"[001] Test file system installation",
                      "      [1] GetInstallPath: " + strPath,
                      "      [2] GetVersion: 6.2.7",
                      "      [3] CheckInstallPath: [ok] Directory exists: " + strPath,
                      "      [4] CheckSubFolders: [ok] all 8 subfolders present",
                      "      [5] CheckFileCount: [ok] file count in all folders are ok", ""},
                     Report(Sub(box) clsSysCheck.TestInstallation(box)))
    End Sub

    <Fact>
    Public Sub Installation_counts_of_6_2_9_pass_and_a_folder_a_file_short_is_named()
        Install("6.2.9")
        Assert.Contains("      [5] CheckFileCount: [ok] file count in all folders are ok", Report(Sub(box) clsSysCheck.TestInstallation(box)))
        ' Leaving 19 of tools' 20 files turns [5] into a fail line that names the tools folder.
        File.Delete(Path.Combine(Root, "sceye6", "tools", "1.dll"))
        Assert.Contains("      [5] CheckFileCount: [fail] wrong file number in tools folder", Report(Sub(box) clsSysCheck.TestInstallation(box)))
    End Sub

    <Fact>
    Public Sub Installation_missing_path_fails_on_a_line_of_its_own()
        ' This install path does not exist on disk, so [3] fails.
        SetReg("Software\Telratro\sceye6", "InstPath", "\nowhere\sceye6")
        SetReg("Software\Telratro\sceye6", "version", "6.2.9")
        Dim lines As String() = Report(Sub(box)
                                           clsSysCheck.TestInstallation(box)
                                           clsSysCheck.TestWorkingDir(box)
                                       End Sub)
        ' The [3] fail line is at index 3 and the next heading at index 4. After a missing path,
        ' [4] and [5] are not written and no blank line follows.
        Assert.Equal("      [3] CheckInstallPath: [fail] Install path not present: \nowhere\sceye6", lines(3))
        Assert.Equal("[002] Test working directories", lines(4))
    End Sub

    <Fact>
    Public Sub WorkingDir_reports_each_folder_writable()
        Dim strTemp As String = Win(Files("temp"))
        Dim strAppData As String = Win(Files("appdata"))
        ' Files with no names only creates the folder. PROGRAMDATA points at its grandparent, and
        ' the check appends the two lower folders itself, as the expected [2] line shows.
        Files(Path.Combine("programdata", "Telratro", "SceyeService"))
        ' These variables stay set for the whole process after the test ends, because Dispose does
        ' not restore them. The tests run one at a time, so this does not disturb a test running
        ' alongside.
        Environment.SetEnvironmentVariable("TEMP", strTemp)
        Environment.SetEnvironmentVariable("PROGRAMDATA", Win(Path.Combine(Root, "programdata")))
        Environment.SetEnvironmentVariable("APPDATA", strAppData)
        Assert.Equal({"[002] Test working directories",
                      "      [1] user temp folder [ok] user temp folder exists and is writable: " + strTemp,
                      "      [2] program data folder service [ok] program data folder service exists and is writable: " + Win(Root) + "\programdata\Telratro\SceyeService",
                      "      [3] appdata folder [ok] appdata folder exists and is writable: " + strAppData, "", ""},
                     Report(Sub(box) clsSysCheck.TestWorkingDir(box)))
        ' Checking writability must leave no file behind in the temp folder.
        Assert.Empty(Directory.GetFiles(Path.Combine(Root, "temp")))
    End Sub

    <Fact>
    Public Sub WorkingDir_unset_variable_and_missing_folder_fail()
        Environment.SetEnvironmentVariable("TEMP", Win(Path.Combine(Root, "gone")))
        Environment.SetEnvironmentVariable("APPDATA", Nothing)
        Dim lines As String() = Report(Sub(box) clsSysCheck.TestWorkingDir(box))
        ' These fail lines carry no indent or [n] prefix, unlike the other entries.
        Assert.Equal("[fail] user temp folder does not exist: " + Win(Path.Combine(Root, "gone")), lines(1))
        Assert.Equal("[fail] appdata folder variable not defined", lines(3))
    End Sub

End Class
