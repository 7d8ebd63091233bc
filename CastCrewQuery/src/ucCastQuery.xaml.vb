' A WPF user control that stands for one cast member in a query. It holds the member's display
' name and a list of ids. On first load it fills a role combo box from the actors of each g_Dict
' entry for those ids. ComparisonValue exposes the chosen role's tag, which is "Any role" by
' default. The remove button raises Remove with the control itself, so the owner can take it off.
Imports System.Windows
Imports System.Windows.Controls

Public Class ucCastQuery

#Region "Properties"
    Public Event Remove(Sender As Object)

    Public CastName As String

    Public IdList As List(Of String)

    ''' <summary>
    ''' Returns the Tag of the selected ComboBoxItem; if the cast fails, the error is shown and an
    ''' empty string is returned.
    ''' </summary>
    Public ReadOnly Property ComparisonValue As String
        Get
            Try
                Return DirectCast(cboRole.SelectedItem, ComboBoxItem).Tag

            Catch ex As Exception
                clsError.ShowError(ex)
                Return String.Empty
            End Try
        End Get
    End Property

#End Region

    Public Sub New(Name As String, IdList As List(Of String))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.CastName = Name
        Me.IdList = IdList
    End Sub    'New

#Region "Form Methods"
    Private Sub ucCastQuery_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Try
            ' Loaded can fire again when the control re-enters the visual tree, and this check
            ' stops the combo from being filled twice.
            If cboRole.Items.Count = 0 Then

                txtName.Text = CastName

                '- Read cast members and populate combo box
                Dim RoleCounts As New SortedList(Of String, Integer)

                For Each Item As String In IdList
                    For Each actor As ProfilerData.clsActor In g_Dict(Item).Actors
                        Dim Cast As String = actor.FullName
                        ' The match key follows the display form, such as FullName plus " (1970)"
                        ' when a birth year is known, or the bare FullName when it is not.
                        If actor.BirthYear > 0 Then Cast = $"{actor.FullName} ({actor.BirthYear})"
                        If Cast = CastName Then
                            If actor.Role Is Nothing OrElse actor.Role.Trim = String.Empty Then
                                ' Blank roles are written back onto the actor object itself, so
                                ' they all group under one key.
                                actor.Role = "[unspecified]"
                            End If

                            ' Counts how many matching entries list this person in each role, with
                            ' keys kept in sorted order.
                            If Not RoleCounts.ContainsKey(actor.Role) Then
                                RoleCounts.Add(actor.Role, 1)
                            Else
                                Dim num As Integer = RoleCounts.Item(actor.Role)
                                num += 1
                                RoleCounts.Item(actor.Role) = num
                            End If
                        End If
                    Next
                Next

                Dim cbi As ComboBoxItem = New ComboBoxItem()
                cbi.Content = "Any role"
                cbi.Tag = "Any role"
                cboRole.Items.Add(cbi)

                For Each key In RoleCounts.Keys
                    Dim cbi2 As ComboBoxItem = New ComboBoxItem()

                    Dim num As Integer = RoleCounts.Item(key)
                    If num = 1 Then
                        cbi2.Content = key
                    Else
                        ' A role seen three times shows as "Role [3]", while the Tag keeps the
                        ' bare role for comparison.
                        cbi2.Content = $"{key} [{num}]"
                    End If

                    cbi2.Tag = key

                    cboRole.Items.Add(cbi2)
                Next

                cboRole.SelectedIndex = 0
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub    'ucCastQuery_Loaded

    Private Sub btnRemove_Click(sender As Object, e As RoutedEventArgs) Handles btnRemove.Click
        RaiseEvent Remove(Me)
    End Sub    'btnRemove_Click

#End Region

End Class
