' Stand-in for DVD Profiler itself: the host program can't be had here. Selecting a profile in it
' is only shown as a message with the ID that was handed in. Compiled into CastCrewQuery.
Imports System.Windows

Public Class clsProfiler
    Public Shared Sub SelectProfile(Id As String)
        MessageBox.Show($"Select profile {Id} in DVD Profiler")
    End Sub
End Class
