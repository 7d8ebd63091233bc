' Holds one Boolean lock flag for each profile section and fills them from the child elements of
' an XML locks element. Each flag starts False and changes only when SetLocks meets a child whose
' name matches it. Calling SetLocks again therefore overlays the existing flags instead of
' resetting them.
Imports System.Xml.Linq

Public Class clsLocks
    Public Property Entire As Boolean
    Public Property Covers As Boolean
    Public Property Title As Boolean
    Public Property MediaType As Boolean
    Public Property Overview As Boolean
    Public Property Regions As Boolean
    Public Property Genres As Boolean
    Public Property SRP As Boolean
    Public Property Studios As Boolean
    Public Property DiscInformation As Boolean
    Public Property Cast As Boolean
    Public Property Crew As Boolean
    Public Property Features As Boolean
    Public Property AudioTracks As Boolean
    Public Property Subtitles As Boolean
    Public Property EasterEggs As Boolean
    Public Property RunningTime As Boolean
    Public Property ReleaseDate As Boolean
    Public Property ProductionYear As Boolean
    Public Property CaseType As Boolean
    Public Property VideoFormats As Boolean
    Public Property Rating As Boolean

    ''' <summary>
    ''' Flags with no matching child keep their current value. If the same name appears twice, the
    ''' later element wins.
    ''' </summary>
    Public Sub SetLocks(LocksElement As XElement)
        Try
            ' Elements returns only direct children, so lock values nested deeper are not read.
            For Each el As XElement In LocksElement.Elements
                ' LocalName drops any XML namespace, so a namespaced element still matches its
                ' plain name.
                Select Case el.Name.LocalName
                    ' CBool accepts "true" or "false" in any letter case, and numeric text such as
                    ' "1" (True) or "0" (False); other text throws.
                    Case "Entire" : Entire = CBool(el.Value)
                    Case "Covers" : Covers = CBool(el.Value)
                    Case "Title" : Title = CBool(el.Value)
                    Case "MediaType" : MediaType = CBool(el.Value)
                    Case "Overview" : Overview = CBool(el.Value)
                    Case "Regions" : Regions = CBool(el.Value)
                    Case "Genres" : Genres = CBool(el.Value)
                    Case "SRP" : SRP = CBool(el.Value)
                    Case "Studios" : Studios = CBool(el.Value)
                    Case "DiscInformation" : DiscInformation = CBool(el.Value)
                    Case "Cast" : Cast = CBool(el.Value)
                    Case "Crew" : Crew = CBool(el.Value)
                    Case "Features" : Features = CBool(el.Value)
                    Case "AudioTracks" : AudioTracks = CBool(el.Value)
                    Case "Subtitles" : Subtitles = CBool(el.Value)
                    Case "EasterEggs" : EasterEggs = CBool(el.Value)
                    Case "RunningTime" : RunningTime = CBool(el.Value)
                    Case "ReleaseDate" : ReleaseDate = CBool(el.Value)
                    Case "ProductionYear" : ProductionYear = CBool(el.Value)
                    Case "CaseType" : CaseType = CBool(el.Value)
                    Case "VideoFormats" : VideoFormats = CBool(el.Value)
                    Case "Rating" : Rating = CBool(el.Value)
                    Case Else
                        ' A lock name not listed here, such as a newer one, is passed over.
                End Select
            Next
        Catch ex As Exception
            ' A value that fails to convert ends the loop here. Flags set before it keep their new
            ' values, and later children are not read.
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
