' Reads an XML collection export of DVD profiles on a background task and reports progress and
' completion through events shaped like BackgroundWorker ones. Load first counts profile timestamp
' lines so that progress can be shown as a percentage. It then streams each DVD element into a
' clsProfile, filling a dictionary by ID, a title list, a special-report list and a set of watcher
' names. After the loop, each boxset parent that lists children absent from the dictionary has its
' contents cut down to the children present. clsPurchaseInfo and clsWatchedBy parse purchase and
' viewing sub-elements into plain properties.
Imports System.Xml
Imports System.IO
Imports System.ComponentModel

''' <summary>
''' Class containing information read from the exported file
''' </summary>
Public Class ProData
    ''' <summary>
    ''' Contains the ID and Title of a Movie that can be used for a DropDownList
    ''' </summary>
    Public Structure TitleID
        Public ID As String
        Public Title As String
    End Structure

    ''' <summary>
    ''' Structure used for producing the special report
    ''' </summary>
    Public Structure SpecialItem
        ''' <summary>
        ''' Left empty when the profile is neither a boxset parent nor a boxset child.
        ''' </summary>
        Public BoxSetStatus As String           'P or C
        Public ID As String
        Public IsTelevision As Boolean
        Public OriginalTitle As String
        Public ParentID As String
        Public ProdYear As Integer
        Public Title As String
    End Structure

    ''' <summary>
    ''' Checked at the top of each DVD iteration. CancelLoad sets it, each LoadFile resets it, and
    ''' its value is passed as the Cancelled flag of RunWorkerCompleted.
    ''' </summary>
    Private CancellationPending As Boolean = False
    Private m_FileName As String
    Private m_ImageDir As String
    ''' <summary>
    ''' The count of lines containing a ProfileTimestamp tag, used as the denominator of the
    ''' progress percentage.
    ''' </summary>
    Private m_NumProfiles As Integer
    ''' <summary>
    ''' Keyed by the ID that BuildProfile returns. A duplicate ID makes Add throw, which ends the
    ''' load and reaches RunWorkerCompleted as its Error.
    ''' </summary>
    Private m_PDict As Dictionary(Of String, clsProfile)
    Private m_TList As List(Of TitleID)
    ''' <summary>
    ''' Key and value are the same name, so this acts as a sorted set of distinct watchers. It is
    ''' replaced only once the read loop ends.
    ''' </summary>
    Private m_Users As SortedList(Of String, String)
    ''' <summary>
    ''' Keys are Title|Count, so duplicate titles do not collide. They sort as text, so "Alien|10"
    ''' comes before "Alien|2".
    ''' </summary>
    Private m_SpecialList As SortedList(Of String, SpecialItem)

    Public Event ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
    Public Event RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)


    ''' <summary>
    ''' Dictionary of profiles keyed by ID
    ''' </summary>
    Public ReadOnly Property ProfilerDictionary As Dictionary(Of String, clsProfile)
        Get
            Return m_PDict
        End Get
    End Property

    ''' <summary>
    ''' Special List
    ''' </summary>
    Public ReadOnly Property SpecialList As SortedList(Of String, SpecialItem)
        Get
            Return m_SpecialList
        End Get
    End Property
    ''' <summary>
    ''' Title List
    ''' </summary>
    Public ReadOnly Property TitleList As TitleID()
        Get
            ' Builds a new array on each call.
            Return m_TList.ToArray
        End Get
    End Property
    ''' <summary>
    ''' Sorted list of users
    ''' </summary>
    Public ReadOnly Property Users As SortedList(Of String, String)
        Get
            Return m_Users
        End Get
    End Property
    ''' <summary>
    ''' Counting runs synchronously first. The call returns when ProcessExportFile reaches its
    ''' Await, and results arrive later through RunWorkerCompleted.
    ''' </summary>
    Public Sub Load(Filename As String, ImageDir As String)
        LoadFile(Filename, ImageDir)
    End Sub
    Public Sub CancelLoad()
        CancellationPending = True
    End Sub
    ''' <summary>
    ''' Copied into each profile as it is created, so it must be set before Load.
    ''' </summary>
    Public Property MeasureImageSizes As Boolean

#Region "Methods"
    Private Sub CheckMissingChildren()
        Try
            For Each Profile In m_PDict.Values
                ' Stops at the first missing child, because RebuildBoxsetChildren has already
                ' sorted every child of that profile.
                For Each i In Profile.BoxSetContents
                    If m_PDict.ContainsKey(i) = False Then
                        Profile.HasMissingBoxsetChildren = True
                        RebuildBoxsetChildren(Profile)
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Matches by line text, so the count depends on line layout. It returns the count so far if
    ''' reading fails.
    ''' </summary>
    Private Function CountProfiles(FileName As String)
        Dim Count As Integer
        Try
            Using rdr As New StreamReader(FileName)
                Dim s As String = rdr.ReadLine
                Do Until s Is Nothing
                    If s.Contains("<ProfileTimestamp>") Then
                        Count += 1
                    End If
                    s = rdr.ReadLine
                Loop
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return Count
    End Function

    Public Sub Dispose()
    End Sub
    Private Sub LoadFile(Filename As String, ImageDir As String)
        Try
            m_FileName = Filename
            m_ImageDir = ImageDir
            ' Fresh collections make a reload start empty rather than add to earlier results.
            m_PDict = New Dictionary(Of String, clsProfile)
            m_TList = New List(Of TitleID)
            m_SpecialList = New SortedList(Of String, SpecialItem)
            m_NumProfiles = CountProfiles(Filename)
            CancellationPending = False
            ProcessExportFile()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Splits contents into present and missing IDs. For example, {A,B,C} with only A loaded gives
    ''' contents {A}, missing {B,C}, and counts 1 and 2. A parent with no children present stops
    ''' being a parent.
    ''' </summary>
    Private Sub RebuildBoxsetChildren(Profile As clsProfile)
        Try
            Dim Children As New List(Of String)
            Dim MissingChild As New List(Of String)
            For Each i In Profile.BoxSetContents
                If m_PDict.ContainsKey(i) Then
                    Children.Add(i)
                Else
                    MissingChild.Add(i)
                End If
            Next
            Profile.BoxSetContents = Children.ToArray
            Profile.MissingChildren = MissingChild.ToArray
            Profile.NumberOfMissingChildren = MissingChild.Count
            Profile.NumberOfBoxsetChildren = Children.Count
            If Children.Count = 0 Then Profile.IsBoxSetParent = False
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

