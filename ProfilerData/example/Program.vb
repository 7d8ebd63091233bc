Imports System.ComponentModel
Imports System.Threading
Imports ProfilerData

''' <summary>
''' Loads the collection file named on the command line and prints what ProData read.
''' </summary>
Module Program
    ''' <summary>
    ''' Returns 0 on success, 1 when the load reports an error and 2 when the arguments are wrong.
    ''' </summary>
    Function Main(args As String()) As Integer
        If args.Length <> 1 Then
            Console.WriteLine("Usage: dotnet run --project ProfilerData/example -- <collection.xml>")
            Return 2
        End If

        Dim Data As New ProData
        Dim Result As RunWorkerCompletedEventArgs = Nothing
        ' A console program has no synchronization context, so the events come on pool threads;
        ' this event holds Main until completion.
        Dim Done As New ManualResetEventSlim
        AddHandler Data.ProgressChanged, Sub(sender, e) Console.WriteLine($"Progress: {e.ProgressPercentage}%")
        AddHandler Data.RunWorkerCompleted, Sub(sender, e)
                                                ' Result is stored before Done.Set, so Main reads it
                                                ' only after the handler has written it.
                                                Result = e
                                                Done.Set()
                                            End Sub
        ' Load returns at once; the results are complete at RunWorkerCompleted.
        Data.Load(args(0), String.Empty)
        ' Without this wait, Main would read the lists before the worker filled them, or return
        ' while the load still ran.
        Done.Wait()

        If Result.Error IsNot Nothing Then
            Console.WriteLine($"Error: {Result.Error.Message}")
            Return 1
        End If
        ' Done has been set by now, so the worker has finished writing the lists read from here
        ' on.
        For Each Item In Data.TitleList
            Console.WriteLine($"Title: {Item.ID} {Item.Title}")
        Next
        For Each Item In Data.SpecialList.Values
            Console.WriteLine($"Special: [{Item.BoxSetStatus}] {Item.ID} {Item.Title} ({Item.ProdYear})")
        Next
        Console.WriteLine($"Users: {String.Join(", ", Data.Users.Keys)}")
        For Each Profile In Data.ProfilerDictionary.Values.Where(Function(p) p.HasMissingBoxsetChildren)
            Console.WriteLine($"Missing children: {Profile.ID} {Profile.Title}: {String.Join(", ", Profile.MissingChildren)}")
        Next
        Return 0
    End Function
End Module
