Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports ProfilerData
Imports Xunit

''' <summary>
''' One class, so that the tests that read standard error run one at a time.
''' </summary>
Public Class ProDataTests
    ''' <summary>
    ''' Read from the test's working directory. The tests expect profiles P1, A1 and B2 in it.
    ''' </summary>
    Private Const Collection As String = "collection.xml"

    ''' <summary>
    ''' Runs what is posted at once, on the thread that posts it.
    ''' </summary>
    Private Class InlineContext
        Inherits SynchronizationContext
        ''' <summary>
        ''' Running the callback inline makes ProgressChanged's handler finish before the worker
        ''' reads on, which the cancel test relies on.
        ''' </summary>
        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            d(state)
        End Sub
    End Class

    ''' <summary>
    ''' Loads the file as the program does and waits for RunWorkerCompleted. With no context,
    ''' the events come on pool threads.
    ''' </summary>
    Private Shared Function LoadAndWait(Data As ProData, FileName As String, Optional Context As SynchronizationContext = Nothing) As RunWorkerCompletedEventArgs
        Dim Done As New TaskCompletionSource(Of RunWorkerCompletedEventArgs)
        ' The handler is attached before Load, so a fast load cannot complete unseen.
        AddHandler Data.RunWorkerCompleted, Sub(sender, e) Done.SetResult(e)
        Dim Previous = SynchronizationContext.Current
        ' The context only needs to be current while Load is called. Restoring it in Finally
        ' leaves the test thread's own context unchanged even if Load throws.
        SynchronizationContext.SetSynchronizationContext(Context)
        Try
            Data.Load(FileName, String.Empty)
        Finally
            SynchronizationContext.SetSynchronizationContext(Previous)
        End Try
        ' A hung load fails the test after 30 seconds instead of blocking the run.
        Assert.True(Done.Task.Wait(30000))
        Return Done.Task.Result
    End Function

    Private Shared Function ReadProfile(Id As String) As clsProfile
        Dim Profile As New clsProfile
        ' Single throws unless exactly one DVD carries the ID, so a duplicate in the file fails
        ' the test.
        Profile.BuildProfile(XElement.Load(Collection).Elements("DVD").Single(Function(d) d.Element("ID").Value = Id))
        Return Profile
    End Function

    Private Shared Function TempFile(ParamArray Lines() As String) As String
        Dim FileName = Path.GetTempFileName
        File.WriteAllLines(FileName, Lines)
        Return FileName
    End Function

    <Fact>
    Public Sub LoadReadsTheCollection()
        Dim Data As New ProData
        Dim Result = LoadAndWait(Data, Collection)

        Assert.Null(Result.Error)
        Assert.False(Result.Cancelled)
        Assert.Equal({"P1", "A1", "B2"}, Data.TitleList.Select(Function(t) t.ID))
        Assert.Equal("Alien", Data.TitleList(1).Title)
        Dim Special = Data.SpecialList.Values.ToDictionary(Function(s) s.ID)
        ' P1 is the box set parent and A1 its child; B2 belongs to no box set, so its status is
        ' empty.
        Assert.Equal({"P", "C", ""}, {Special("P1").BoxSetStatus, Special("A1").BoxSetStatus, Special("B2").BoxSetStatus})
        Assert.True(Special("A1").IsTelevision)
        Assert.Equal("P1", Special("A1").ParentID)
        Assert.Equal({"Ann Lee", "Carl"}, Data.Users.Keys)
        ' The box set's first child is not in the file, its second is.
        Dim Box = Data.ProfilerDictionary("P1")
        Assert.True(Box.HasMissingBoxsetChildren)
        ' After the load, the missing M9 sits in MissingChildren and BoxSetContents keeps only A1,
        ' the child that was found.
        Assert.Equal({"M9"}, Box.MissingChildren)
        Assert.Equal({"A1"}, Box.BoxSetContents)
        Assert.True(Box.IsBoxSetParent)
        Assert.False(Data.ProfilerDictionary("A1").HasMissingBoxsetChildren)
    End Sub

    <Fact>
    Public Sub CancelStopsTheLoadBetweenProfiles()
        ' With 200 small profiles, the first progress report comes at 50 percent, after 100 of
        ' them have been read.
        Dim Lines = Enumerable.Range(1, 200).Select(Function(i) $"<DVD><ID>{i}</ID><ProfileTimestamp>x</ProfileTimestamp></DVD>")
        Dim FileName = TempFile({"<Collection>"}.Concat(Lines).Append("</Collection>").ToArray)
        Dim Data As New ProData
        Dim Progress As New List(Of Integer)
        AddHandler Data.ProgressChanged, Sub(sender, e)
                                             Progress.Add(e.ProgressPercentage)
                                             ' Cancelling inside that first report stops the load
                                             ' before profile 101 is read.
                                             Data.CancelLoad()
                                         End Sub

        ' The inline context raises ProgressChanged on the worker before it reads on.
        Dim Result = LoadAndWait(Data, FileName, New InlineContext)

        Assert.True(Result.Cancelled)
        ' Only one report is seen, and the dictionary keeps the 100 profiles read before the
        ' cancel.
        Assert.Equal({50}, Progress)
        Assert.Equal(100, Data.ProfilerDictionary.Count)
    End Sub

    <Fact>
    Public Sub FailedLoadsReportTheirError()
        ' A missing file comes back in Error, not as an exception thrown out of Load.
        Assert.IsType(Of FileNotFoundException)(LoadAndWait(New ProData, "missing.xml").Error)

        ' Both profiles have the ID X. The second one clashes as a duplicate dictionary key, which
        ' comes back as an ArgumentException.
        Dim FileName = TempFile("<Collection>", "<DVD><ID>X</ID></DVD>", "<DVD><ID>X</ID></DVD>", "</Collection>")
        Assert.IsType(Of ArgumentException)(LoadAndWait(New ProData, FileName).Error)
    End Sub

    <Fact>
    Public Sub NamesBirthYearsAndDividers()
        Dim Alien = ReadProfile("A1")

        ' The Nothing is the Episode divider, second in the list, which has no name.
        Assert.Equal({"Sigourney Weaver", Nothing, "Harry Dean Stanton", "Bolaji"}, Alien.Actors.Select(Function(a) a.FullName))
        ' The divider and the actors with no birth year all give 0.
        Assert.Equal({1949, 0, 0, 0}, Alien.Actors.Select(Function(a) a.BirthYear))
        ' The first entry is a named actor, so it keeps the default, Name.
        Assert.Equal({clsActor.eDividerType.Name, clsActor.eDividerType.Episode}, Alien.Actors.Take(2).Select(Function(a) a.DividerType))
        Assert.Equal({"Ridley Scott", Nothing}, Alien.Credits.Select(Function(c) c.FullName))
        Assert.Equal(1937, Alien.Credits(0).BirthYear)
        Assert.Equal("Director", Alien.Credits(0).CreditSubtype)
        Assert.Equal(clsCredit.eDividerType.Group, Alien.Credits(1).DividerType)
        Assert.Equal({"BluRay", "UltraHD"}, Alien.MediaTypes)
    End Sub

    <Fact>
    Public Sub WatchedEventsAndPurchaseInfo()
        Dim Alien = ReadProfile("A1")

        ' The Borrowed event is no viewing.
        Dim Watched = Assert.Single(Alien.WatchedBy)
        Assert.Equal("Ann Lee", Watched.UserName)
        ' The file's local timestamp is compared as UTC, so the test holds in any time zone.
        Assert.Equal(New Date(2011, 1, 2, 20, 0, 0, DateTimeKind.Local).ToUniversalTime, Watched.WatchDate)
        Assert.Equal(19.99D, Alien.PurchaseInfo.PurchasePrice.Amount)
        Assert.Equal("USD", Alien.PurchaseInfo.PurchasePrice.Currency)
        Assert.Equal(2010, Alien.PurchaseInfo.PurchaseYear)
        Assert.Equal("Bob Ray", Alien.PurchaseInfo.GiftFrom)
    End Sub

    <Fact>
    Public Sub BadValueIsReportedAndEndsTheElementsLoop()
        Dim Errors As New StringWriter
        ' Console.Error is swapped for a StringWriter to capture what clsError writes, and
        ' restored in Finally.
        Dim Previous = Console.Error
        Dim Locks As New clsLocks
        Console.SetError(Errors)
        Try
            Locks.SetLocks(XElement.Parse("<Locks><Title>True</Title><Cast>maybe</Cast><Crew>True</Crew></Locks>"))
        Finally
            Console.SetError(Previous)
        End Try

        Assert.True(Locks.Title)
        ' "maybe" fails the Boolean cast at Cast, so Crew after it is never read and stays False,
        ' though the file says True.
        Assert.False(Locks.Crew)
        Assert.Contains("InvalidCastException", Errors.ToString)
    End Sub
End Class
