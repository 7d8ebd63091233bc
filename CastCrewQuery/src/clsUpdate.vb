' Checks a downloaded plain-text version list for a newer release of a program. The three
' CheckUpdate overloads each derive a program name and a three-part version string, from explicit
' arguments, an assembly's full name or the application info, and all end in the first overload.
' That overload rebuilds the shared dictionary through BuildDictionary, then lets NewExists decide
' whether the listed version is higher. The result is the listed version string, or an empty
' string when there is no network, no list, no entry, or no newer version.
Imports System.IO
Imports System.Net

Public Class clsUpdate
    Private Shared dict As Dictionary(Of String, String)
    Private Const VersionFile As String = "http://versions.example/Versions.txt"

    ''' <summary>
    ''' Check if the application has been updated
    ''' </summary>
    ''' <param name="ProgName"></param>
    ''' <param name="CurrentVersion"></param>
    ''' <returns>String.Empty if no update is found</returns>
    Public Shared Function CheckUpdate(ByVal ProgName As String, ByVal CurrentVersion As String) As String
        Try
            If Not System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() Then Return String.Empty
            If Not BuildDictionary() Then Return String.Empty
            If Not dict.ContainsKey(ProgName) Then Return String.Empty
            ' Identical strings skip the numeric comparison; a differing string may still be
            ' older, so NewExists decides.
            If dict(ProgName) = CurrentVersion Then Return String.Empty
            If Not NewExists(ProgName, CurrentVersion) Then Return String.Empty
            Return dict(ProgName)
        Catch ex As Exception
            clsError.ShowError(ex)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Check if the application has been updated
    ''' </summary>
    ''' <param name="assembly"></param>
    ''' <returns>String.Empty if no update is found</returns>
    Public Shared Function CheckUpdate(ByVal assembly As Reflection.Assembly) As String
        Dim NameParts() As String = assembly.FullName.Split(","c)
        Dim progname As String = NameParts(0)
        Dim VersionParts() As String = NameParts(1).Split("="c)(1).Split("."c)
        Dim version As String = String.Join(".", {VersionParts(0), VersionParts(1), VersionParts(2)})

        Return CheckUpdate(progname, version)
    End Function

    ''' <summary>
    ''' Check if the application has been updated
    ''' </summary>
    ''' <returns>String.Empty if no update is found</returns>
    Public Shared Function CheckUpdate() As String
        Dim v As Version = My.Application.Info.Version
        ' Build fills the third part, and the revision is left out, as in the assembly overload.
        Dim currentVer As String = String.Format("{0}.{1}.{2}", v.Major, v.Minor, v.Build)

        Return CheckUpdate(My.Application.Info.ProductName, currentVer)
    End Function

    Private Shared Function BuildDictionary() As Boolean
        Dim ReturnFlag As Boolean = False

        Try
            ' A new dictionary is made on each call, so entries from an earlier check never
            ' survive.
            dict = New Dictionary(Of String, String)
            Dim client As New WebClient()

            Dim rd As Stream
            Dim sr As StreamReader

            Try
                client.Headers.Add("User-Agent: Other")
                rd = client.OpenRead(VersionFile)
            Catch ex As Exception
                ' A failed download returns False quietly, with no error dialog.
                Return False
            End Try
            sr = New StreamReader(rd)

            Dim Fields() As String

            ' Closing the reader closes the response stream, and with it the connection.
            Using sr
                While sr.Peek >= 0
                    ' Split with no arguments splits on whitespace, so a line such as "Prog 1.2.3"
                    ' yields two fields. Lines with any other count, including lines with doubled
                    ' spaces, are ignored.
                    Fields = sr.ReadLine.Split()

                    If Fields.Count = 2 Then
                        ' A repeated program name makes Add throw. The outer handler shows the
                        ' error, and the function returns the flag as it was when the error
                        ' occurred.
                        dict.Add(Fields(0), Fields(1))
                        ReturnFlag = True
                    End If
                End While
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return ReturnFlag
    End Function

    ''' <summary>
    ''' Compares major, minor and build as integers, and the first differing part decides. For
    ''' example, current "1.9.0" against listed "1.10.0" gives 9 &lt; 10, so True. Equal parts, or a
    ''' non-numeric or missing part, give False.
    ''' </summary>
    Private Shared Function NewExists(ByVal ProgName As String, ByVal CurrentVersion As String) As Boolean
        Try
            Dim cv() As String = CurrentVersion.Split(".")
            Dim nv() As String = dict(ProgName).Split(".")

            If CInt(cv(0)) > CInt(nv(0)) Then Return False
            If CInt(cv(0)) < CInt(nv(0)) Then Return True

            If CInt(cv(1)) > CInt(nv(1)) Then Return False
            If CInt(cv(1)) < CInt(nv(1)) Then Return True

            If CInt(cv(2)) > CInt(nv(2)) Then Return False
            If CInt(cv(2)) < CInt(nv(2)) Then Return True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return False
    End Function

End Class
