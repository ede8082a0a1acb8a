Imports ProfilerData

''' <summary>
''' Drives the Profiler program through the command in clsSettings.Command, with the arguments
''' "edit ID" or "select ID".
''' </summary>
Public Class clsProfiler

    Private Shared m_EditProcess As Process
    Private Shared m_EditID As String

    ''' <summary>
    ''' What was last asked of the Profiler program, shown in the trace line.
    ''' </summary>
    Public Shared Property txtMessage As String = String.Empty

    Public Shared Sub EditProfile(ID As String)
        m_EditProcess = Run("edit", ID)
        m_EditID = ID
    End Sub

    Public Shared Sub SelectProfile(ID As String)
        Run("select", ID)
    End Sub

    ''' <summary>
    ''' True while the edit started for this profile is still running.
    ''' </summary>
    Friend Shared Function IsEditing(ID As String) As Boolean
        Return m_EditProcess IsNot Nothing AndAlso ID = m_EditID AndAlso Not m_EditProcess.HasExited
    End Function

    Private Shared Function Run(Verb As String, ID As String) As Process
        Try
            Dim Started = Process.Start(clsSettings.Command, $"{Verb} {ID}")
            txtMessage = $"{Verb} {ID}: {clsSettings.Command}"
            Return Started
        Catch ex As Exception
            txtMessage = $"{Verb} {ID} failed: {ex.Message}"
            Return Nothing
        End Try
    End Function

End Class

''' <summary>
''' The Profiler program's edit window, started by clsProfiler.EditProfile.
''' </summary>
Public Class clsEditWindow

    Public Shared Function IsOpen(Profile As clsProfile) As Boolean
        Return Profile IsNot Nothing AndAlso clsProfiler.IsEditing(Profile.ID)
    End Function

End Class
