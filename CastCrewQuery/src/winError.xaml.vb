' Error dialog built from the exception passed to the constructor. On load it fills in the
' program, version, time, OS and a shortened exception text. The email button composes a mailto
' link from those fields and closes the window whether or not a mail client starts.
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
        ' Each piece after the first keeps its leading line feed, so the appended lines still
        ' break apart when shown.
        Dim Text() As String = ErrorText.Split(vbCr)

        Dim sb As New System.Text.StringBuilder

        ' Get the message
        sb.Append(Text(0))

        ' Get the relevant lines
        For Each Line In Text
            ' Keeps only stack frames naming a .vb source file and line, dropping framework
            ' frames.
            If Line.Contains(".vb:") = True Then
                sb.Append(Line)
            End If
        Next

        Return sb.ToString
    End Function

    Private Sub btnEmail_Click(sender As Object, e As RoutedEventArgs) Handles btnEmail.Click
        Try
            Dim EmailAddr As String = "support@software.example"
            ' Percent-encoding keeps spaces, ampersands and question marks in the text from
            ' breaking the URI's query.
            Dim Subject As String = Uri.EscapeDataString($"Error in {txtProgram.Text}")
            ' Escaped, each CR LF becomes %0D%0A, which gives line breaks in a mailto body. The
            ' error text holds line feeds alone.
            Dim Body As String = Uri.EscapeDataString($"{txtProgram.Text} ver. {txtVersion.Text}{vbCrLf}Time: {txtTime.Text}{vbCrLf}OS: {txtOS.Text}{vbCrLf}{vbCrLf}{txtError.Text.Replace(vbLf, vbCrLf)}")

            Process.Start($"mailto:{EmailAddr}?subject={Subject}&body={Body}")

        Catch ex As Exception
            ' Close still runs through Finally, so the dialog goes away even when no mail handler
            ' could start.
            MessageBox.Show("Unable to create email")
        Finally
            Me.Close()
        End Try
    End Sub

End Class
