Partial Class CustomRowFiltersDialog
    Inherits System.Windows.Forms.Form

    Private addConditionButton As System.Windows.Forms.Button
    Private gridPanel As System.Windows.Forms.Panel
    Private cancelDialogButton As System.Windows.Forms.Button
    Private okButton As System.Windows.Forms.Button
    Private andRadioButton As System.Windows.Forms.RadioButton
    Private orRadioButton As System.Windows.Forms.RadioButton
    Private deleteButton As System.Windows.Forms.Button
    Private conditionsLabel As System.Windows.Forms.Label

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.Container = Nothing

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            If Not (Me.filterGrid Is Nothing) Then
                RemoveHandler Me.filterGrid.AfterRowInsert, New RowEventHandler(AddressOf OnGrid_AfterRowInsert)
                RemoveHandler Me.filterGrid.AfterRowsDeleted, AddressOf OnGrid_AfterRowsDeleted
                RemoveHandler Me.filterGrid.BeforeSelectChange, New BeforeSelectChangeEventHandler(AddressOf OnGrid_BeforeSelectChange)
                RemoveHandler Me.filterGrid.BeforeRowsDeleted, New BeforeRowsDeletedEventHandler(AddressOf OnGrid_BeforeRowsDeleted)
                RemoveHandler Me.filterGrid.CellListSelect, New CellEventHandler(AddressOf OnGrid_CellListSelect)
                RemoveHandler Me.filterGrid.AfterRowUpdate, New RowEventHandler(AddressOf OnGrid_AfterRowUpdate)
                RemoveHandler Me.filterGrid.BeforeCellListDropDown, New CancelableCellEventHandler(AddressOf OnGrid_BeforeCellDropDownList)
                RemoveHandler Me.filterGrid.CellChange, AddressOf OnGrid_OnCellChange

                Me.filterGrid.Dispose()
                Me.filterGrid = Nothing

                Me.rowSelectorImage.Dispose()
                Me.rowSelectorImage = Nothing
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.gridPanel = New System.Windows.Forms.Panel
        Me.addConditionButton = New System.Windows.Forms.Button
        Me.cancelDialogButton = New System.Windows.Forms.Button
        Me.okButton = New System.Windows.Forms.Button
        Me.andRadioButton = New System.Windows.Forms.RadioButton
        Me.orRadioButton = New System.Windows.Forms.RadioButton
        Me.deleteButton = New System.Windows.Forms.Button
        Me.conditionsLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'gridPanel
        '
        Me.gridPanel.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right
        Me.gridPanel.Location = New System.Drawing.Point(144, 8)
        Me.gridPanel.Name = "gridPanel"
        Me.gridPanel.Size = New System.Drawing.Size(400, 288)
        Me.gridPanel.TabIndex = 1
        Me.gridPanel.Tag = ""
        '
        'addConditionButton
        '
        Me.addConditionButton.Location = New System.Drawing.Point(8, 80)
        Me.addConditionButton.Name = "addConditionButton"
        Me.addConditionButton.Size = New System.Drawing.Size(128, 32)
        Me.addConditionButton.TabIndex = 2
        AddHandler Me.addConditionButton.Click, New System.EventHandler(AddressOf Me.addConditionButton_Click)
        '
        'cancelButton
        '
        Me.cancelDialogButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancelDialogButton.Location = New System.Drawing.Point(8, 200)
        Me.cancelDialogButton.Name = "cancelButton"
        Me.cancelDialogButton.Size = New System.Drawing.Size(128, 32)
        Me.cancelDialogButton.TabIndex = 5
        AddHandler Me.cancelDialogButton.Click, New System.EventHandler(AddressOf Me.cancelButton_Click)
        '
        'okButton
        '
        Me.okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.okButton.Enabled = False
        Me.okButton.Location = New System.Drawing.Point(8, 160)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(128, 32)
        Me.okButton.TabIndex = 4
        AddHandler Me.okButton.Click, New System.EventHandler(AddressOf Me.okButton_Click)
        '
        'andRadioButton
        '
        Me.andRadioButton.Checked = True
        Me.andRadioButton.Location = New System.Drawing.Point(8, 24)
        Me.andRadioButton.Name = "andRadioButton"
        Me.andRadioButton.Size = New System.Drawing.Size(128, 24)
        Me.andRadioButton.TabIndex = 6
        Me.andRadioButton.TabStop = True
        AddHandler Me.andRadioButton.CheckedChanged, New System.EventHandler(AddressOf Me.andRadioButton_CheckedChanged)
        '
        'orRadioButton
        '
        Me.orRadioButton.Location = New System.Drawing.Point(8, 48)
        Me.orRadioButton.Name = "orRadioButton"
        Me.orRadioButton.Size = New System.Drawing.Size(128, 24)
        Me.orRadioButton.TabIndex = 7
        AddHandler Me.orRadioButton.CheckedChanged, New System.EventHandler(AddressOf Me.andRadioButton_CheckedChanged)
        '
        'deleteButton
        '
        Me.deleteButton.Location = New System.Drawing.Point(8, 120)
        Me.deleteButton.Name = "deleteButton"
        Me.deleteButton.Size = New System.Drawing.Size(128, 32)
        Me.deleteButton.TabIndex = 3
        AddHandler Me.deleteButton.Click, New System.EventHandler(AddressOf Me.deleteButton_Click)
        '
        'conditionsLabel
        '
        Me.conditionsLabel.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.conditionsLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.conditionsLabel.Location = New System.Drawing.Point(8, 304)
        Me.conditionsLabel.Name = "conditionsLabel"
        Me.conditionsLabel.Size = New System.Drawing.Size(536, 24)
        Me.conditionsLabel.TabIndex = 8
        '
        'CustomRowFiltersDialog
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cancelDialogButton
        Me.ClientSize = New System.Drawing.Size(554, 334)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.conditionsLabel, Me.deleteButton, Me.okButton, Me.cancelDialogButton, Me.addConditionButton, Me.gridPanel, Me.andRadioButton, Me.orRadioButton})
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(360, 296)
        Me.Name = "CustomRowFiltersDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        AddHandler Me.Closing, New System.ComponentModel.CancelEventHandler(AddressOf Me.CustomRowFiltersDialog_Closing)
        AddHandler Me.Load, New System.EventHandler(AddressOf Me.RowFilterCustomDialog_Load)
        Me.ResumeLayout(False)

    End Sub

End Class
