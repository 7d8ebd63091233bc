''' <summary>
''' The HTTPJolie settings, kept between runs in My.Settings; each change is saved at once.
''' </summary>
Public Class clsSettings
    ''' <summary>
    ''' The getter reads My.Settings on every call, so this class caches nothing and a change shows
    ''' at once.
    ''' </summary>
    Public Shared Property UseHttpJolie As Boolean
        Get
            Return My.Settings.UseHttpJolie
        End Get
        Set(value As Boolean)
            My.Settings.UseHttpJolie = value
            ' Saving inside the setter keeps each change even if the program stops later, and
            ' every setter does the same.
            My.Settings.Save()
        End Set
    End Property

    Public Shared Property UseLocalIP As Boolean
        Get
            Return My.Settings.UseLocalIP
        End Get
        Set(value As Boolean)
            My.Settings.UseLocalIP = value
            My.Settings.Save()
        End Set
    End Property

    Public Shared Property IpAddress As String
        Get
            Return My.Settings.IpAddress
        End Get
        Set(value As String)
            My.Settings.IpAddress = value
            My.Settings.Save()
        End Set
    End Property

    ''' <summary>
    ''' Held as text and not checked here. With IpAddress, clsJolie puts it straight into the
    ''' request URL, so a bad value only shows when a request fails.
    ''' </summary>
    Public Shared Property PortNum As String
        Get
            Return My.Settings.PortNum
        End Get
        Set(value As String)
            My.Settings.PortNum = value
            My.Settings.Save()
        End Set
    End Property
End Class
