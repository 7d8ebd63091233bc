' Dialog for editing the connection settings kept in clsSettings: whether HTTPJolie is used, the
' IP address and port, and whether the local machine's IP is filled in. Loading copies the saved
' values into the controls. The two check-box handlers enable or grey out the address fields, and
' OK validates the fields, writes them back and closes the dialog by setting DialogResult to True.
' Turning HTTPJolie on is refused when clsJolie.Ping reports version 0.0.
Imports System.Net
Imports System.Net.Sockets
Imports System.Windows
Imports System.Windows.Media

Public Class winJolieSettings

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            Dim msg As New List(Of String)
            Dim ip As IPAddress = Nothing
            ' TryParse accepts both IPv4 and IPv6 text.
            If Not System.Net.IPAddress.TryParse(txtIpAddress.Text, ip) Then msg.Add("Invalid IP Address")
            If Not IsNumeric(txtPortNum.Text) Then msg.Add("Port number must be numeric")

            If msg.Count = 0 Then
                clsSettings.IpAddress = txtIpAddress.Text
                clsSettings.PortNum = txtPortNum.Text
                clsSettings.UseHttpJolie = chkUseJolie.IsChecked
                clsSettings.UseLocalIP = chkUseLocalIP.IsChecked

                Me.DialogResult = True
            Else
                ' All messages appear together, e.g. "Error: Invalid IP Address, Port number must
                ' be numeric", and the dialog stays open.
                MessageBox.Show(String.Format("Error: {0}", String.Join(", ", msg.ToArray)))
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseJolie_Checked(sender As Object, e As RoutedEventArgs) Handles chkUseJolie.Checked
        Try
            ' A ping result of version 0.0 is treated as no HTTPJolie response.
            If clsJolie.Ping <> New Version(0, 0) Then
                tbIpAddress.Foreground = Brushes.Black
                tbPortNum.Foreground = Brushes.Black

                txtIpAddress.IsEnabled = True
                txtPortNum.IsEnabled = True

                chkUseLocalIP.IsEnabled = True
            Else
                MessageBox.Show("HTTPJolie cannot be enabled")
                ' Clearing the box raises the Unchecked handler, which greys the fields again.
                chkUseJolie.IsChecked = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseJolie_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkUseJolie.Unchecked
        Try
            tbIpAddress.Foreground = Brushes.Gray
            tbPortNum.Foreground = Brushes.Gray

            txtIpAddress.IsEnabled = False
            txtPortNum.IsEnabled = False

            chkUseLocalIP.IsEnabled = False
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winJolieSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Changing IsChecked here fires the Checked or Unchecked handler, so a saved True
            ' pings clsJolie while the window loads.
            chkUseJolie.IsChecked = clsSettings.UseHttpJolie
            chkUseLocalIP.IsChecked = clsSettings.UseLocalIP
            txtIpAddress.Text = clsSettings.IpAddress
            txtPortNum.Text = clsSettings.PortNum

            ' When local IP is on, the detected address replaces the saved one on screen.
            If chkUseLocalIP.IsChecked Then txtIpAddress.Text = GetIpAddress()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseLocalIP_Checked(sender As Object, e As RoutedEventArgs) Handles chkUseLocalIP.Checked
        Try
            ' Overwrites whatever address the user had typed.
            txtIpAddress.Text = GetIpAddress()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Connecting a UDP socket sends no packet; it only makes the system choose a route and local
    ''' address. LocalEndPoint then gives the IPv4 address of the interface that would reach that
    ''' public address. Without a route, Connect throws, and the callers catch it.
    ''' </summary>
    Public Shared Function GetIpAddress() As String
        Using Socket As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.IP)
            Socket.Connect("8.8.8.8", 65530)

            Dim endPoint As IPEndPoint = CType(Socket.LocalEndPoint, IPEndPoint)
            Return endPoint.Address.ToString()
        End Using
    End Function

End Class
