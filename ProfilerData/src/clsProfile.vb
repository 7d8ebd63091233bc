''' <summary>
''' One profile of the exported collection, filled from its DVD element by BuildProfile
''' </summary>
Public Class clsProfile
    Public Property ID As String
    Public Property Title As String
    Public Property OriginalTitle As String
    Public Property ProductionYear As Integer
    Public Property CollectionNumber As Integer
    ''' <summary>
    ''' The arrays start empty, so callers can enumerate them even when the element is missing from
    ''' the profile.
    ''' </summary>
    Public Property MediaTypes As String() = {}          'Names of the media types that are True
    Public Property Genres As String() = {}
    Public Property Actors As New List(Of clsActor)
    Public Property Credits As New List(Of clsCredit)
    Public Property WatchedBy As New List(Of clsWatchedBy)
    Public Property Features As New clsFeatures
    Public Property Locks As New clsLocks
    Public Property MediaBanners As New clsMediaBanners
    Public Property PurchaseInfo As New clsPurchaseInfo
    Public Property BoxSetParent As String
    Public Property BoxSetContents As String() = {}
    Public Property IsBoxSetParent As Boolean
    Public Property IsBoxSetChild As Boolean
    Public Property NumberOfBoxsetChildren As Integer
    ''' <summary>
    ''' BuildProfile leaves HasMissingBoxsetChildren, MissingChildren and NumberOfMissingChildren at
    ''' their defaults.
    ''' </summary>
    Public Property HasMissingBoxsetChildren As Boolean
    Public Property MissingChildren As String() = {}
    Public Property NumberOfMissingChildren As Integer
    Public Property ImageDirectory As String
    Public Property MeasureImageSizes As Boolean

    ''' <summary>
    ''' Fills the profile from one DVD element and returns its ID
    ''' </summary>
    Public Function BuildProfile(xmlProfile As XElement) As String
        Try
            ' As in the other classes, an exception ends the loop, so the elements after it are not
            ' read.
            For Each e As XElement In xmlProfile.Elements
                ' Matching on LocalName ignores any namespace. Names not listed are skipped, and a
                ' second Actors, Credits or Events element appends to the same lists.
                Select Case e.Name.LocalName
                    Case "ID" : ID = e.Value
                    ' A medium counts only when its text is exactly "True": BluRay True and DVD
                    ' False give {"BluRay"}, and "true" would not count.
                    Case "MediaTypes" : MediaTypes = (From m In e.Elements Where m.Value = "True" Select m.Name.LocalName).ToArray
                    ' An empty number gives 0.
                    Case "CollectionNumber" : Integer.TryParse(e.Value, CollectionNumber)
                    Case "Title" : Title = e.Value
                    Case "OriginalTitle" : OriginalTitle = e.Value
                    ' ByRef on a property copies the value back, so text that is no number sets
                    ' the year to 0.
                    Case "ProductionYear" : Integer.TryParse(e.Value, ProductionYear)
                    Case "Genres" : Genres = (From g In e.Elements Select g.Value).ToArray
                    Case "MediaBanners" : MediaBanners.SetMediaBanners(e)
                    Case "Features" : Features.SetFeatures(e)
                    Case "Actors"
                        For Each el As XElement In e.Elements
                            Dim Actor As New clsActor
                            Actor.SetActor(el)
                            Actors.Add(Actor)
                        Next
                    Case "Credits"
                        For Each el As XElement In e.Elements
                            Dim Credit As New clsCredit
                            Credit.SetCredit(el)
                            Credits.Add(Credit)
                        Next
                    Case "PurchaseInfo" : PurchaseInfo.SetPurchaseInfo(e)
                    Case "BoxSet"
                        ' An absent Parent element casts to Nothing, which the check after the
                        ' loop treats as no parent.
                        BoxSetParent = CType(e.Element("Parent"), String)
                        ' Descendants finds Content elements at any depth below BoxSet, in
                        ' document order.
                        BoxSetContents = (From c In e.Descendants("Content") Select c.Value).ToArray
                    Case "Locks" : Locks.SetLocks(e)
                    Case "Events"
                        For Each el As XElement In e.Elements
                            ' Only Watched events are kept; a Borrowed event, for example, is
                            ' skipped.
                            If CType(el.Element("EventType"), String) = "Watched" Then
                                Dim W As New clsWatchedBy
                                W.SetWatchedBy(el)
                                WatchedBy.Add(W)
                            End If
                        Next
                End Select
            Next
            ' VB compares Nothing as equal to an empty string, so a profile with no box set parent
            ' gives False here rather than throwing.
            IsBoxSetChild = BoxSetParent <> String.Empty
            NumberOfBoxsetChildren = BoxSetContents.Length
            ' This follows from Contents alone: one listed Content makes a parent, whether or not
            ' that child is in the file.
            IsBoxSetParent = NumberOfBoxsetChildren > 0
        Catch ex As Exception
            ' An error skips the flags above and is only reported. The ID read so far is still
            ' returned, or Nothing if the ID element was not reached.
            clsError.ShowError(ex)
        End Try
        Return ID
    End Function
End Class
