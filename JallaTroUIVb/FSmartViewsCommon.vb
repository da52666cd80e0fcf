' Lets the user save the current layout of a caller-supplied UltraGrid as a named .lyt file, or
' pick a stored layout to apply to that grid or delete. Callers must set oDGV and oLOAD_or_SAVE
' before the form loads, because Load reads oLOAD_or_SAVE to choose between save and load controls
' and RefreshSmartViews reads oDGV to list that grid's views. Each row of DsSmartViews.SMART_VEWS
' carries a FILE_PATH, and the load and delete actions read it from the grid's active row; saving
' and deleting re-run RefreshSmartViews so the list follows the files.
Imports System.IO
Imports JallaTro

Public Class FSmartViewsCommon

    'Variables to be filled before load
    Public Property oDGV As Infragistics.Win.UltraWinGrid.UltraGrid
    ''' <summary>
    ''' Only the exact value "Save" selects save mode; any other value, Nothing included, gives load
    ''' mode.
    ''' </summary>
    Public Property oLOAD_or_SAVE As String
    'Variables to be filled before load


    Private Property oCompletePathToSmartViewsForGridExtension() As String
    Private Sub FSmartViewsCommon_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try

            If oLOAD_or_SAVE = "Save" Then
                TB_NAME.Visible = True
                LBL_NAME.Visible = True
                Btn_Save.Visible = True

                ChkKeepDGVFilters.Visible = False

            Else
                TB_NAME.Visible = False
                LBL_NAME.Visible = False
                Btn_Save.Visible = False

                ChkKeepDGVFilters.Visible = True
            End If
            RefreshSmartViews()

        Catch ex As Exception

            MsgBox("Error while loading smart views" & vbNewLine & ex.Message)

        End Try

    End Sub
    Private Sub FSmartViewsCommon_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        ' Persists My.Settings on every close, whichever mode was used.
        My.Settings.Save()
    End Sub

    Private Sub CHK_ENABLE_DELETING_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ENABLE_DELETING.CheckedChanged
        ' Shows exactly one of the Delete and Load button columns, so a button click in a row
        ' either deletes or loads, never both; this needs columns keyed "Delete" and "Load" in
        ' band 0.
        If CHK_ENABLE_DELETING.Checked = True Then
            DGV_SMARTVIEWS.DisplayLayout.Bands(0).Columns("Delete").Hidden = False
            DGV_SMARTVIEWS.DisplayLayout.Bands(0).Columns("Load").Hidden = True
        Else
            DGV_SMARTVIEWS.DisplayLayout.Bands(0).Columns("Delete").Hidden = True
            DGV_SMARTVIEWS.DisplayLayout.Bands(0).Columns("Load").Hidden = False
        End If
    End Sub
    Private Sub RefreshSmartViews()

        Try

            ' Clearing first keeps repeated refreshes from adding duplicate rows.
            DsSmartViews.SMART_VEWS.Clear()
            Dim aSmartViewsForGrid As List(Of String) = InfraWinHelper.GetSmartViewsListForGrid(oDGV)
            For Each iSmartView As String In aSmartViewsForGrid
                Dim cds As JallaTroUIVb.DsSmartViews.SMART_VEWSRow = DsSmartViews.SMART_VEWS.NewRow
                ' The file name without extension is the display name, e.g.
                ' "...\Orders\Monthly.lyt" is listed as "Monthly".
                cds.SMARTVIEW_NAME = Path.GetFileNameWithoutExtension(iSmartView)
                cds.FILE_PATH = iSmartView
                DsSmartViews.SMART_VEWS.Rows.Add(cds)
            Next

            ' Sorting through the binding source lists views alphabetically, whatever order the
            ' helper returns.
            SMART_VEWSBindingSource.Sort = "SMARTVIEW_NAME"

        Catch ex As Exception

            MsgBox("Error while refreshing Smart views." & vbNewLine & ex.Message, MsgBoxStyle.Exclamation, "BMS365")

        End Try

    End Sub

    Private Sub SaveSmartView()

        Try

            ' The name is checked after RemoveSpecialCharacters, so a name that is blank once
            ' cleaned is refused; the same cleaned text becomes the file name.
            If String.IsNullOrWhiteSpace(StringOperations.RemoveSpecialCharacters(TB_NAME.Text)) Then
                MsgBox("Please enter a name for the Smart View.", MsgBoxStyle.Exclamation, "BMS365")
                Exit Sub
            End If
            ' Views for DGV_RESULTS go under an Audits subfolder named from the grid's Text before
            ' the first "(", e.g. "Stock audit (12)" gives "Stock audit", then cleaned; other
            ' grids use their Name as the folder.
            If oDGV.Name = "DGV_RESULTS" Then
                'then we need to append the selected audit folder
                oCompletePathToSmartViewsForGridExtension = TorsatraSharedData.GridSmartViewsFolder & "\" & "Audits" & "\" & StringOperations.RemoveSpecialCharacters(oDGV.Text.Split("(")(0).Trim) & "\" & StringOperations.RemoveSpecialCharacters(TB_NAME.Text) & ".lyt"
            Else
                oCompletePathToSmartViewsForGridExtension = TorsatraSharedData.GridSmartViewsFolder & "\" & oDGV.Name & "\" & StringOperations.RemoveSpecialCharacters(TB_NAME.Text) & ".lyt"
            End If

            ' Creates the folder on a grid's first save.
            If My.Computer.FileSystem.DirectoryExists(Path.GetDirectoryName(oCompletePathToSmartViewsForGridExtension)) = False Then My.Computer.FileSystem.CreateDirectory(Path.GetDirectoryName(oCompletePathToSmartViewsForGridExtension))
            oDGV.DisplayLayout.SaveAsXml(oCompletePathToSmartViewsForGridExtension, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
            ' A timestamped copy goes to the backup folder after each save.
            SharedXmlSerializerUtility.CreateBackupFileWTimeStamp(oCompletePathToSmartViewsForGridExtension, TorsatraSharedData.GridSmartViewsBackupFolder)
            RefreshSmartViews()
            MsgBox("Smart View saved.", MsgBoxStyle.Information, "BMS365")

        Catch ex As Exception

            MsgBox("Error while saving Smart View" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "BMS365")

        End Try


    End Sub

    Private Sub DeleteSmartView()

        Try

            If DGV_SMARTVIEWS.DisplayLayout.ActiveRow Is Nothing Then
                MsgBox("Please select a view and try again.", MsgBoxStyle.Information, "BMS365")
                Exit Sub
            End If

            If MsgBox("Delete Smart view?", MsgBoxStyle.YesNo, "BMS365") = MsgBoxResult.Yes Then

                ' A file already missing is skipped silently, but the list is still refreshed.
                Dim SelectedSmartView As String = DGV_SMARTVIEWS.ActiveRow.Cells("FILE_PATH").Value

                If File.Exists(SelectedSmartView) Then

                    File.Delete(SelectedSmartView)
                    MsgBox("Smart View deleted.", MsgBoxStyle.Information, "BMS365")

                End If

            End If

            ' Runs whether the user answered Yes or No.
            RefreshSmartViews()

        Catch ex As Exception

            MsgBox("Error while deleting smart view." & vbNewLine & ex.Message, MsgBoxStyle.Critical, "BMS365")

        End Try

    End Sub

    Private Sub Btn_Save_Click(sender As Object, e As EventArgs) Handles Btn_Save.Click
        SaveSmartView()
    End Sub

    Private Sub DGV_SMARTVIEWS_ClickCellButton(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles DGV_SMARTVIEWS.ClickCellButton

        Select Case e.Cell.Column.Key

            Case "Load"

                Dim SelectedSmartView As String = DGV_SMARTVIEWS.ActiveRow.Cells("FILE_PATH").Value
                ' The checkbox value tells the helper whether the grid's current filters should
                ' survive the applied layout.
                InfraWinHelper.ApplySmartViewToGrid(oDGV, SelectedSmartView, ChkKeepDGVFilters.Checked)
            Case "Delete"
                DeleteSmartView()

        End Select
    End Sub
End Class
