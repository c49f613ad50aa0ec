Public Class frmMain

    ''' <summary>
    ''' Runs the nine checks into the report box in their numbered order. An exception that a check
    ''' leaves to its caller (e.g. a missing CheckComponents.dll) ends the run with one [fail] line.
    ''' </summary>
    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            clsSysCheck.TestInstallation(rtbReport)
            clsSysCheck.TestWorkingDir(rtbReport)
            clsSysCheck.TestSceyeMainOCX(rtbReport)
            clsSysCheck.TestSceyeService(rtbReport)
            clsSysCheck.TestInstallation_CheckCppRuntime(rtbReport)
            clsSysCheck.TestInstallation_CheckDotNetRuntime(rtbReport)
            clsSysCheck.TestInstallation_CheckSystem32(rtbReport)
            clsSysCheck.TestInstallation_CheckServiceEntry(rtbReport)
            clsSysCheck.TestInstallation_CheckCOMObjects(rtbReport)
        Catch ex As Exception
            rtbReport.AppendText("[fail] " + ex.Message + vbNewLine)
        End Try
    End Sub

End Class
