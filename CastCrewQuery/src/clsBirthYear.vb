Imports System.Net

Public Class clsBirthYear
    Private Const BirthYearFile As String = "http://versions.example/BirthYears.txt"

    ''' <summary>
    ''' Reads the reference list of names that carry a birth year, one a line
    ''' </summary>
    ''' <returns>Nothing if the list can't be read</returns>
    Public Shared Function GetBirthyearList() As List(Of String)
        Try
            Using client As New WebClient()
                client.Headers.Add("User-Agent: Other")
                Return client.DownloadString(BirthYearFile).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList
            End Using
        Catch ex As Exception
            ' UcCcQuery tells the user that the list could not be obtained.
            Return Nothing
        End Try
    End Function
End Class
