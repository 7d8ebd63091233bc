Imports System.Globalization

Public Class clsDate
    ''' <summary>
    ''' The export's timestamps carry no zone and are in local time; this returns them as UTC.
    ''' Text that is no date throws to the caller.
    ''' </summary>
    Public Shared Function LocalToUtc(Timestamp As String) As Date
        Return Date.Parse(Timestamp, CultureInfo.InvariantCulture, DateTimeStyles.AssumeLocal Or DateTimeStyles.AdjustToUniversal)
    End Function
End Class
