Imports System.ComponentModel
Imports System.Windows
Imports Microsoft.Win32
Imports ProfilerData

Public Class winMain
    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive this one instance's progress and
    ''' completion events, for every load.
    ''' </summary>
    Private WithEvents m_Data As New ProData

    Private Sub mnuOpen_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpen.Click
        Try
            Dim dlg As New OpenFileDialog With {.Filter = "Exported collection (*.xml)|*.xml"}
            If dlg.ShowDialog(Me) Then
                ' The query stays disabled while the load runs; only a load that ends without
                ' error calls Initiate below.
                ucQuery.DisableButtons()
                ' Nothing in the program reads images. Load returns at once; the profiles are
                ' there at RunWorkerCompleted.
                m_Data.Load(dlg.FileName, String.Empty)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub m_Data_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles m_Data.ProgressChanged
        ' The events come through the synchronization context current at Load, here the window's,
        ' so the bar can be set directly.
        pbLoad.Value = e.ProgressPercentage
    End Sub

    Private Sub m_Data_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles m_Data.RunWorkerCompleted
        Try
            ' The bar is reset first, so it is cleared whether the load failed or not.
            pbLoad.Value = 0
            If e.Error IsNot Nothing Then
                clsError.ShowError(e.Error)
            Else
                ' The global is replaced only on success; after a failed load, g_Dict keeps the
                ' previous collection.
                g_Dict = m_Data.ProfilerDictionary
                ucQuery.Initiate(g_Dict)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuJolieSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuJolieSettings.Click
        Dim win As New winJolieSettings With {.Owner = Me}
        win.ShowDialog()
    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
        Dim win As New winAbout With {.Owner = Me}
        win.ShowDialog()
    End Sub
End Class
