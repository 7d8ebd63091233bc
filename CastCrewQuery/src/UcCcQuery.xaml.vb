' Indexes a dictionary of profiles by cast and crew name on a background worker, then lets the
' user build name queries and combine their hits into a title-sorted result grid. Initiate clears
' the indexes and starts the worker. DoWork maps each display name to the IDs of the profiles it
' appears in and gathers names that carry a birth year. Only the completion handler enables the
' add buttons, so queries are built on finished indexes. btnRun evaluates each query against
' g_Dict and merges the hits with AND or OR.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports ProfilerData

Public Class UcCcQuery
	''' <summary>
	''' Progress is reported once per 1000 newly indexed names, so 2500 new cast names give reports
	''' at 1000 and 2000.
	''' </summary>
	Const cCountEach As Integer = 1000
	''' <summary>
	''' DoWork runs off the UI thread and touches no controls; ProgressChanged and
	''' RunWorkerCompleted update the UI.
	''' </summary>
	Private WithEvents m_bgw As New BackgroundWorker

	''' <summary>
	''' Set of names that include a birth year; values are always String.Empty and only the sorted
	''' keys are used.
	''' </summary>
	Private m_ByList As New SortedList(Of String, String)

	''' <summary>
	''' Written by the worker and read by ProgressChanged as the prefix of the status text.
	''' </summary>
	Private m_State As String
	Private m_Dict As Dictionary(Of String, clsProfile)
	''' <summary>
	''' Display name to distinct profile IDs; the invariant-culture comparer fixes the key order.
	''' </summary>
	Private m_CastList As New SortedList(Of String, List(Of String))(StringComparer.InvariantCulture)
	Private m_CrewList As New SortedList(Of String, List(Of String))(StringComparer.InvariantCulture)
	''' <summary>
	''' Columns are defined once; rows are cleared and refilled on each run.
	''' </summary>
	Private m_DataTable As New DataTable

	Private m_HitList As New SortedList(Of String, String)

	''' <summary>
	''' The key check matters because SortedList.Add throws on a duplicate key, and one name occurs
	''' in many profiles.
	''' </summary>
	Private Sub AddToByList(Name As String)

		Try
			If Not m_ByList.ContainsKey(Name) Then
				m_ByList.Add(Name, String.Empty)
			End If

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

	''' <summary>
	''' Keeps a reference to Dict for the worker to enumerate. RunWorkerAsync throws if the worker
	''' is still busy from an earlier call.
	''' </summary>
	Public Sub Initiate(Dict As Dictionary(Of String, clsProfile))

		Try
			m_ByList.Clear()
			m_CastList.Clear()
			m_CrewList.Clear()
			m_Dict = Dict
			' ReportProgress throws unless this flag is set.
			m_bgw.WorkerReportsProgress = True

			m_bgw.RunWorkerAsync()

			DefineDatatable()

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

	Private Sub m_bgw_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles m_bgw.DoWork
		Try
			Dim i As Integer = 0

			m_State = "Parsing cast"

			For Each Profile As clsProfile In m_Dict.Values
				For Each Actor As clsActor In Profile.Actors
					' Only entries of divider type Name are indexed; all other entries are
					' skipped.
					If Actor.DividerType = clsActor.eDividerType.Name Then
						Dim Name = Actor.FullName
						' A BirthYear of 1950 turns the key into "<FullName> (1950)" and records
						' it for the birth-year check; a year of 0 keeps the plain name and
						' records nothing.
						If Actor.BirthYear > 0 Then
							Name = $"{Actor.FullName} ({Actor.BirthYear})"
							AddToByList(Name)
						End If
						If m_CastList.ContainsKey(Name) Then
							Dim List = m_CastList.Item(Name)
							' The ID check stops a profile that lists the same person twice from
							' being stored twice under that name.
							If Not List.Contains(Profile.ID) Then
								List.Add(Profile.ID)
								m_CastList.Item(Name) = List
							End If
						Else
							Dim NewList As New List(Of String) From {Profile.ID}
							m_CastList.Add(Name, NewList)
							' The counter counts distinct names, not profiles, so the status shows
							' how many names are indexed so far.
							i += 1
							If i Mod cCountEach = 0 Then m_bgw.ReportProgress(i)
						End If
					End If
				Next
			Next

			m_State = "Parsing crew"
			' Reset so crew progress counts from zero under the new state text.
			i = 0
			For Each Profile As clsProfile In m_Dict.Values
				For Each Credit As clsCredit In Profile.Credits
					If Credit.DividerType = clsCredit.eDividerType.Name Then
						Dim Name = Credit.FullName
						If Credit.BirthYear > 0 Then
							Name = $"{Credit.FullName} ({Credit.BirthYear})"
							AddToByList(Name)
						End If
						If m_CrewList.ContainsKey(Name) Then
							Dim List = m_CrewList.Item(Name)
							If Not List.Contains(Profile.ID) Then
								List.Add(Profile.ID)
								m_CrewList.Item(Name) = List
							End If
						Else
							Dim NewList As New List(Of String) From {Profile.ID}
							m_CrewList.Add(Name, NewList)
							i += 1
							If i Mod cCountEach = 0 Then m_bgw.ReportProgress(i)
						End If
					End If
				Next
			Next

		Catch ex As Exception
			' Because the exception is caught here, DoWork still ends normally and
			' RunWorkerCompleted reports whatever was indexed before the error.
			MessageBox.Show(ex.ToString)
		End Try

	End Sub

	Private Sub m_bgw_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles m_bgw.ProgressChanged

		' ProgressPercentage carries the running name count, not a percentage, e.g. "Parsing crew
		' 3000".
		txtStatus.Text = m_State & " " & e.ProgressPercentage.ToString

	End Sub

	Private Sub m_bgw_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_bgw.RunWorkerCompleted
		Try
			txtStatus.Text = $"{m_CastList.Count} cast members and {m_CrewList.Count} crew members parsed."
			btnAddCast.IsEnabled = True
			btnAddCrew.IsEnabled = True

			PublishByList()

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

	Private Sub btnAddCast_Click(sender As Object, e As RoutedEventArgs) Handles btnAddCast.Click

		Try
			' The dialog receives the cast index; when it returns True, its selected name and ID
			' list become a query control that can remove itself through Remove.
			Dim win As New winName(m_CastList, True)
			If win.ShowDialog Then
				Dim CastQuery As New ucCastQuery(win.SelectedName, win.SelectedList)
				AddHandler CastQuery.Remove, AddressOf Remove
				lstQueries.Items.Add(CastQuery)
				btnRun.IsEnabled = True
			End If
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

	Private Sub btnAddCrew_Click(sender As Object, e As RoutedEventArgs) Handles btnAddCrew.Click

		Try
			Dim win As New winName(m_CrewList, False)
			If win.ShowDialog Then
				Dim CrewQuery As New ucCrewQuery(win.SelectedName, win.SelectedList)
				AddHandler CrewQuery.Remove, AddressOf Remove
				lstQueries.Items.Add(CrewQuery)
				btnRun.IsEnabled = True
			End If
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

	''' <summary>
	''' Replaces the listed names with only those missing from the external list. The year suffix is
	''' stripped by splitting at the first "(", so "&lt;FullName&gt; (1950)" is compared as
	''' "&lt;FullName&gt;".
	''' </summary>
	Private Sub btnCheck_Click(sender As Object, e As RoutedEventArgs) Handles btnCheck.Click
		Try
			Dim BYlist As List(Of String) = clsBirthYear.GetBirthyearList
			If BYlist Is Nothing Then
				MessageBox.Show("Could not obtain birthyear list")
				txtStatus.Text = String.Empty

			Else
				lstBY.Items.Clear()
				For i = 0 To m_ByList.Count - 1
					Dim Name As String = m_ByList.Keys(i)
					Dim BaseName = Name.Split("("c)(0).Trim
					If Not BYlist.Contains(BaseName) Then
						lstBY.Items.Add($"{Name} is not in the BY list")
					End If
				Next

				txtStatus.Text = $"{lstBY.Items.Count} names found"
			End If

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

	''' <summary>
	''' Writes each line of lstBY to a randomly named .txt file in the temp folder and passes that
	''' path to Process.Start.
	''' </summary>
	Private Sub btnEdit_Click(sender As Object, e As RoutedEventArgs) Handles btnEdit.Click
		Try
			Dim FileStr = Path.ChangeExtension(Path.Combine(Path.GetTempPath, Path.GetRandomFileName), ".txt")
			Using sw As New StreamWriter(FileStr)
				For i = 0 To lstBY.Items.Count - 1
					sw.WriteLine(lstBY.Items(i))
				Next
			End Using

			System.Diagnostics.Process.Start(FileStr)

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

	''' <summary>
	''' The first query seeds the hit list and each later query narrows or widens it; Run is enabled
	''' only while a query exists, so Items(0) is there. With hits {A,B,C} and {B,D}, AND gives {B}
	''' and OR gives {A,B,C,D}.
	''' </summary>
	Private Sub btnRun_Click(sender As Object, e As RoutedEventArgs) Handles btnRun.Click
		Try
			m_HitList.Clear()
			' Clears rows only; the columns from DefineDatatable stay.
			m_DataTable.Clear()
			If TypeOf lstQueries.Items(0) Is ucCastQuery Then
				Dim Query As ucCastQuery = lstQueries.Items(0)
				m_HitList = GetCastList(Query)

			Else
				Dim Query As ucCrewQuery = lstQueries.Items(0)
				m_HitList = GetCrewList(Query)

			End If

			For i As Integer = 1 To lstQueries.Items.Count - 1
				Dim TempHitlist As New SortedList(Of String, String)

				If TypeOf lstQueries.Items(i) Is ucCastQuery Then
					Dim Query As ucCastQuery = lstQueries.Items(i)
					TempHitlist = GetCastList(Query)

				Else
					Dim Query As ucCrewQuery = lstQueries.Items(i)
					TempHitlist = GetCrewList(Query)

				End If

				If rbAnd.IsChecked Then
					' Walks backwards so RemoveAt does not shift entries that have not been
					' checked yet.
					For j = m_HitList.Count - 1 To 0 Step -1
						If Not TempHitlist.ContainsKey(m_HitList.Keys(j)) Then
							m_HitList.RemoveAt(j)
						End If
					Next
				Else
					For j = 0 To TempHitlist.Count - 1
						If Not m_HitList.ContainsKey(TempHitlist.Keys(j)) Then
							m_HitList.Add(TempHitlist.Keys(j), TempHitlist.Values(j))
						End If
					Next
				End If
			Next

			ListHits(m_HitList)

			' Switching to the result tab fires SelectionChanged, which shows the new row count.
			tabMain.SelectedIndex = 1

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

	''' <summary>
	''' The column-count guard keeps repeated Initiate calls from adding the columns again, since a
	''' DataTable rejects duplicate column names.
	''' </summary>
	Private Sub DefineDatatable()

		Try
			If m_DataTable.Columns.Count = 0 Then
				Dim CollNr As New DataColumn("CollNr", Type.GetType("System.Int32"))
				Dim Title As New DataColumn("Title", Type.GetType("System.String"))
				Dim Media As New DataColumn("Media", Type.GetType("System.String"))
				Dim ID As New DataColumn("ID", Type.GetType("System.String"))
				m_DataTable.Columns.Add(CollNr)
				m_DataTable.Columns.Add(Title)
				m_DataTable.Columns.Add(Media)
				m_DataTable.Columns.Add(ID)

			End If

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

	''' <summary>
	''' Returns the control to its state before parsing; the add buttons come back only after the
	''' worker completes.
	''' </summary>
	Public Sub DisableButtons()

		Try
			btnAddCast.IsEnabled = False
			btnAddCrew.IsEnabled = False
			btnRun.IsEnabled = False
			txtStatus.Text = String.Empty
			lstQueries.Items.Clear()
			tabMain.SelectedIndex = 0
			tabBY.IsEnabled = False

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

	''' <summary>
	''' Rebuilds each actor's display name exactly as DoWork does, so it matches CastName. A profile
	''' qualifies on a matching role or on "Any role". Exit For adds each profile once per ID.
	''' </summary>
	Private Function GetCastList(Query As ucCastQuery) As SortedList(Of String, String)

		Dim SList As New SortedList(Of String, String)

		Try
			For Each Id In Query.IdList
				Dim Profile = g_Dict(Id)
				For Each Actor As clsActor In Profile.Actors
					Dim Name = Actor.FullName
					If Actor.BirthYear > 0 Then Name = $"{Actor.FullName} ({Actor.BirthYear})"
					If Query.CastName = Name Then
						If Actor.Role = Query.ComparisonValue OrElse Query.ComparisonValue = "Any role" Then
							SList.Add(Id, Profile.Title)
							Exit For
						End If
					End If
				Next
			Next

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

		Return SList
	End Function

	''' <summary>
	''' Same as GetCastList for credits, matching CreditSubtype or "Any crew function".
	''' </summary>
	Private Function GetCrewList(Query As ucCrewQuery) As SortedList(Of String, String)

		Dim SList As New SortedList(Of String, String)

		Try
			For Each Id In Query.IdList
				Dim Profile = g_Dict(Id)
				For Each Credit As clsCredit In Profile.Credits
					Dim Name = Credit.FullName
					If Credit.BirthYear > 0 Then Name = $"{Credit.FullName} ({Credit.BirthYear})"
					If Name = Query.CrewName Then
						If Credit.CreditSubtype = Query.ComparisonValue OrElse Query.ComparisonValue = "Any crew function" Then
							SList.Add(Id, Profile.Title)
							Exit For
						End If
					End If
				Next
			Next

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

		Return SList
	End Function

	Private Sub grdResult_AutoGeneratingColumn(sender As Object, e As DataGridAutoGeneratingColumnEventArgs) Handles grdResult.AutoGeneratingColumn

		Try
			' Hidden from view but kept in the DataView for the double-click lookup.
			If e.Column.Header = "ID" Then
				e.Column.Visibility = Visibility.Collapsed

			End If

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

	''' <summary>
	''' Takes the item's index in the grid and reads ID from the same sorted DataView at that index,
	''' then opens the profile through clsJolie or clsProfiler, depending on the setting.
	''' </summary>
	Private Sub grdResult_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles grdResult.MouseDoubleClick

		Try
			If grdResult.SelectedCells.Count > 0 Then
				Dim Cell As DataGridCellInfo = grdResult.SelectedCells(0)
				If Cell.Column.Header <> "Select" Then
					Dim DView As DataView = Cell.Item.DataView
					Dim i = grdResult.Items.IndexOf(Cell.Item)
					Dim Id As String = DView(i).Row.Item("ID")
					If clsSettings.UseHttpJolie Then clsJolie.SelectProfile(Id) Else clsProfiler.SelectProfile(Id)
				End If

			End If

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

	''' <summary>
	''' Adds one row per hit from g_Dict, using the profile's first media type. The view is sorted
	''' by title, so rows are not in hit-list ID order.
	''' </summary>
	Private Sub ListHits(HitList As SortedList(Of String, String))

		Try
			For i As Integer = 0 To HitList.Count - 1
				Dim Profile As clsProfile = g_Dict(HitList.Keys(i))
				Dim Row = m_DataTable.NewRow
				Row.Item("CollNr") = Profile.CollectionNumber
				Row.Item("Title") = Profile.Title
				Row.Item("ID") = Profile.ID
				Row.Item("Media") = Profile.MediaTypes(0)
				m_DataTable.Rows.Add(Row)
			Next

			Dim DView As New DataView(m_DataTable)
			DView.Sort = "Title ASC"
			grdResult.ItemsSource = DView

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

	''' <summary>
	''' Shows every birth-year name and unlocks the tab for the check.
	''' </summary>
	Private Sub PublishByList()

		Try
			lstBY.Items.Clear()
			For Each NewKey In m_ByList.Keys
				lstBY.Items.Add(NewKey)
			Next

			tabBY.IsEnabled = True

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

	''' <summary>
	''' Disabling Run when the list empties protects the Items(0) read in btnRun_Click.
	''' </summary>
	Private Sub Remove(Sender As Object)

		Try
			lstQueries.Items.Remove(Sender)
			If lstQueries.Items.Count = 0 Then
				btnRun.IsEnabled = False

			End If

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

	Private Sub tabMain_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles tabMain.SelectionChanged

		Try
			' Index 3 shows the lstBY count; other indexes leave the status unchanged.
			Select Case tabMain.SelectedIndex
				Case 0
					txtStatus.Text = String.Empty
				Case 1
					txtStatus.Text = $"{m_DataTable.Rows.Count} matching profiles found."
				Case 3
					txtStatus.Text = $"{lstBY.Items.Count} names found."
			End Select

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

	End Sub

End Class
