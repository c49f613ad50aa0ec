' Stand-in for the camera control sceye_menucam2, a device this machine lacks, with only what the
' [009] check calls: GetCameraDetails sets the stand-in camera's fixed details.
Public Class CamControl

    Public Function GetCameraDetails(ByRef LongX As Integer, ByRef Width As Integer, ByRef Length As Integer) As Integer
        LongX = 2592
        Width = 1944
        Length = 297
        Return 0
    End Function

End Class
