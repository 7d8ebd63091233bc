Imports System.Net

''' <summary>
''' Talks to HTTPJolie, the DVD Profiler plug-in that answers over HTTP, at the address in
''' clsSettings.
''' </summary>
Public Class clsJolie
    Private Shared Function Address(Request As String) As String
        Return $"http://{clsSettings.IpAddress}:{clsSettings.PortNum}/{Request}"
    End Function

    ''' <summary>
    ''' Asks HTTPJolie for its version
    ''' </summary>
    ''' <returns>The version it answers, 0.0 when it can't be reached</returns>
    Public Shared Function Ping() As Version
        Try
            Using client As New WebClient()
                Return Version.Parse(client.DownloadString(Address("version")).Trim)
            End Using
        Catch ex As Exception
            ' Not reachable is an answer here, not an error to show.
            Return New Version(0, 0)
        End Try
    End Function

    ''' <summary>
    ''' Asks HTTPJolie to select the profile in DVD Profiler
    ''' </summary>
    Public Shared Sub SelectProfile(Id As String)
        Try
            Using client As New WebClient()
                client.DownloadString(Address("select?id=" & Uri.EscapeDataString(Id)))
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