#End Region

#Region "Threading & Background Worker"

    Private Async Sub ProcessExportFile()
        ' Created before Task.Run so that ProgressChange runs on the context captured here, which
        ' is the UI thread when Load is called from one.
        Dim Progress As IProgress(Of Integer) = New Progress(Of Integer)(AddressOf ProgressChange)
        ' Errors are captured here and passed to the completion event, because an Async Sub gives
        ' its caller no exception to catch.
        Dim Failure As Exception = Nothing
        Await Task.Run(Sub()
                           Try
                               Using reader As XmlReader = XmlReader.Create(m_FileName)
                                   Dim Count As Integer
                                   Dim users As New SortedList(Of String, String)
                                   ' Throws if the root element is not Collection, and the load
                                   ' then ends with that error.
                                   reader.ReadStartElement("Collection")
                                   reader.ReadToFollowing("DVD")
                                   ' At end of file ReadToFollowing leaves Name empty, which ends
                                   ' the loop.
                                   Do Until reader.Name <> "DVD"
                                       If CancellationPending = True Then Exit Do
                                       Count += 1
                                       ' ReadFrom consumes the whole DVD element and moves the
                                       ' reader past it.
                                       Dim xmlProfile As XElement = CType(XElement.ReadFrom(reader), XElement)
                                       Dim Profile As New clsProfile
                                       Profile.ImageDirectory = m_ImageDir
                                       Profile.MeasureImageSizes = MeasureImageSizes
                                       Dim id As String = Profile.BuildProfile(xmlProfile)
                                       m_PDict.Add(id, Profile)
                                       Dim t As New TitleID
                                       t.ID = id
                                       t.Title = Profile.Title
                                       m_TList.Add(t)
                                       Dim sp As New SpecialItem
                                       If Profile.IsBoxSetParent = True Then
                                           sp.BoxSetStatus = "P"
                                       ElseIf Profile.IsBoxSetChild = True Then
                                           sp.BoxSetStatus = "C"
                                       Else
                                           sp.BoxSetStatus = String.Empty
                                       End If
                                       sp.ID = Profile.ID
                                       sp.IsTelevision = Profile.Genres.Contains("Television")
                                       sp.OriginalTitle = Profile.OriginalTitle
                                       sp.ParentID = Profile.BoxSetParent
                                       sp.ProdYear = Profile.ProductionYear
                                       sp.Title = Profile.Title
                                       ' For example, "Alien" read as the 12th DVD gets the key
                                       ' "Alien|12".
                                       Dim key As String = String.Format("{0}|{1}", Profile.Title, Count)
                                       m_SpecialList.Add(key, sp)
                                       If Profile.WatchedBy.Any Then
                                           For Each W In Profile.WatchedBy
                                               If users.ContainsKey(W.UserName) = False Then users.Add(W.UserName, W.UserName)
                                           Next
                                       End If
                                       If Count Mod 100 = 0 Then
                                           ' Reports every 100 profiles. For example, 300 of 1200
                                           ' gives 300*100\1200 = 30.
                                           Progress.Report((Count * 100) \ m_NumProfiles)
                                       End If
                                       reader.ReadToFollowing("DVD")
                                   Loop
                                   m_Users = users
                                   ' Runs after every profile is loaded so that child lookups see
                                   ' the full set. After a cancel it works on the partial set.
                                   CheckMissingChildren()
                                   reader.Close()
                               End Using
                           Catch ex As Exception
                               Failure = ex
                           End Try
                       End Sub)
        ' Result is always Nothing. Consumers read the public properties instead.
        Dim e As New RunWorkerCompletedEventArgs(Nothing, Failure, CancellationPending)
        RaiseEvent RunWorkerCompleted(Me, e)
    End Sub
    Private Sub ProgressChange(value As Integer)
        ' Runs on the context captured by the Progress instance.
        Dim e As New ProgressChangedEventArgs(value, Nothing)
        RaiseEvent ProgressChanged(Me, e)

    End Sub
