<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Base of the check tests: each test gets an empty HKLM (the folder of MONO_REGISTRY_PATH) and
''' its own temporary folder, and runs a check into a RichTextBox as frmMain does.
''' </summary>
Public MustInherit Class CheckTest
    Implements IDisposable

    Protected ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Protected Sub New()
        If Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH") Is Nothing Then
            Throw New InvalidOperationException("run with the README's test command: it sets MONO_REGISTRY_PATH")
        End If
        For Each strName As String In Registry.LocalMachine.GetSubKeyNames()
            Registry.LocalMachine.DeleteSubKeyTree(strName)
        Next
        Directory.CreateDirectory(Root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Root, True)
    End Sub

    ''' <summary>Runs the check into a new box and returns the box's lines.</summary>
    Protected Shared Function Report(ByVal check As Action(Of RichTextBox)) As String()
        Using box As New RichTextBox()
            check(box)
            Return box.Text.Replace(vbCr, "").Split(ChrW(10))
        End Using
    End Function

    ''' <summary>Creates the folder below Root with the named files and returns its path.</summary>
    Protected Function Files(ByVal strFolder As String, ByVal ParamArray names() As String) As String
        Dim strPath As String = Path.Combine(Root, strFolder)
        Directory.CreateDirectory(strPath)
        For Each strName As String In names
            File.WriteAllText(Path.Combine(strPath, strName), "")
        Next
        Return strPath
    End Function

    ''' <summary>The path as Windows writes it: backslashes.</summary>
    Protected Shared Function Win(ByVal strPath As String) As String
        Return strPath.Replace("/", "\")
    End Function

    Protected Shared Sub SetReg(ByVal strKey As String, ByVal strName As String, ByVal oValue As Object)
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(strKey)
            key.SetValue(strName, oValue)
        End Using
    End Sub

End Class
