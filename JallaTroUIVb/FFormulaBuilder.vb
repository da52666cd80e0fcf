'Formula builder: lists, adds, edits and deletes the calculated fields of one control and saves them to its formulas file.
Imports System.IO
Imports Infragistics.Win.UltraWinGrid

''' <summary>
''' Set ControlToApplyFormulas before showing the form. Saving creates CalculatedFieldsFolderPath
''' and then writes to the file path that InfraWinHelper computes for that control.
''' </summary>
Public Class FFormulaBuilder
    Inherits Form

    Public Property CalculatedFieldsFolderPath As String
    Public Property ControlToApplyFormulas As Control

    ''' <summary>
    ''' The grid binds to this DataSet's Formulas table, so every grid edit changes these rows
    ''' directly. Nothing reaches disk before Save.
    ''' </summary>
    Private ReadOnly oDsFormulas As New DsFormulas
    Friend WithEvents DGV_FORMULAS As New DataGridView
    Friend WithEvents LST_COLUMNS As New ListBox
    Friend WithEvents BtnAdd As New Button With {.Text = "Add", .Name = "BtnAdd"}
    Friend WithEvents BtnDelete As New Button With {.Text = "Delete", .Name = "BtnDelete"}
    Friend WithEvents BtnSave As New Button With {.Text = "Save", .Name = "BtnSave"}
    ''' <summary>
    ''' Because this button is also the CancelButton, both Esc and the button close the form with
    ''' Cancel without writing the file.
    ''' </summary>
    Friend WithEvents BtnCancel As New Button With {.Text = "Cancel", .Name = "BtnCancel", .DialogResult = DialogResult.Cancel}
    Private ReadOnly LBL_HELP As New Label With {.Dock = DockStyle.Top, .Height = 34}

    Public Sub New()
        Text = "Calculated Fields"
        Name = "FFormulaBuilder"
        ClientSize = New Size(980, 360)
        StartPosition = FormStartPosition.CenterScreen
        CancelButton = BtnCancel
        DGV_FORMULAS.Dock = DockStyle.Fill
        DGV_FORMULAS.Name = "DGV_FORMULAS"
        ' With AutoGenerateColumns off, only the six columns built below appear, each bound
        ' through DataPropertyName to the table column of the same name.
        DGV_FORMULAS.AutoGenerateColumns = False
        DGV_FORMULAS.AllowUserToAddRows = False
        For Each oKey As String In {"FormulaName", "FormulaExpression", "Description", "DataType", "DecimalPlaces", "PositionInGrid"}
            Dim oColumn As DataGridViewColumn
            If oKey = "DataType" Then
                oColumn = New DataGridViewComboBoxColumn
                ' A DataType loaded from the file that is not one of these five items raises the
                ' grid's DataError, which DGV_FORMULAS_DataError turns into a message.
                DirectCast(oColumn, DataGridViewComboBoxColumn).Items.AddRange("Percent", "Decimal", "Integer", "Bit", "Date")
            Else
                oColumn = New DataGridViewTextBoxColumn
            End If
            oColumn.Name = oKey
            oColumn.DataPropertyName = oKey
            oColumn.HeaderText = oKey
            DGV_FORMULAS.Columns.Add(oColumn)
        Next
        DGV_FORMULAS.Columns("FormulaExpression").Width = 220
        LST_COLUMNS.Dock = DockStyle.Left
        LST_COLUMNS.Width = 160
        LST_COLUMNS.Name = "LST_COLUMNS"
        LBL_HELP.Text = "Double-click a column on the left to add it to the formula as [COLUMN], e.g. [ORDER_QTY] * [UNIT_PRICE]." & vbNewLine & "Data types: Percent, Decimal, Integer, Bit, Date."
        Dim oButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
        ' With right-to-left flow, the first control added (Cancel) sits at the far right, so the
        ' buttons read Add, Delete, Save, Cancel from left to right.
        oButtons.Controls.AddRange({BtnCancel, BtnSave, BtnDelete, BtnAdd})
        ' Docking runs in reverse order of addition. The grid, added first, is docked last and
        ' fills the space left by the list, the label and the buttons.
        Controls.AddRange(New Control() {DGV_FORMULAS, LST_COLUMNS, LBL_HELP, oButtons})
    End Sub

    Private Sub FFormulaBuilder_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' A Nothing ControlToApplyFormulas throws here, and the form shows the load error with
            ' an empty list and grid.
            Text = "Calculated Fields - " & ControlToApplyFormulas.Name
            Dim oGrid As UltraGrid = TryCast(ControlToApplyFormulas, UltraGrid)
            If oGrid IsNot Nothing Then
                ' Only band 0, the top-level rows, is read. Columns that already carry a Formula
                ' are left out, so they cannot be double-clicked into an expression.
                For Each oColumn As UltraGridColumn In oGrid.DisplayLayout.Bands(0).Columns
                    If String.IsNullOrWhiteSpace(oColumn.Formula) Then LST_COLUMNS.Items.Add(oColumn.Key)
                Next
            End If
            Dim oPath As String = InfraWinHelper.CompletePathToCalculatedFieldsFileCommon(ControlToApplyFormulas)
            ' A missing file is not an error. The table simply starts empty.
            If File.Exists(oPath) Then oDsFormulas.ReadXml(oPath)
            DGV_FORMULAS.DataSource = oDsFormulas.Formulas
        Catch ex As Exception
            MsgBox("Error while loading formulas" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "BMS365")
        End Try
    End Sub

    ''' <summary>
    ''' Appends "[KEY]" to the current row's expression: "[ORDER_QTY] * " followed by a double-click
    ''' on UNIT_PRICE gives "[ORDER_QTY] * [UNIT_PRICE]". It does nothing if no column or no row is
    ''' selected.
    ''' </summary>
    Private Sub LST_COLUMNS_DoubleClick(sender As Object, e As EventArgs) Handles LST_COLUMNS.DoubleClick
        If LST_COLUMNS.SelectedItem Is Nothing OrElse DGV_FORMULAS.CurrentRow Is Nothing Then Exit Sub
        ' EndEdit first commits any text still being typed in a cell, so the append works on the
        ' latest value.
        DGV_FORMULAS.EndEdit()
        Dim oCell As DataGridViewCell = DGV_FORMULAS.CurrentRow.Cells("FormulaExpression")
        oCell.Value = oCell.Value.ToString & "[" & LST_COLUMNS.SelectedItem.ToString & "]"
    End Sub

    Private Sub BtnAdd_Click(sender As Object, e As EventArgs) Handles BtnAdd.Click
        DGV_FORMULAS.EndEdit()
        ' The default name is numbered from the row count: with two rows the new one is
        ' "FORMULA_3". After a delete this can repeat an existing name, which Save then rejects.
        ' PositionInGrid is set to the number of listed columns.
        oDsFormulas.Formulas.Rows.Add("FORMULA_" & (oDsFormulas.Formulas.Rows.Count + 1), "", "", "Decimal", 2, LST_COLUMNS.Items.Count)
        DGV_FORMULAS.CurrentCell = DGV_FORMULAS.Rows(DGV_FORMULAS.Rows.Count - 1).Cells("FormulaName")
        DGV_FORMULAS.BeginEdit(True)
    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        If DGV_FORMULAS.CurrentRow Is Nothing Then
            MsgBox("Please select a formula and try again.", MsgBoxStyle.Information, "BMS365")
            Exit Sub
        End If
        If MsgBox("Delete formula?", MsgBoxStyle.YesNo, "BMS365") = MsgBoxResult.Yes Then
            ' Removing the grid row deletes the bound DataRow. The file still holds the formula
            ' until Save rewrites it.
            DGV_FORMULAS.Rows.Remove(DGV_FORMULAS.CurrentRow)
        End If
    End Sub

    ''' <summary>
    ''' Validates every row, then writes the whole table and closes with OK. The first rule broken
    ''' shows a message and stops before anything is written: a blank name or expression, a name
    ''' equal to a listed column, or a name used by another row.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Try
            DGV_FORMULAS.EndEdit()
            ' Also ends the binding's current edit, so the last row typed into is in the table
            ' before Select reads it.
            BindingContext(oDsFormulas.Formulas).EndCurrentEdit()
            ' Select() with no arguments returns current rows only. Rows deleted in this session
            ' are neither checked nor compared.
            Dim oRows As DataRow() = oDsFormulas.Formulas.Select()
            For Each oRow As DsFormulas.FormulasRow In oRows
                Dim oName As String = oRow("FormulaName").ToString.Trim
                If oName = "" OrElse oRow("FormulaExpression").ToString.Trim = "" Then
                    MsgBox("Every formula needs a name and an expression.", MsgBoxStyle.Exclamation, "BMS365")
                    Exit Sub
                End If
                ' The count runs over all rows after trimming. Two rows named "TOTAL" and "TOTAL "
                ' both count, so the first of them reached is reported.
                If LST_COLUMNS.Items.Contains(oName) OrElse oRows.Count(Function(r) r("FormulaName").ToString.Trim = oName) > 1 Then
                    MsgBox("The name " & oName & " is already used by a column or another formula.", MsgBoxStyle.Exclamation, "BMS365")
                    Exit Sub
                End If
                ' Stores the trimmed name, so " TOTAL " is saved as "TOTAL".
                oRow.FormulaName = oName
            Next
            Directory.CreateDirectory(CalculatedFieldsFolderPath)
            oDsFormulas.AcceptChanges()
            oDsFormulas.WriteXml(InfraWinHelper.CompletePathToCalculatedFieldsFileCommon(ControlToApplyFormulas))
            ' Setting DialogResult closes the modal form and returns OK to the caller.
            DialogResult = DialogResult.OK
        Catch ex As Exception
            MsgBox("Error while saving formulas" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "BMS365")
        End Try
    End Sub

    ''' <summary>
    ''' Setting ThrowException to False stops the grid from raising the exception and shows a
    ''' message instead, for example after typing "abc" into DecimalPlaces.
    ''' </summary>
    Private Sub DGV_FORMULAS_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DGV_FORMULAS.DataError
        e.ThrowException = False
        MsgBox("Error while editing formula" & vbNewLine & e.Exception.Message, MsgBoxStyle.Exclamation, "BMS365")
    End Sub
End Class
