''' <summary>
''' The library has no window and is called on the worker thread, so an error is written to
''' standard error.
''' </summary>
Friend Class clsError
    Public Shared Sub ShowError(ByVal ex As Exception)
        Console.Error.WriteLine(ex.ToString)
    End Sub
End Class
