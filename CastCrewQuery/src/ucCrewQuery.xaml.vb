' Represents one crew-member criterion, built from a display name and a list of ids. On load it
' scans the credits of each id in g_Dict and fills the combo box with "Any crew function" plus
' each distinct credit subtype that person holds. ComparisonValue exposes the chosen function. The
' Remove event passes the control itself so the host can take it out.
Imports System.ComponentModel
Imports System.Windows
Imports ProfilerData

Public Class ucCrewQuery
    Public Event Remove(ByVal Sender As Object)

    Public CrewName As String
    Public IdList As List(Of String)
    Public ReadOnly Property ComparisonValue As String
        Get
            Return cboFunction.SelectedValue
        End Get
    End Property


    Public Sub New(ByVal Name As String, ByVal IdList As List(Of String))
        InitializeComponent()

        CrewName = Name
        Me.IdList = IdList
    End Sub

    Private Sub ucCrewQuery_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Loaded can fire again when the control re-enters the visual tree, so a filled combo
            ' means the work is already done and the items are not added twice.
            If cboFunction.Items.Count > 0 Then Exit Sub

            txtName.Text = CrewName

            ' Used as a sorted set: only the keys matter, giving the subtypes in alphabetical
            ' order with duplicates skipped.
            Dim Jobs As New SortedList(Of String, String)

            For Each Id As String In IdList
                For Each Credit As clsCredit In g_Dict(Id).Credits
                    Dim Name = Credit.FullName
                    ' Rebuilds the same display form as CrewName, e.g. BirthYear 1950 gives "A B
                    ' (1950)", so a match needs the year whenever one is recorded.
                    If Credit.BirthYear > 0 Then Name = $"{Credit.FullName} ({Credit.BirthYear})"

                    If Name = CrewName Then
                        If Credit.CreditSubtype IsNot Nothing Then
                            If Jobs.ContainsKey(Credit.CreditSubtype) = False Then Jobs.Add(Credit.CreditSubtype, String.Empty)
                        End If
                    End If
                Next
            Next

            cboFunction.Items.Add("Any crew function")
            For Each Item As String In Jobs.Keys
                cboFunction.Items.Add(Item)
            Next

            ' Index 0 is "Any crew function", so a new criterion starts unrestricted.
            cboFunction.SelectedIndex = 0

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnRemove_Click(sender As Object, e As RoutedEventArgs) Handles btnRemove.Click
        RaiseEvent Remove(Me)
    End Sub
End Class
