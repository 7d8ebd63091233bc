Imports ProfilerData

Public Module modGlobals
    ''' <summary>
    ''' The profiles of the loaded collection, keyed by ID; set by winMain after each load.
    ''' </summary>
    Public g_Dict As Dictionary(Of String, clsProfile)
End Module
