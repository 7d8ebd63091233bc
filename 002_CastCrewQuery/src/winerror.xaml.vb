Imports System.Windows

Public Class winError
    Private m_Ex As Exception

    Public Sub New(ByVal ex As Exception)
        InitializeComponent()

        m_Ex = ex
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub winError_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        With My.Application.Info
            txtProgram.Text = .ProductName
            txtVersion.Text = $"{ .Version.Major}.{ .Version.Minor}.{ .Version.Build}"
        End With

        txtTime.Text = Now.ToShortDateString & " " & Now.ToLongTimeString
        txtOS.Text = My.Computer.Info.OSFullName

        txtError.Text = FilterErrorText(m_Ex.ToString)
    End Sub

    Private Function FilterErrorText(ErrorText As String) As String
        ' Splitting on CR alone leaves the LF at the start of each later piece, which keeps the
        ' appended lines on separate lines.
        Dim Text() As String = ErrorText.Split((vbCr))

        Dim sb As New System.Text.StringBuilder

        ' Get the message
        sb.Append(Text(0))

        ' Get the relevant lines
        For Each Line In Text
            ' Only stack frames with a .vb source location are kept, so framework frames are
            ' dropped from the report.
            If Line.Contains(".vb:") = True Then
                sb.Append(Line)
            End If
        Next

        Return sb.ToString
    End Function

    Private Sub btnEmail_Click(sender As Object, e As RoutedEventArgs) Handles btnEmail.Click
        Try
            Dim EmailAddr As String = "support@software.example"
            Dim Subject As String = $"Error in {txtProgram.Text}"
            ' %0D%0A is the URL-encoded CR LF that gives line breaks in a mailto body.
            Dim Body As String = $"{txtProgram.Text} ver. {txtVersion.Text}%0D%0ATime: {txtTime.Text}%0D%0AOS: {txtOS.Text}%0D%0A%0D%0A{txtError.Text.Replace(vbCrLf, "%0D%0A")}"

            Process.Start($"mailto:{EmailAddr}?subject={Subject}&body={Body}")

        Catch ex As Exception
            MessageBox.Show("Unable to create email")
        Finally
            ' The window closes whether or not the mail client started.
            Me.Close()
        End Try
    End Sub

End Class