#End Region
End Class
''' <summary>
''' Class to read and extract purchase information and watched by information
''' </summary>
Public Class clsPurchaseInfo
    Public Property PurchasePrice As clsAmount
    Public Property PurchasePlace As String
    Public Property PurchasePlaceType As String
    Public Property PurchasePlaceWebsite As String
    Public Property PurchaseDate As Date
    Public Property ReceivedAsGift As Boolean
    Public Property GiftFrom As String          'First Last
    Public Property PurchaseYear As Integer

    ''' <summary>
    ''' Elements are handled in document order and unknown names are ignored. A conversion failure
    ''' jumps to the Catch and leaves later elements unset.
    ''' </summary>
    Public Sub SetPurchaseInfo(Info As XElement)
        Try
            For Each e As XElement In Info.Elements
                Select Case e.Name.LocalName
                    Case "PurchasePrice"
                        Dim price As New clsAmount
                        price.SetAmount(e)
                        Me.PurchasePrice = price
                    Case "PurchasePlace"
                        Me.PurchasePlace = e.Value
                    Case "PurchasePlaceType"
                        Me.PurchasePlaceType = e.Value
                    Case "PurchasePlaceWebsite"
                        Me.PurchasePlaceWebsite = e.Value
                    Case "PurchaseDate"
                        Me.PurchaseDate = CType(e.Value, Date)
                        ' PurchaseYear is set only together with PurchaseDate.
                        Me.PurchaseYear = PurchaseDate.Year
                    Case "ReceivedAsGift"
                        Me.ReceivedAsGift = CType(e.Value, Boolean)
                    Case "GiftFrom"
                        ' A missing attribute casts to Nothing and joins as an empty part, so
                        ' FirstName "Ann" alone gives "Ann " with a trailing space.
                        Dim R() As String = {CType(e.Attribute("FirstName"), String), CType(e.Attribute("LastName"), String)}
                        Me.GiftFrom = String.Join(" ", R)

                End Select
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
''' <summary>
''' User Name and date/time watched
''' </summary>
Public Class clsWatchedBy
    Public Property UserName As String  'First name Last name
    Public Property WatchDate As Date
    Public Property FullWatched As String
    Public Property Note As String

    ''' <summary>
    ''' Requires User and Timestamp child elements. If either is missing, the NullReferenceException
    ''' is shown and any fields not yet set keep their earlier values.
    ''' </summary>
    Public Sub SetWatchedBy(Watched As XElement)
        Try
            Dim U As XElement = Watched.Element("User")
            Me.WatchDate = clsDate.LocalToUtc(Watched.Element("Timestamp").Value)
            Me.UserName = String.Format("{0} {1}", U.Attribute("FirstName").Value, U.Attribute("LastName").Value).Trim
            ' Depends on UserName and WatchDate, so it must follow both assignments.
            Me.FullWatched = String.Format("{0} {1}", UserName, WatchDate.ToShortDateString)
            ' Casting an absent element to String yields Nothing rather than throwing.
            Me.Note = CType(Watched.Element("Note"), String)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub
End Class
