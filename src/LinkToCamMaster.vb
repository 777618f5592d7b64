' Connects to a running instance of the external tool behind CAMMaster.ToolClass. StartCAM
' restores the tool's window, reads its process ID and passes it to LinkUp, which tries to bring
' that process to the foreground. If that fails, the process is killed and restarted from the same
' executable, and StartCAM replaces its ToolClass object when the returned ID differs. Errors are
' shown in message boxes and not thrown.
Imports System.Windows.Forms

Class LinkToCAMMaster
    Private CAM As New CAMMaster.ToolClass
    Private IsTrue As Integer = 1
    Private IsFalse As Integer = 0

    'Private members
    Private intCAMProcessID As Integer = 0

    Friend Function StartCAM() As CAMMaster.ToolClass
        CAM.Minimize(IsFalse)
        intCAMProcessID = CAM.GetProcessID()
        Try
            Dim objLinkToCAMMaster As New LinkToCAMMaster
            Dim intLinkedCAMProcessID As Integer = objLinkToCAMMaster.LinkUp(intCAMProcessID)
            ' A different ID means the process was replaced or the restart failed with -1, so a
            ' new ToolClass object is created.
            If intLinkedCAMProcessID <> intCAMProcessID Then
                CAM = New CAMMaster.ToolClass
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return CAM
    End Function

    Friend Function LinkUp(intDesiredCAMMasterID As Integer) As Integer
        Dim intActiveCAMMasterID As Integer = -1
        Try
            ' AppActivate throws if it cannot activate a window for this process ID. On success
            ' the original ID is returned unchanged.
            AppActivate(intDesiredCAMMasterID)
            Return intDesiredCAMMasterID
        Catch ex As Exception
            intActiveCAMMasterID = KillCAMMasterAndStartNew(intDesiredCAMMasterID)
        End Try

        Try
            AppActivate(intActiveCAMMasterID)
        Catch ex As Exception
            MessageBox.Show("Unable to link to CAMMaster. Please contact TeldeVan Technical Support")
        End Try

        Return intActiveCAMMasterID
    End Function

    Private Function KillCAMMasterAndStartNew(intCAMID As Integer) As Integer
        Dim intNewCAMID As Integer = -1
        Dim strCAMName As String = ""
        Try
            ' A process that has already exited can't be found, and -1 is returned.
            Dim procCAM As Process = Process.GetProcessById(intCAMID)
            ' The executable path is read before Kill so that the replacement starts from the same
            ' file.
            strCAMName = procCAM.MainModule.FileName
            procCAM.Kill()
            procCAM.Dispose()
            Dim procNewCAM As Process = Process.Start(strCAMName)
            If procNewCAM IsNot Nothing Then
                intNewCAMID = procNewCAM.Id
                ' The caller activates the new tool, which it can do only once its window takes input.
                procNewCAM.WaitForInputIdle()
                procNewCAM.Dispose()
            End If
        Catch exFindCAM As Exception
            MessageBox.Show(exFindCAM.Message)
        End Try

        Return intNewCAMID
    End Function
End Class
