' Runs diagnostic checks on an installed product and writes a plain-text report into a
' caller-supplied RichTextBox. Each public TestXxx or TestInstallation_CheckXxx method writes a
' numbered header such as "[001]", runs private sub-checks that each add an indented "[n] ...
' [ok]/[fail]/[undef]" line, then ends with a blank line. The sub-checks read the machine registry
' through GetRegValue_HKLM, probe folders and files with System.IO, query Windows services, call a
' native DLL and late-bind to a .NET assembly. All members are Shared and keep no state between
' calls, so the RichTextBox is the only thing the checks share and the public tests can run in any
' order.
Imports System.Windows.Forms

''' <summary>
''' Holds only Shared functions; nothing here needs an instance, and every result reaches the user
''' through text appended to the passed RichTextBox.
''' </summary>
Public Class clsSysCheck



    ''' <summary>
    ''' Checks the product installation in stages: it reads the install path and version from the
    ''' registry, confirms the folder exists, confirms its seven subfolders exist, then compares
    ''' file counts per subfolder. It returns True only when every stage passes.
    ''' </summary>
    Public Shared Function TestInstallation(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean

        Dim strInstallPath As String = ""
        Dim strProductVersion As String = ""

        Dim bTestOK As Boolean = False

        aTextbox.AppendText("[001] Test file system installation" + vbNewLine)


        ' Both registry reads run before any check, so the report shows lines [1] and [2] even
        ' when one of them comes back empty.
        strInstallPath = TestInstallation_GetInstallPath(aTextbox)
        strProductVersion = TestInstallation_GetVersion(aTextbox)

        ' Each nested If runs the next stage only if the previous one passed, so at most one
        ' failing stage appears in the report and the later stages are skipped.
        If strInstallPath.Length > 0 And strProductVersion.Length > 0 Then
            If TestInstallation_CheckInstallPath(aTextbox, strInstallPath) Then
                If TestInstallation_CheckSubfolders(aTextbox, strInstallPath) Then
                    ' File counting runs last because Directory.GetFiles throws on a missing
                    ' folder; the subfolder check before it rules that case out.
                    If TestInstallation_CheckFileCount(aTextbox, strInstallPath, strProductVersion) Then
                        'all tests ok
                        bTestOK = True
                    End If
                End If
            End If
        End If


        TestInstallation = bTestOK

    End Function

    ''' <summary>
    ''' Reports whether two x86 C++ runtime packages are registered. Each sub-check writes its own
    ''' line, and their Boolean results are not combined into this method's return value.
    ''' </summary>
    Public Shared Function TestInstallation_CheckCppRuntime(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean
        Dim bTestOK As Boolean = False

        aTextbox.AppendText("[005] Test Microsoft C++ runtime" + vbNewLine)

        ' The two sub-checks are independent: a missing 2008 entry does not stop the 2010 lookup.
        TestInstallation_CheckCppRuntime_2008_x86(aTextbox)
        TestInstallation_CheckCppRuntime_2010_x86(aTextbox)


        aTextbox.AppendText(vbNewLine)

        TestInstallation_CheckCppRuntime = bTestOK
    End Function

    ''' <summary>
    ''' Reports the .NET Framework 2.0, 3.0, 3.5 and 4 registrations by calling one sub-check per
    ''' version. Each sub-check writes a line, and their results are not combined into the returned
    ''' value.
    ''' </summary>
    Public Shared Function TestInstallation_CheckDotNetRuntime(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean
        Dim bTestOK As Boolean = False

        aTextbox.AppendText("[006] Test Microsoft .Net Runtime" + vbNewLine)

        TestInstallation_CheckDotNetRuntime_2(aTextbox)
        TestInstallation_CheckDotNetRuntime_3(aTextbox)
        TestInstallation_CheckDotNetRuntime_35(aTextbox)
        TestInstallation_CheckDotNetRuntime_4(aTextbox)

        aTextbox.AppendText(vbNewLine)
        TestInstallation_CheckDotNetRuntime = bTestOK
    End Function


    ''' <summary>
    ''' Looks for a fixed list of runtime DLLs and one OCX in the Windows system32 folder and
    ''' reports every missing file by name. It returns True only when all of them are present.
    ''' </summary>
    Public Shared Function TestInstallation_CheckSystem32(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean
        Dim strSystem32Path As String = ""
        Dim bTestOK As Boolean = False
        ' windir is the Windows folder, for example C:\Windows, which makes the searched folder
        ' C:\Windows\system32.
        strSystem32Path = Environment.GetEnvironmentVariable("windir") + "\system32"

        aTextbox.AppendText("[007] Test system32/SysWoW64 dlls" + vbNewLine)

        Dim lstFiles As List(Of String) = New List(Of String)

        'dependencies
        lstFiles.Add("mfc42.dll")
        lstFiles.Add("mfc42u.dll")
        lstFiles.Add("msvcp60.dll")
        lstFiles.Add("msvcp100.dll")
        lstFiles.Add("msvcr100.dll")
        lstFiles.Add("vcomp100.dll")
        lstFiles.Add("msvbvm60.dll")
        lstFiles.Add("msvcrt.dll")
        lstFiles.Add("comctl32.dll")
        lstFiles.Add("msmapi32.ocx")

        If strSystem32Path.Length > 0 Then
            If IO.Directory.Exists(strSystem32Path) = True Then
                Dim bErrorFound As Boolean = False
                ' The loop does not stop at the first missing file. With two files absent, two
                ' [fail] lines are written and bErrorFound stays True, so the summary [ok] line is
                ' skipped.
                For Each strFileName As String In lstFiles
                    If IO.File.Exists(strSystem32Path + "\" + strFileName) = False Then
                        aTextbox.AppendText("      [1] file dependencies: [fail] " + strFileName + " missing" + vbNewLine)
                        bErrorFound = True
                    End If
                Next
                If bErrorFound = False Then
                    aTextbox.AppendText("      [1] file dependencies: [ok] all files are present" + vbNewLine)
                    bTestOK = True
                End If
            Else
                aTextbox.AppendText("      [1] file dependencies: [fail] folder doesn't exist: " + strSystem32Path + vbNewLine)
            End If
        Else
            aTextbox.AppendText("      [1] file dependencies: [fail] folder empty: " + strSystem32Path + vbNewLine)
        End If
        aTextbox.AppendText(vbNewLine)

        TestInstallation_CheckSystem32 = bTestOK

    End Function
    ''' <summary>
    ''' Takes one snapshot of the installed services and looks for four of them: sc_sceye_service,
    ''' RpcSs, RpcEptMapper and DcomLaunch. It reports for each whether it is configured and whether
    ''' it is running.
    ''' </summary>
    Public Shared Function TestInstallation_CheckServiceEntry(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean

        Dim bTestOK As Boolean = False
        aTextbox.AppendText("[008] Test Service entries" + vbNewLine)

        ' GetServices returns the services present at this moment. Status is read from these
        ' objects without Refresh, so the report reflects the state at the time of this call.
        Dim sclists() As System.ServiceProcess.ServiceController = System.ServiceProcess.ServiceController.GetServices()

        Dim bSceyeService As Boolean = False
        ' Each status defaults to Stopped. It only matters when the matching b flag is True, and
        ' then it has already been overwritten with the real status.
        Dim sSceyeService As System.ServiceProcess.ServiceControllerStatus = ServiceProcess.ServiceControllerStatus.Stopped

        Dim bDcomLaunch As Boolean = False
        Dim sDcomLaunch As System.ServiceProcess.ServiceControllerStatus = ServiceProcess.ServiceControllerStatus.Stopped
        Dim bRpcSs As Boolean = False
        Dim sRpcSs As System.ServiceProcess.ServiceControllerStatus = ServiceProcess.ServiceControllerStatus.Stopped
        Dim bRpcEptMapper As Boolean = False
        Dim sRpcEptMapper As System.ServiceProcess.ServiceControllerStatus = ServiceProcess.ServiceControllerStatus.Stopped

        ' The ElseIf chain assigns each service to at most one slot. If several entries matched
        ' the same name, the last one in the enumeration would win.
        For Each entry As ServiceProcess.ServiceController In sclists
            'find sceye service
            If entry.DisplayName.Equals("sc_sceye_service", System.StringComparison.InvariantCultureIgnoreCase) Or entry.ServiceName.Equals("sc_sceye_service", System.StringComparison.InvariantCultureIgnoreCase) Then
                sSceyeService = entry.Status
                bSceyeService = True
            ElseIf entry.ServiceName.Equals("RpcSs", System.StringComparison.InvariantCultureIgnoreCase) Then
                bRpcSs = True
                sRpcSs = entry.Status
            ElseIf entry.ServiceName.Equals("DcomLaunch", System.StringComparison.InvariantCultureIgnoreCase) Then
                bDcomLaunch = True
                sDcomLaunch = entry.Status
            ElseIf entry.ServiceName.Equals("RpcEptMapper", System.StringComparison.InvariantCultureIgnoreCase) Then
                bRpcEptMapper = True
                sRpcEptMapper = entry.Status
            End If
        Next

        ' A stopped product service is reported as [undef] rather than [fail]. For the three
        ' system services below, not running counts as [fail].
        If bSceyeService = True Then
            If sSceyeService = ServiceProcess.ServiceControllerStatus.Running Then
                aTextbox.AppendText("      [1] Service entry found: [ok] Service running" + vbNewLine)
            Else
                aTextbox.AppendText("      [1] Service entry found: [undef] Service not running" + vbNewLine)
            End If
        Else
            aTextbox.AppendText("      [1] Service entry not found: [fail] no service configured" + vbNewLine)
        End If

        If bRpcSs = True Then
            If sRpcSs = ServiceProcess.ServiceControllerStatus.Running Then
                aTextbox.AppendText("      [2] RPC Service entry found: [ok] RPC Service running" + vbNewLine)
            Else
                aTextbox.AppendText("      [2] RPC Service entry found: [fail] RPC Service not running" + vbNewLine)
            End If
        Else
            aTextbox.AppendText("      [2] RPC Service entry not found: [fail] RPC service not configured" + vbNewLine)
        End If

        If bRpcEptMapper = True Then
            If sRpcEptMapper = ServiceProcess.ServiceControllerStatus.Running Then
                aTextbox.AppendText("      [3] RPC Endpoint Mapper Service entry found: [ok] RPC Endpoint Mapper Service running" + vbNewLine)
            Else
                aTextbox.AppendText("      [3] RPC Endpoint Mapper Service entry found: [fail] RPC Endpoint Mapper Service not running" + vbNewLine)
            End If
        Else
            aTextbox.AppendText("      [3] RPC Endpoint Mapper Service entry not found: [fail] RPC Endpoint Mapper Service not configured" + vbNewLine)
        End If

        If bDcomLaunch = True Then
            If sDcomLaunch = ServiceProcess.ServiceControllerStatus.Running Then
                aTextbox.AppendText("      [4] DCOM-Server-Prozessstart Service entry found: [ok] DCOM-Server-Prozessstart Service running" + vbNewLine)
            Else
                aTextbox.AppendText("      [4] DCOM-Server-Prozessstart Service entry found: [fail] DCOM-Server-Prozessstart Service not running" + vbNewLine)
            End If
        Else
            aTextbox.AppendText("      [4] DCOM-Server-Prozessstart Service entry not found: [fail] DCOM-Server-Prozessstart Service not configured" + vbNewLine)
        End If

        aTextbox.AppendText(vbNewLine)


        TestInstallation_CheckServiceEntry = bTestOK

    End Function
    ''' <summary>
    ''' Runs two COM-related checks: a native call into CheckComponents.dll for the service (line
    ''' [1]) and a late-bound call into a control assembly (line [2]).
    ''' </summary>
    Public Shared Function TestInstallation_CheckCOMObjects(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean
        Dim bTestOK As Boolean = False

        aTextbox.AppendText("[009] Test COM objects" + vbNewLine)

        CheckService(aTextbox)
        CheckOCX(aTextbox)

        aTextbox.AppendText(vbNewLine)

        TestInstallation_CheckCOMObjects = bTestOK

    End Function

    ''' <summary>
    ''' Binds to the native export check_service with the cdecl convention and Unicode strings. The
    ''' StringBuilder is marshalled as a writable wide-character buffer, and the Int32 tells the
    ''' native side how many characters it may write. Windows must be able to find the DLL through
    ''' its normal search order when the method is first called.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("CheckComponents.dll", EntryPoint:="check_service", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Unicode, SetLastError:=True, CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Private Shared Function DLL_check_service(ByVal strResultMessage As System.Text.StringBuilder, ByVal iMaxBufferSize_ResultMessage As Int32) As Int32
    End Function

    ''' <summary>
    ''' Calls the native check, which fills a message buffer and returns an Int32. A negative result
    ''' is reported as [fail], and zero or above as [ok]. In both cases the native message text is
    ''' appended.
    ''' </summary>
    Private Shared Function CheckService(ByRef aTextbox As RichTextBox)
        Dim iResult As Int32
        Dim bTestOK As Boolean = False
        ' The capacity of 1024 and the size passed on the next line must stay equal, so that the
        ' native code never writes past the buffer.
        Dim strResult As System.Text.StringBuilder = New System.Text.StringBuilder(1024)
        iResult = DLL_check_service(strResult, 1024)
        If iResult < 0 Then
            aTextbox.AppendText("      [1] Sceye service: [fail]: " + strResult.ToString)
            bTestOK = False
        Else
            aTextbox.AppendText("      [1] Sceye service: [ok]: " + strResult.ToString)
            bTestOK = True
        End If
        aTextbox.AppendText(vbNewLine)

        Return bTestOK
    End Function

    ''' <summary>
    ''' Loads the control assembly by its full strong name, finds the type named CamControl, creates
    ''' an instance and calls GetCameraDetails through late binding. Any exception along the way,
    ''' including a failed load, becomes a [fail] line.
    ''' </summary>
    Private Shared Function CheckOCX(ByRef aTextbox As RichTextBox) As Boolean
        Dim bTestOK As Boolean = False

        Try
            Dim m As System.Reflection.MethodInfo() = Nothing
            Dim o As Object = Nothing
            Dim aAssembly As System.Reflection.Assembly
            ' Assembly.Load with a full display name resolves only an assembly whose name,
            ' version, culture and public key token all match, looked up in the GAC or the
            ' application's probing paths.
            aAssembly = System.Reflection.Assembly.Load("sceye_menucam2, Version=1.0.0.0, Culture=neutral,PublicKeyToken=18c4a4b38157a32f")
            ' GetTypes can throw if any type in the assembly fails to load. That exception is
            ' caught below like any other failure.
            For Each aTypesCurrent As Type In aAssembly.GetTypes()
                If (aTypesCurrent.Name = "CamControl") Then
                    ' Load the type and grab the public methods
                    m = aTypesCurrent.GetMethods(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Static)
                    ' Activator.CreateInstance needs a public parameterless constructor on
                    ' CamControl. Only the first type with that name is used.
                    o = Activator.CreateInstance(aTypesCurrent)
                    Exit For
                End If
            Next
            ' The -1 values are sentinels: if the call leaves a_LongX untouched, it stays negative
            ' and no [ok] line is written.
            Dim a_LongX As Int32 = -1
            Dim a_Width As Int32 = -1
            Dim a_Length As Int32 = -1
            ' This is a late-bound call on Object. VB passes the three variables by reference and
            ' copies the returned values back into them. If no CamControl type was found, o is
            ' still Nothing and the call throws, which the Catch reports.
            o.GetCameraDetails(a_LongX, a_Width, a_Length)

            If a_LongX >= 0 Then
                aTextbox.AppendText("      [2] Sceye OCX: [ok]: test ok" + vbNewLine)
            End If

        Catch ex As Exception
            ' ex.Message covers the load, reflection, construction and call failures alike. The
            ' exception type is not shown.
            aTextbox.AppendText("      [2] Sceye OCX: [fail]: Error during test: " + ex.Message + vbNewLine)
        End Try

        Return bTestOK

    End Function


    ''' <summary>
    ''' Reads the InstPath value under the product key in HKLM Software. It returns the path, or an
    ''' empty string together with a report line carrying the registry error message.
    ''' </summary>
    Private Shared Function TestInstallation_GetInstallPath(ByRef aTextbox As System.Windows.Forms.RichTextBox) As String
        Dim strInstallPath As String = ""
        Dim strError As String = ""

        ' The default "" is what callers test with Length > 0, so an empty registry value and a
        ' missing one look the same to them.
        strInstallPath = GetRegValue_HKLM("Software\Telratro\sceye6", "InstPath", "", strError)
        If strInstallPath.Length > 0 Then
            aTextbox.AppendText("      [1] GetInstallPath: " + strInstallPath + vbNewLine)
        Else
            aTextbox.AppendText("      [1] GetInstallPath: " + strError + vbNewLine)
        End If

        TestInstallation_GetInstallPath = strInstallPath
    End Function

    ''' <summary>
    ''' Reads the installed version string from the same key as the install path. The string is
    ''' later matched exactly against the versions known to the file-count table.
    ''' </summary>
    Private Shared Function TestInstallation_GetVersion(ByRef aTextbox As System.Windows.Forms.RichTextBox) As String
        Dim strProductVersion As String = ""
        Dim strError As String = ""

        strProductVersion = GetRegValue_HKLM("Software\Telratro\sceye6", "version", "", strError)
        If strProductVersion.Length > 0 Then
            aTextbox.AppendText("      [2] GetVersion: " + strProductVersion + vbNewLine)
        Else
            aTextbox.AppendText("      [2] GetVersion: " + strError + vbNewLine)
        End If
        TestInstallation_GetVersion = strProductVersion
    End Function

    ''' <summary>
    ''' Passes only if the registry install path names an existing directory. A path that points to
    ''' a file fails here.
    ''' </summary>
    Private Shared Function TestInstallation_CheckInstallPath(ByRef aTextbox As System.Windows.Forms.RichTextBox, ByVal strInstallPath As String) As Boolean
        Dim bTestOK As Boolean = False
        If IO.Directory.Exists(strInstallPath) Then
            aTextbox.AppendText("      [3] CheckInstallPath: [ok] Directory exists: " + strInstallPath + vbNewLine)
            bTestOK = True
        Else
            aTextbox.AppendText("      [3] CheckInstallPath: [fail] Install path not present: " + strInstallPath + vbNewLine)
        End If
        TestInstallation_CheckInstallPath = bTestOK

    End Function

    ''' <summary>
    ''' Checks seven fixed subfolders under the install path in a fixed order and reports only the
    ''' first one that is missing. It returns True only if all seven exist.
    ''' </summary>
    Private Shared Function TestInstallation_CheckSubfolders(ByRef aTextbox As System.Windows.Forms.RichTextBox, ByVal strInstallPath As String) As Boolean

        Dim bTestOK As Boolean = False

        ' Paths are built by plain concatenation, so an install path stored with a trailing
        ' backslash gives a doubled separator such as C:\p\\app, which Windows still resolves.
        If IO.Directory.Exists(strInstallPath + "\app") Then
            If IO.Directory.Exists(strInstallPath + "\components") Then
                If IO.Directory.Exists(strInstallPath + "\driver") Then
                    If IO.Directory.Exists(strInstallPath + "\RegisterApp") Then
                        If IO.Directory.Exists(strInstallPath + "\SceyeMonitor") Then
                            If IO.Directory.Exists(strInstallPath + "\tools") Then
                                If IO.Directory.Exists(strInstallPath + "\twain") Then
                                    bTestOK = True
                                    aTextbox.AppendText("      [4] CheckSubFolders: [ok] all 8 subfolders present")
                                Else
                                    aTextbox.AppendText("      [4] CheckSubFolders: [fail] twain path missing")
                                End If
                            Else
                                aTextbox.AppendText("      [4] CheckSubFolders: [fail] tools path missing")
                            End If
                        Else
                            aTextbox.AppendText("      [4] CheckSubFolders: [fail] SceyeMonitor path missing")
                        End If
                    Else
                        aTextbox.AppendText("      [4] CheckSubFolders: [fail] RegisterApp path missing")
                    End If
                Else
                    aTextbox.AppendText("      [4] CheckSubFolders: [fail] driver path missing")
                End If
            Else
                aTextbox.AppendText("      [4] CheckSubFolders: [fail] components path missing")
            End If
        Else
            aTextbox.AppendText("      [4] CheckSubFolders: [fail] app path missing")
        End If

        aTextbox.AppendText(vbNewLine)

        TestInstallation_CheckSubfolders = bTestOK
    End Function

    ''' <summary>
    ''' Compares the number of files directly inside each of the seven subfolders with the expected
    ''' counts for the installed version. It stops at the first folder whose count differs.
    ''' </summary>
    Private Shared Function TestInstallation_CheckFileCount(ByRef aTextbox As System.Windows.Forms.RichTextBox, ByVal strInstallPath As String, ByVal strVersion As String) As Boolean
        Dim iApp As Int32 = 0
        Dim iComp As Int32 = 0
        Dim iDrv As Int32 = 0
        Dim iReg As Int32 = 0
        Dim iSM As Int32 = 0
        Dim iTool As Int32 = 0
        Dim iTwain As Int32 = 0

        Dim bTestOK As Boolean = False

        ' Only "6.2.7" and "6.2.9" set expected counts, and both use the same values. For any
        ' other version every count stays 0, so the check passes only if all seven folders contain
        ' no files.
        Select Case strVersion
            Case "6.2.7"
                iApp = 86
                iComp = 50
                iDrv = 8
                iReg = 22
                iSM = 15
                iTool = 20
                iTwain = 10
            Case "6.2.9"
                iApp = 86
                iComp = 50
                iDrv = 8
                iReg = 22
                iSM = 15
                iTool = 20
                iTwain = 10
        End Select

        ' GetFiles without a pattern lists files at the top level only; files in deeper folders
        ' are not counted. For version 6.2.9, an app folder with 85 files fails here because 85 is
        ' not 86.
        If IO.Directory.GetFiles(strInstallPath + "\app").GetLength(0) = iApp Then
            If IO.Directory.GetFiles(strInstallPath + "\components").GetLength(0) = iComp Then
                If IO.Directory.GetFiles(strInstallPath + "\driver").GetLength(0) = iDrv Then
                    ' The lower-case folder names still match RegisterApp and SceyeMonitor because
                    ' Windows file paths are case-insensitive.
                    If IO.Directory.GetFiles(strInstallPath + "\registerapp").GetLength(0) = iReg Then
                        If IO.Directory.GetFiles(strInstallPath + "\sceyemonitor").GetLength(0) = iSM Then
                            If IO.Directory.GetFiles(strInstallPath + "\tools").GetLength(0) = iTool Then
                                If IO.Directory.GetFiles(strInstallPath + "\twain").GetLength(0) = iTwain Then
                                    aTextbox.AppendText("      [5] CheckFileCount: [ok] file count in all folders are ok")
                                    bTestOK = True
                                Else
                                    aTextbox.AppendText("      [5] CheckFileCount: [fail] wrong file number in twain folder")
                                End If
                            Else
                                aTextbox.AppendText("      [5] CheckFileCount: [fail] wrong file number in tools folder")
                            End If
                        Else
                            aTextbox.AppendText("      [5] CheckFileCount: [fail] wrong file number in sceyemonitor folder")
                        End If
                    Else
                        aTextbox.AppendText("      [5] CheckFileCount: [fail] wrong file number in registerapp folder")
                    End If
                Else
                    aTextbox.AppendText("      [5] CheckFileCount: [fail] wrong file number in driver folder")
                End If
            Else
                aTextbox.AppendText("      [5] CheckFileCount: [fail] wrong file number in components folder")
            End If
        Else
            aTextbox.AppendText("      [5] CheckFileCount: [fail] wrong file number in app folder")
        End If

        aTextbox.AppendText(vbNewLine)

        TestInstallation_CheckFileCount = bTestOK
    End Function

    ''' <summary>
    ''' Treats the 2008 x86 C++ runtime as present when its Windows Installer product key has a
    ''' ProductName value. The reported version text is that ProductName string.
    ''' </summary>
    Private Shared Function TestInstallation_CheckCppRuntime_2008_x86(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean
        Dim bTestOK As Boolean = False
        Dim strError As String = ""
        Dim strProductName As String = ""
        '[2008]
        'Version = 9.0.30729
        'RegNameKey = 6E815EB96CCE9A53884E7857C57002F0
        'RegPath = Software\Classes\Installer\Products\6E815EB96CCE9A53884E7857C57002F0
        strProductName = GetRegValue_HKLM("Software\Classes\Installer\Products\6E815EB96CCE9A53884E7857C57002F0", "ProductName", "", strError)
        ' Any non-empty ProductName counts as found; the version inside it is not compared with
        ' anything.
        If strProductName.Length > 0 Then
            aTextbox.AppendText("      [1] Microsoft C++ Runtime 2008: [ok] found version " + strProductName)
            bTestOK = True
        Else
            ' A missing entry is reported as [undef], not [fail], because the runtime may be
            ' registered under a different product key.
            aTextbox.AppendText("      [1] Microsoft C++ Runtime 2008: [undef] not found in registry")
        End If
        aTextbox.AppendText(vbNewLine)

        TestInstallation_CheckCppRuntime_2008_x86 = bTestOK
    End Function

    ''' <summary>
    ''' Does the same lookup as the 2008 check, using the product key of the 2010 x86 runtime.
    ''' </summary>
    Private Shared Function TestInstallation_CheckCppRuntime_2010_x86(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean
        Dim bTestOK As Boolean = False
        '[2010]
        'Version = 10.0.30319
        'RegNameKey = 1D5E3C0FEDA1E123187686FED06E995A
        'RegPath = software\classes\installer\products\1D5E3C0FEDA1E123187686FED06E995A
        Dim strError As String = ""
        Dim strProductName As String = ""
        strProductName = GetRegValue_HKLM("Software\Classes\Installer\Products\1D5E3C0FEDA1E123187686FED06E995A", "ProductName", "", strError)

        If strProductName.Length > 0 Then
            aTextbox.AppendText("      [2] Microsoft C++ Runtime 2010: [ok] found version " + strProductName)
            bTestOK = True
        Else
            aTextbox.AppendText("      [2] Microsoft C++ Runtime 2010: [undef] not found in registry")
        End If
        aTextbox.AppendText(vbNewLine)

        TestInstallation_CheckCppRuntime_2010_x86 = bTestOK
    End Function

    ''' <summary>
    ''' Reads the .NET 2.0 setup key: Install says whether it is present and SP gives the service
    ''' pack level. It writes one line for Install = "1" with SP 0, 1 or 2, and a [fail] line
    ''' otherwise.
    ''' </summary>
    Private Shared Function TestInstallation_CheckDotNetRuntime_2(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean
        Dim bTestOK As Boolean = False
        Dim strError As String = ""

        'version 2.0.50727
        'SP2
        Dim strDotNetInstall As String = ""
        Dim strDotNetSP As String = ""

        ' Install is normally a DWORD. GetRegValue_HKLM's conversion turns a DWORD 1 into the text
        ' "1", which the comparison below relies on.
        strDotNetInstall = GetRegValue_HKLM("Software\Microsoft\NET Framework Setup\NDP\v2.0.50727", "Install", "", strError)
        ' The default "0" means a missing SP value is reported as the base version without a
        ' service pack.
        strDotNetSP = GetRegValue_HKLM("Software\Microsoft\NET Framework Setup\NDP\v2.0.50727", "SP", "0", strError)

        If strDotNetInstall.Length > 0 Then
            If strDotNetInstall = "1" Then
                ' An SP value outside 0–2, for example "3", matches no Case, so only the trailing
                ' newline is written for this check.
                Select Case strDotNetSP
                    Case "0"
                        aTextbox.AppendText("      [1] Microsoft .Net 2 [ok] installed Version 2")
                    Case "1"
                        aTextbox.AppendText("      [1] Microsoft .Net 2 [ok] installed Version 2 SP 1")
                    Case "2"
                        aTextbox.AppendText("      [1] Microsoft .Net 2 [ok] installed Version 2 SP 2")
                End Select
            Else
                aTextbox.AppendText("      [1] Microsoft .Net 2 [fail] not installed")
            End If
        Else
            aTextbox.AppendText("      [1] Microsoft .Net 2 [fail] not installed")
        End If

        aTextbox.AppendText(vbNewLine)

        TestInstallation_CheckDotNetRuntime_2 = bTestOK
    End Function

    ''' <summary>
    ''' Does the same check as the 2.0 method, for the v3.0 setup key. It recognises service packs 0
    ''' to 2.
    ''' </summary>
    Private Shared Function TestInstallation_CheckDotNetRuntime_3(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean
        Dim bTestOK As Boolean = False
        Dim strError As String = ""

        'version 3.0
        'SP2
        Dim strDotNetInstall As String = ""
        Dim strDotNetSP As String = ""

        strDotNetInstall = GetRegValue_HKLM("Software\Microsoft\NET Framework Setup\NDP\v3.0", "Install", "", strError)
        strDotNetSP = GetRegValue_HKLM("Software\Microsoft\NET Framework Setup\NDP\v3.0", "SP", "0", strError)

        If strDotNetInstall.Length > 0 Then
            If strDotNetInstall = "1" Then
                Select Case strDotNetSP
                    Case "0"
                        aTextbox.AppendText("      [2] Microsoft .Net 3 [ok] installed Version 3")
                    Case "1"
                        aTextbox.AppendText("      [2] Microsoft .Net 3 [ok] installed Version 3 SP 1")
                    Case "2"
                        aTextbox.AppendText("      [2] Microsoft .Net 3 [ok] installed Version 3 SP 2")
                End Select
            Else
                aTextbox.AppendText("      [2] Microsoft .Net 3 [fail] not installed")
            End If
        Else
            aTextbox.AppendText("      [2] Microsoft .Net 3 [fail] not installed")
        End If

        aTextbox.AppendText(vbNewLine)

        TestInstallation_CheckDotNetRuntime_3 = bTestOK
    End Function

    ''' <summary>
    ''' Does the same check for v3.5, but recognises only SP 0 and 1. Any other SP level writes
    ''' nothing but the newline.
    ''' </summary>
    Private Shared Function TestInstallation_CheckDotNetRuntime_35(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean
        Dim bTestOK As Boolean = False
        Dim strError As String = ""

        'version 3.5
        'SP1
        Dim strDotNetInstall As String = ""
        Dim strDotNetSP As String = ""

        strDotNetInstall = GetRegValue_HKLM("Software\Microsoft\NET Framework Setup\NDP\v3.5", "Install", "", strError)
        strDotNetSP = GetRegValue_HKLM("Software\Microsoft\NET Framework Setup\NDP\v3.5", "SP", "0", strError)

        If strDotNetInstall.Length > 0 Then
            If strDotNetInstall = "1" Then
                Select Case strDotNetSP
                    Case "0"
                        aTextbox.AppendText("      [3] Microsoft .Net 3.5 [ok] installed Version 3.5")
                    Case "1"
                        aTextbox.AppendText("      [3] Microsoft .Net 3.5 [ok] installed Version 3.5 SP 1")
                End Select
            Else
                aTextbox.AppendText("      [3] Microsoft .Net 3.5 [fail] not installed")
            End If
        Else
            aTextbox.AppendText("      [3] Microsoft .Net 3.5 [fail] not installed")
        End If

        aTextbox.AppendText(vbNewLine)

        TestInstallation_CheckDotNetRuntime_35 = bTestOK
    End Function

    ''' <summary>
    ''' .NET 4 has separate Client and Full setup keys. The check reads Install from both and
    ''' reports Full when it is set, otherwise Client, otherwise [fail].
    ''' </summary>
    Private Shared Function TestInstallation_CheckDotNetRuntime_4(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean
        Dim bTestOK As Boolean = False
        Dim strError As String = ""

        'version 4
        'full / client
        Dim strDotNetInstallClient As String = ""
        Dim strDotNetInstallFull As String = ""

        strDotNetInstallClient = GetRegValue_HKLM("Software\Microsoft\NET Framework Setup\NDP\v4\client", "Install", "", strError)
        strDotNetInstallFull = GetRegValue_HKLM("Software\Microsoft\NET Framework Setup\NDP\v4\full", "Install", "", strError)

        ' The outer test only asks whether either value exists. The inner tests then need the
        ' value to be exactly "1", so an Install of "0" falls through to [fail].
        If strDotNetInstallClient.Length > 0 Or strDotNetInstallFull.Length > 0 Then
            If strDotNetInstallFull = "1" Then
                aTextbox.AppendText("      [4] Microsoft .Net 4 [ok] installed Version 4 Full Profile")
            ElseIf strDotNetInstallClient = "1" Then
                aTextbox.AppendText("      [4] Microsoft .Net 4 [ok] installed Version 4 Client Profile")
            Else
                aTextbox.AppendText("      [4] Microsoft .Net 4 [fail] not installed")
            End If
        Else
            aTextbox.AppendText("      [4] Microsoft .Net 4 [fail] not installed")
        End If

        aTextbox.AppendText(vbNewLine)

        TestInstallation_CheckDotNetRuntime_4 = bTestOK
    End Function

    ''' <summary>
    ''' Checks that three working folders exist and that the process can create and delete a file in
    ''' each. Each folder gets one report line, written by Internal_TestFolder.
    ''' </summary>
    Public Shared Function TestWorkingDir(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean
        Dim bTestOK As Boolean = False

        'check config folder 1 set and accessible
        'check config folder 2 set, accessible +do we have access rights
        'check config folder 3 set, accessible +do we have access rights

        aTextbox.AppendText("[002] Test working directories" + vbNewLine)

        ' The three checks run independently, so a failure in the temp folder still lets the other
        ' two run.
        TestWorkingDir_UserTempFolder(aTextbox)
        TestWorkingDir_ProgramDataFolderService(aTextbox)
        TestWorkingDir_AppDataFolder(aTextbox)

        aTextbox.AppendText(vbNewLine)

        TestWorkingDir = bTestOK

    End Function

    ''' <summary>
    ''' Uses the TEMP environment variable of the current process as the folder path.
    ''' </summary>
    Private Shared Function TestWorkingDir_UserTempFolder(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean
        Dim bTestOK As Boolean = False

        Dim strPath As String = Environment.GetEnvironmentVariable("TEMP")
        bTestOK = Internal_TestFolder(aTextbox, strPath, "[1] user temp folder", "user temp folder")

        TestWorkingDir_UserTempFolder = bTestOK
    End Function

    ''' <summary>
    ''' Builds the service data folder from PROGRAMDATA. The product's subfolder must already exist,
    ''' because the test never creates folders.
    ''' </summary>
    Private Shared Function TestWorkingDir_ProgramDataFolderService(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean
        Dim bTestOK As Boolean = False
        Dim strPath As String = Environment.GetEnvironmentVariable("PROGRAMDATA") + "\Telratro\SceyeService"
        bTestOK = Internal_TestFolder(aTextbox, strPath, "[2] program data folder service", "program data folder service")

        TestWorkingDir_ProgramDataFolderService = bTestOK
    End Function

    ''' <summary>
    ''' Uses the APPDATA environment variable, which points to the roaming profile folder of the
    ''' user running this process.
    ''' </summary>
    Private Shared Function TestWorkingDir_AppDataFolder(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean
        Dim bTestOK As Boolean = False

        Dim strPath As String = Environment.GetEnvironmentVariable("APPDATA")
        bTestOK = Internal_TestFolder(aTextbox, strPath, "[3] appdata folder", "appdata folder")

        TestWorkingDir_AppDataFolder = bTestOK
    End Function

    ''' <summary>
    ''' Runs a write test on one folder: create a test file, confirm it exists, delete it.
    ''' strFolderTitle1 is the numbered prefix and strFolderTitle2 the wording inside the message.
    ''' It returns True only when all three steps succeed.
    ''' </summary>
    Private Shared Function Internal_TestFolder(ByRef aTextbox As System.Windows.Forms.RichTextBox, ByVal strFolder As String, ByVal strFolderTitle1 As String, ByVal strFolderTitle2 As String) As Boolean
        Dim bTestOK As Boolean = False
        ' A Nothing path means the environment variable was not defined, and an empty path means
        ' it was defined but empty. The two cases get different messages.
        If Not strFolder Is Nothing Then
            If strFolder.Length <> 0 Then
                If IO.Directory.Exists(strFolder) Then
                    'write test - create file then delete file again
                    Dim iErrorStep As Int32 = 0
                    ' iErrorStep records how far the sequence got before an exception. The empty
                    ' Catch deliberately turns any IO or permission error into the step number,
                    ' which the If chain below turns into a message.
                    Try
                        ' WriteAllText creates the file or overwrites an existing one with the
                        ' same name, so a test file left over from an earlier failed run does not
                        ' block this one.
                        System.IO.File.WriteAllText(strFolder + "\sceyetestfile.txt", "test content")
                        iErrorStep = 1
                        If IO.File.Exists(strFolder + "\sceyetestfile.txt") Then
                            iErrorStep = 2
                            IO.File.Delete(strFolder + "\sceyetestfile.txt")
                            iErrorStep = 3
                        End If

                    Catch ex As Exception
                    End Try

                    aTextbox.AppendText("      " + strFolderTitle1 + " ")
                    ' Step 0 means the write threw, 1 that the file was not visible after writing,
                    ' 2 that the delete threw, and 3 that everything succeeded. For example, a
                    ' read-only folder stops at 0 and is reported as "no write access".
                    If iErrorStep = 0 Then
                        aTextbox.AppendText("[fail] " + strFolderTitle2 + " no write access: " + strFolder)
                    ElseIf iErrorStep = 1 Then
                        aTextbox.AppendText("[fail] " + strFolderTitle2 + " test file doesn't exist: " + strFolder)
                    ElseIf iErrorStep = 2 Then
                        aTextbox.AppendText("[fail] " + strFolderTitle2 + " can't delete test file: " + strFolder)
                    ElseIf iErrorStep = 3 Then
                        aTextbox.AppendText("[ok] " + strFolderTitle2 + " exists and is writable: " + strFolder)
                        bTestOK = True
                    End If


                Else
                    aTextbox.AppendText("[fail] " + strFolderTitle2 + " does not exist: " + strFolder)
                End If
            Else
                aTextbox.AppendText("[fail] " + strFolderTitle2 + " variable empty")
            End If
        Else
            aTextbox.AppendText("[fail] " + strFolderTitle2 + " variable not defined")
        End If

        aTextbox.AppendText(vbNewLine)


        Internal_TestFolder = bTestOK
    End Function

    ''' <summary>
    ''' Checks the service's COM registration, then the file it points to, then the service's
    ''' dependency files in that file's folder.
    ''' </summary>
    Public Shared Function TestSceyeService(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean

        Dim bTestOK As Boolean = False
        aTextbox.AppendText("[004] Test Sceye Service" + vbNewLine)

        Dim strServicePath As String = ""
        ' The returned path comes from the TypeLib win32 entry. The file and dependency checks
        ' both work on that path.
        strServicePath = TestSceyeService_Registry(aTextbox)
        ' The dependency check runs only when the file exists, because it needs a real path
        ' containing a backslash to find its folder.
        If TestSceyeService_FileExists(aTextbox, strServicePath) Then
            TestSceyeService_DependenciesExist(aTextbox, strServicePath)
        End If

        aTextbox.AppendText(vbNewLine)

        TestSceyeService = bTestOK

    End Function
    ''' <summary>
    ''' Does for the main OCX what TestSceyeService does for the service: registry entries, then
    ''' file existence, then dependency files next to it.
    ''' </summary>
    Public Shared Function TestSceyeMainOCX(ByRef aTextbox As System.Windows.Forms.RichTextBox) As Boolean
        Dim bTestOK As Boolean = False
        aTextbox.AppendText("[003] Test Sceye main ocx" + vbNewLine)

        Dim strOCXPath As String = ""
        strOCXPath = TestSceyeMainOCX_Registry(aTextbox)
        If TestSceyeMainOCX_FileExists(aTextbox, strOCXPath) Then
            TestSceyeMainOCX_DependenciesExist(aTextbox, strOCXPath)
        End If

        aTextbox.AppendText(vbNewLine)

        TestSceyeMainOCX = bTestOK

    End Function

    ''' <summary>
    ''' Looks up the service's TypeLib, LocalServer32 class registration and AppID, and writes one
    ''' line for each. It returns the TypeLib win32 path, or "" if that entry is missing.
    ''' </summary>
    Private Shared Function TestSceyeService_Registry(ByRef aTextbox As System.Windows.Forms.RichTextBox) As String
        Dim strErr_TypeLib_path As String = ""
        Dim strErr_Clsid_path As String = ""
        Dim strErr_AppId_path As String = ""

        'try 32/64bit locations
        Dim strTypelib As String = GetRegValue_HKLM("Software\Classes\TypeLib\{AC0CD506-27BE-4635-9640-A83F6A4074DF}\1.0\0\win32", "", "", strErr_TypeLib_path)
        ' The class registration is looked up under the Wow6432Node view first, then under the
        ' plain path. This finds it whichever registry view the installer wrote to.
        Dim strClsid As String = GetRegValue_HKLM("Software\Classes\Wow6432Node\CLSID\{0E58AE98-3CD0-4BFC-9A72-2AA5562FFE49}\LocalServer32", "", "", strErr_Clsid_path)
        ' The error message is cleared before the second lookup. If both lookups fail, the
        ' reported message names the second path, not the first.
        If strClsid.Length = 0 Then
            strErr_Clsid_path = ""
            strClsid = GetRegValue_HKLM("Software\Classes\CLSID\{0E58AE98-3CD0-4BFC-9A72-2AA5562FFE49}\LocalServer32", "", "", strErr_Clsid_path)
        End If
        ' The AppID uses the same two-step lookup. An empty value name in the other lookups reads
        ' the key's default value, but here the named value AppID is read.
        Dim strAppId As String = GetRegValue_HKLM("SOFTWARE\Wow6432Node\Classes\AppID\SC_sceye_service.EXE", "AppID", "", strErr_AppId_path)
        If strAppId.Length = 0 Then
            strErr_AppId_path = ""
            strAppId = GetRegValue_HKLM("SOFTWARE\Classes\AppID\SC_sceye_service.EXE", "AppID", "", strErr_AppId_path)
        End If

        If strTypelib.Length = 0 Then
            aTextbox.AppendText("      [1] Typelib entry [fail] entry not found: " + strErr_TypeLib_path)
        Else
            aTextbox.AppendText("      [1] Typelib entry [ok] entry found: " + strTypelib)
        End If
        aTextbox.AppendText(vbNewLine)
        If strClsid.Length = 0 Then
            aTextbox.AppendText("      [2] ClassID entry [fail] entry not found: " + strErr_Clsid_path)
        Else
            aTextbox.AppendText("      [2] ClassID entry [ok] entry found: " + strClsid)
        End If
        aTextbox.AppendText(vbNewLine)
        If strAppId.Length = 0 Then
            aTextbox.AppendText("      [3] AppID entry [fail] entry not found: " + strErr_AppId_path)
        Else
            aTextbox.AppendText("      [3] AppID entry [ok] entry found: " + strAppId)
        End If
        aTextbox.AppendText(vbNewLine)

        ' Only the TypeLib path is returned. The class and AppID results affect the report and
        ' nothing else.
        Return strTypelib
    End Function


    ''' <summary>
    ''' Checks the OCX's TypeLib, InprocServer32 class registration and property-page class
    ''' registration, using the same pattern as TestSceyeService_Registry. It returns the TypeLib
    ''' win32 path.
    ''' </summary>
    Private Shared Function TestSceyeMainOCX_Registry(ByRef aTextbox As System.Windows.Forms.RichTextBox) As String
        Dim strErr_TypeLib_path As String = ""
        Dim strErr_Clsid_path As String = ""
        Dim strErr_Proppage_path As String = ""

        'try 32/64bit locations
        Dim strTypelib As String = GetRegValue_HKLM("Software\Classes\TypeLib\{144BDA6D-5660-4E50-98F1-787CB755A57D}\1.0\0\win32", "", "", strErr_TypeLib_path)
        ' InprocServer32 is the in-process server registration. The Wow6432Node location is tried
        ' first, then the plain location.
        Dim strClsid As String = GetRegValue_HKLM("Software\Classes\Wow6432Node\CLSID\{C237BBC6-2FB2-445E-A9DB-B40D2BCAD38A}\InprocServer32", "", "", strErr_Clsid_path)
        If strClsid.Length = 0 Then
            strErr_Clsid_path = ""
            strClsid = GetRegValue_HKLM("Software\Classes\CLSID\{C237BBC6-2FB2-445E-A9DB-B40D2BCAD38A}\InprocServer32", "", "", strErr_Clsid_path)
        End If

        ' The property-page class has its own class ID and uses the same two-location fallback,
        ' with its own error variable.
        Dim strPropertyPage As String = GetRegValue_HKLM("SOFTWARE\Wow6432Node\Classes\CLSID\{DF5FA10B-DF2F-4AF7-A225-334BF37CB7D1}\InprocServer32", "", "", strErr_Proppage_path)
        If strPropertyPage.Length = 0 Then
            strErr_Proppage_path = ""
            strPropertyPage = GetRegValue_HKLM("SOFTWARE\Classes\CLSID\{DF5FA10B-DF2F-4AF7-A225-334BF37CB7D1}\InprocServer32", "", "", strErr_Proppage_path)
        End If

        If strTypelib.Length = 0 Then
            aTextbox.AppendText("      [1] Typelib entry [fail] entry not found: " + strErr_TypeLib_path)
        Else
            aTextbox.AppendText("      [1] Typelib entry [ok] entry found: " + strTypelib)
        End If
        aTextbox.AppendText(vbNewLine)
        If strClsid.Length = 0 Then
            aTextbox.AppendText("      [2] ClassID entry [fail] entry not found: " + strErr_Clsid_path)
        Else
            aTextbox.AppendText("      [2] ClassID entry [ok] entry found: " + strClsid)
        End If
        aTextbox.AppendText(vbNewLine)
        If strPropertyPage.Length = 0 Then
            aTextbox.AppendText("      [3] PropertyPage entry [fail] entry not found: " + strErr_Proppage_path)
        Else
            aTextbox.AppendText("      [3] PropertyPage entry [ok] entry found: " + strPropertyPage)
        End If
        aTextbox.AppendText(vbNewLine)

        ' An empty return value makes TestSceyeMainOCX_FileExists report "path empty", and the
        ' dependency check is then skipped.
        Return strTypelib
    End Function

    ''' <summary>
    ''' Passes only when the path is non-empty and names an existing file. A directory path fails,
    ''' because File.Exists returns False for directories.
    ''' </summary>
    Private Shared Function TestSceyeService_FileExists(ByRef aTextbox As System.Windows.Forms.RichTextBox, ByVal strServicePath As String) As Boolean
        Dim bTestOK As Boolean = False

        If strServicePath.Length > 0 Then
            If System.IO.File.Exists(strServicePath) Then
                aTextbox.AppendText("      [4] Sceye Service file exists: [ok] file exists: " + strServicePath)
                bTestOK = True
            Else
                aTextbox.AppendText("      [4] Sceye Service file exists: [fail] file doesn't exist: " + strServicePath)
            End If
        Else
            aTextbox.AppendText("      [4] Sceye Service file exists: [fail] path empty")
        End If
        aTextbox.AppendText(vbNewLine)


        TestSceyeService_FileExists = bTestOK
    End Function

    ''' <summary>
    ''' Does the same existence check as the service version, with OCX wording. Its result decides
    ''' whether the dependency check runs.
    ''' </summary>
    Private Shared Function TestSceyeMainOCX_FileExists(ByRef aTextbox As System.Windows.Forms.RichTextBox, ByVal strOCXPath As String) As Boolean
        Dim bTestOK As Boolean = False

        If strOCXPath.Length > 0 Then
            If System.IO.File.Exists(strOCXPath) Then
                aTextbox.AppendText("      [4] OCX file exists: [ok] file exists: " + strOCXPath)
                bTestOK = True
            Else
                aTextbox.AppendText("      [4] OCX file exists: [fail] file doesn't exist: " + strOCXPath)
            End If
        Else
            aTextbox.AppendText("      [4] OCX file exists: [fail] path empty")
        End If
        aTextbox.AppendText(vbNewLine)


        TestSceyeMainOCX_FileExists = bTestOK
    End Function

    ''' <summary>
    ''' Checks that a fixed list of DLLs sits in the same folder as the OCX, and writes one [fail]
    ''' line per missing file. It returns True only if none is missing.
    ''' </summary>
    Private Shared Function TestSceyeMainOCX_DependenciesExist(ByRef aTextbox As System.Windows.Forms.RichTextBox, ByVal strOCXPath As String) As Boolean

        Dim bTestOK As Boolean = False

        ' The folder is everything before the last backslash; for example C:\p\app\x.ocx gives
        ' C:\p\app. A path without any backslash would make Substring throw, and the caller avoids
        ' that by calling this only after File.Exists succeeded.
        Dim strOCXFolder As String = strOCXPath.Substring(0, strOCXPath.LastIndexOf("\"))
        ' All three sets of numbered library versions are required together. A folder holding only
        ' one set still fails for each of the others.
        Dim lstFiles As List(Of String) = New List(Of String)

        'dependencies
        lstFiles.Add("opencv_core231.dll")
        lstFiles.Add("opencv_imgproc231.dll")
        lstFiles.Add("opencv_highgui231.dll")
        lstFiles.Add("opencv_core243.dll")
        lstFiles.Add("opencv_imgproc243.dll")
        lstFiles.Add("opencv_highgui243.dll")
        lstFiles.Add("opencv_core249.dll")
        lstFiles.Add("opencv_imgproc249.dll")
        lstFiles.Add("opencv_highgui249.dll")
        lstFiles.Add("SCLogfile.dll")
        lstFiles.Add("Jpeg62.dll")
        lstFiles.Add("SCGraphicToolbox.dll")
        lstFiles.Add("SCGraphic.dll")
        lstFiles.Add("libtiff.dll")
        lstFiles.Add("tbb.dll")

        ' This guard catches a path whose only backslash is the first character, which leaves an
        ' empty folder string.
        If strOCXFolder.Length > 0 Then
            If IO.Directory.Exists(strOCXFolder) = True Then
                Dim bErrorFound As Boolean = False
                ' Every missing file is listed before the summary is decided, in the same way as
                ' in the system32 check.
                For Each strFileName As String In lstFiles
                    If IO.File.Exists(strOCXFolder + "\" + strFileName) = False Then
                        aTextbox.AppendText("      [5] file dependencies: [fail] " + strFileName + " missing" + vbNewLine)
                        bErrorFound = True
                    End If
                Next
                If bErrorFound = False Then
                    aTextbox.AppendText("      [5] file dependencies: [ok] all files are present")
                    bTestOK = True
                End If
            Else
                aTextbox.AppendText("      [5] file dependencies: [fail] folder doesn't exist: " + strOCXFolder)
            End If
        Else
            aTextbox.AppendText("      [5] file dependencies: [fail] folder empty: " + strOCXPath)
        End If
        aTextbox.AppendText(vbNewLine)

        TestSceyeMainOCX_DependenciesExist = bTestOK
    End Function

    ''' <summary>
    ''' Checks the service's dependency list in the folder of the service path. It works like the
    ''' OCX dependency check, with a different file list.
    ''' </summary>
    Private Shared Function TestSceyeService_DependenciesExist(ByRef aTextbox As System.Windows.Forms.RichTextBox, ByVal strServicePath As String) As Boolean

        Dim bTestOK As Boolean = False

        ' The folder is found by the same last-backslash split as in the OCX version, so it has
        ' the same need for a path that contains a backslash.
        Dim strServiceFolder As String = strServicePath.Substring(0, strServicePath.LastIndexOf("\"))
        ' Besides shared graphics and imaging DLLs, the list holds device-specific DLLs and two
        ' .dhs data files. Every file must be present for [ok].
        Dim lstFiles As List(Of String) = New List(Of String)

        'dependencies
        lstFiles.Add("opencv_imgproc249.dll")
        lstFiles.Add("opencv_highgui249.dll")

        lstFiles.Add("SCLogfile.dll")
        lstFiles.Add("Jpeg62.dll")
        lstFiles.Add("SCGraphicToolbox.dll")
        lstFiles.Add("SCGraphic.dll")
        lstFiles.Add("libtiff.dll")

        lstFiles.Add("dfpd.dll")
        lstFiles.Add("dfpdusb.dll")
        lstFiles.Add("dsceyefw.dll")
        lstFiles.Add("dusbfwloader.dll")
        lstFiles.Add("DFpd.01040101.dhs")
        lstFiles.Add("DFpd.01040102.dhs")
        lstFiles.Add("DTKBarReader.dll")

        If strServiceFolder.Length > 0 Then
            If IO.Directory.Exists(strServiceFolder) = True Then
                Dim bErrorFound As Boolean = False
                For Each strFileName As String In lstFiles
                    If IO.File.Exists(strServiceFolder + "\" + strFileName) = False Then
                        aTextbox.AppendText("      [5] file dependencies: [fail] " + strFileName + " missing" + vbNewLine)
                        bErrorFound = True
                    End If
                Next
                If bErrorFound = False Then
                    aTextbox.AppendText("      [5] file dependencies: [ok] all files are present")
                    bTestOK = True
                End If
            Else
                aTextbox.AppendText("      [5] file dependencies: [fail] folder doesn't exist: " + strServiceFolder)
            End If
        Else
            aTextbox.AppendText("      [5] file dependencies: [fail] folder empty: " + strServicePath)
        End If
        aTextbox.AppendText(vbNewLine)

        TestSceyeService_DependenciesExist = bTestOK
    End Function

    ''' <summary>
    ''' returns strDefaultValue if value not found
    ''' </summary>
    ''' <param name="strPath"></param>
    ''' <param name="strKey"></param>
    ''' <param name="strDefaultValue"></param>
    ''' <param name="strMessage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetRegValue_HKLM(ByVal strPath As String, ByVal strKey As String, ByVal strDefaultValue As String, ByRef strMessage As String) As String
        ' The key is opened read-only. A missing key or value yields strDefaultValue plus a
        ' message naming what was absent. strMessage is cleared first, so it only ever describes
        ' this call. An empty strKey reads the key's unnamed default value, which the TypeLib and
        ' CLSID lookups rely on.
        Dim strValue As String = strDefaultValue
        ' Clearing strMessage first means a successful call leaves it empty, even when the caller
        ' passes in the text left by a previous call.
        strMessage = ""
        Dim rkey As Microsoft.Win32.RegistryKey
        ' The second argument, False, opens the key read-only, so the check never needs write
        ' rights on HKLM.
        rkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strPath, False)
        If rkey IsNot Nothing Then
            ' GetValue returns Nothing when the named value does not exist. An existing but empty
            ' string value returns "", and callers then treat it as not found.
            Dim oValue As Object = rkey.GetValue(strKey)
            If oValue IsNot Nothing Then
                ' The CType conversion turns DWORD values into their decimal text, for example 1
                ' into "1". A binary or multi-string value cannot be converted and would throw
                ' here.
                strValue = CType(oValue, String)
            Else
                strMessage = "[FAIL] Registry key not present: " + strKey
            End If
            rkey.Close()
        Else
            strMessage = "[FAIL] Registry path not present: [HKLM]\" + strPath
        End If
        Return strValue
    End Function


    ''' <summary>
    ''' returns strDefaultValue if value not found
    ''' </summary>
    ''' <param name="strPath"></param>
    ''' <param name="strKey"></param>
    ''' <param name="strDefaultValue"></param>
    ''' <param name="strMessage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetRegValue_HKCR(ByVal strPath As String, ByVal strKey As String, ByVal strDefaultValue As String, ByRef strMessage As String) As String
        ' Works the same way as GetRegValue_HKLM, but reads from HKEY_CLASSES_ROOT. That view
        ' merges the machine-wide and per-user class registrations.
        Dim strValue As String = strDefaultValue
        strMessage = ""
        Dim rkey As Microsoft.Win32.RegistryKey
        ' The path is relative to the classes root, so it starts directly with, for example,
        ' CLSID\ and has no Software\Classes prefix.
        rkey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(strPath, False)
        If rkey IsNot Nothing Then
            Dim oValue As Object = rkey.GetValue(strKey)
            If oValue IsNot Nothing Then
                ' The same conversion rule applies as in the HKLM version: string and DWORD values
                ' become text, and other kinds throw.
                strValue = CType(oValue, String)
            Else
                strMessage = "[FAIL] Registry key not present: " + strKey
            End If
            rkey.Close()
        Else
            strMessage = "[FAIL] Registry path not present: [HKCR]\" + strPath
        End If
        Return strValue
    End Function


End Class
