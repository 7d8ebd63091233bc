' Dialog for picking a cast or crew name from a sorted map of names to string lists. Each change
' to the search box refills the list with the keys that start with the typed prefix, ignoring
' case. A double-click stores the chosen name and its list in the public fields and closes the
' dialog with DialogResult True, so the caller can read them.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class winName
    Public SelectedName As String
    Public SelectedList As List(Of String)
    Private m_List As SortedList(Of String, List(Of String))

    Public Sub New(ByVal List As SortedList(Of String, List(Of String)), ByVal IsCast As Boolean)

        InitializeComponent()
        m_List = List
        If IsCast Then
            txtSelect.Text = "Select cast member (double click to select)"
        Else
            txtSelect.Text = "Select crew member (double click to select)"
        End If
    End Sub

    Private Sub txtSearch_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtSearch.TextChanged
        Try
            lstNames.Items.Clear()
            ' Leading spaces are trimmed, but trailing ones are kept and become part of the
            ' prefix.
            Dim SearchText As String = txtSearch.Text.ToLower.TrimStart
            Dim StartPos As Integer = -1
            If SearchText <> String.Empty Then
                ' Linear scan for the first key matching the prefix.
                For i As Integer = 0 To m_List.Count - 1
                    If m_List.Keys(i).ToLower.StartsWith(SearchText) Then
                        StartPos = i
                        Exit For
                    End If
                Next

                If StartPos >= 0 Then
                    Dim Key As String = m_List.Keys(StartPos)
                    ' Relies on the sort order to keep matching names together. For example, with
                    ' keys "Adams", "Allen", "Baker" and the search "al", the loop starts at 1,
                    ' adds "Allen" and stops at "Baker".
                    While Key.ToLower.StartsWith(SearchText)
                        lstNames.Items.Add(Key)
                        StartPos += 1
                        ' Stops before reading past the last key.
                        If StartPos > m_List.Count - 1 Then Exit While
                        Key = m_List.Keys(StartPos)
                    End While
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub lstNames_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles lstNames.MouseDoubleClick
        Try

            If lstNames.SelectedIndex >= 0 Then
                SelectedName = lstNames.Items(lstNames.SelectedIndex)
                ' List items are keys of m_List, so this lookup finds the entry.
                SelectedList = m_List(SelectedName)
                Me.DialogResult = True
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winName_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        txtSearch.Focus()
    End Sub
End Class
