Partial Friend Class ColumnEditorDialog
	Inherits System.Windows.Forms.Form

	Private RemoveButton As System.Windows.Forms.Button
	Private PropertyLabel As System.Windows.Forms.Label
	Private ColumnPropertyGrid As Infragistics.Shared.UltraPropPagePropertyGrid
	Private AddButton As System.Windows.Forms.Button
	Private ColumnListBox As UltraGridColumnListBox
	Private ColumnLabel As System.Windows.Forms.Label
	Private OkButton As System.Windows.Forms.Button
	Private CloseButton As System.Windows.Forms.Button
	Private PropertyGridContextMenu As System.Windows.Forms.ContextMenu
	Private menuItemShowToolBar As System.Windows.Forms.MenuItem
	Private menuItemShowDescription As System.Windows.Forms.MenuItem
	Private menuItemReset As System.Windows.Forms.MenuItem
	Private menuItemSeparator As System.Windows.Forms.MenuItem
	Private components As System.ComponentModel.Container = Nothing

#Region "Code previously contained in Destructor"

       Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
           If disposing Then
               If Not (components Is Nothing) Then
                   components.Dispose()
               End If
           End If
           MyBase.Dispose(disposing)
       End Sub

#End Region

#Region "Windows Form Designer generated code"

       Private Sub InitializeComponent()
           Me.PropertyGridContextMenu = New System.Windows.Forms.ContextMenu
           Me.menuItemReset = New System.Windows.Forms.MenuItem
           Me.menuItemSeparator = New System.Windows.Forms.MenuItem
           Me.menuItemShowToolBar = New System.Windows.Forms.MenuItem
           Me.menuItemShowDescription = New System.Windows.Forms.MenuItem
           Me.OkButton = New System.Windows.Forms.Button
           Me.RemoveButton = New System.Windows.Forms.Button
           Me.CloseButton = New System.Windows.Forms.Button
           Me.AddButton = New System.Windows.Forms.Button
           Me.PropertyLabel = New System.Windows.Forms.Label
           Me.ColumnLabel = New System.Windows.Forms.Label
           Me.ColumnPropertyGrid = New Infragistics.Shared.UltraPropPagePropertyGrid
           Me.ColumnListBox = New UltraGridColumnListBox
           Me.SuspendLayout()
           '
           'PropertyGridContextMenu
           '
           Me.PropertyGridContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuItemReset, Me.menuItemSeparator, Me.menuItemShowToolBar, Me.menuItemShowDescription})
           Me.PropertyGridContextMenu.RightToLeft = System.Windows.Forms.RightToLeft.No
           AddHandler Me.PropertyGridContextMenu.Popup, AddressOf Me.PropertyGridContextMenu_Popup
           '
           'menuItemReset
           '
           Me.menuItemReset.Enabled = False
           Me.menuItemReset.Index = 0
           Me.menuItemReset.Text = "Reset"
           AddHandler Me.menuItemReset.Click, AddressOf Me.menuItemReset_Click
           '
           'menuItemSeparator
           '
           Me.menuItemSeparator.Index = 1
           Me.menuItemSeparator.Text = "-"
           '
           'menuItemShowToolBar
           '
           Me.menuItemShowToolBar.Checked = True
           Me.menuItemShowToolBar.Index = 2
           Me.menuItemShowToolBar.Text = "Show ToolBar"
           AddHandler Me.menuItemShowToolBar.Click, AddressOf Me.menuItemShowToolBar_Click
           '
           'menuItemShowDescription
           '
           Me.menuItemShowDescription.Index = 3
           Me.menuItemShowDescription.Text = "Show Description"
           AddHandler Me.menuItemShowDescription.Click, AddressOf Me.menuItemShowDescription_Click
           '
           'OkButton
           '
           Me.OkButton.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
           Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
           Me.OkButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
           Me.OkButton.Location = New System.Drawing.Point(305, 268)
           Me.OkButton.Name = "OkButton"
           Me.OkButton.Size = New System.Drawing.Size(76, 24)
           Me.OkButton.TabIndex = 6
           Me.OkButton.Text = "OK"
           AddHandler Me.OkButton.Click, AddressOf Me.OkButton_Click
           '
           'RemoveButton
           '
           Me.RemoveButton.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
           Me.RemoveButton.Enabled = False
           Me.RemoveButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
           Me.RemoveButton.Location = New System.Drawing.Point(110, 228)
           Me.RemoveButton.Name = "RemoveButton"
           Me.RemoveButton.Size = New System.Drawing.Size(84, 24)
           Me.RemoveButton.TabIndex = 3
           Me.RemoveButton.Text = "&Remove"
           AddHandler Me.RemoveButton.Click, AddressOf Me.RemoveButton_Click
           '
           'CloseButton
           '
           Me.CloseButton.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
           Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
           Me.CloseButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
           Me.CloseButton.Location = New System.Drawing.Point(388, 268)
           Me.CloseButton.Name = "CloseButton"
           Me.CloseButton.Size = New System.Drawing.Size(76, 24)
           Me.CloseButton.TabIndex = 7
           Me.CloseButton.Text = "Cancel"
           AddHandler Me.CloseButton.Click, AddressOf Me.CloseButton_Click
           '
           'AddButton
           '
           Me.AddButton.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
           Me.AddButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
           Me.AddButton.Location = New System.Drawing.Point(10, 228)
           Me.AddButton.Name = "AddButton"
           Me.AddButton.Size = New System.Drawing.Size(84, 24)
           Me.AddButton.TabIndex = 2
           Me.AddButton.Text = "&Add"
           AddHandler Me.AddButton.Click, AddressOf Me.AddButton_Click
           '
           'PropertyLabel
           '
           Me.PropertyLabel.AutoSize = True
           Me.PropertyLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
           Me.PropertyLabel.Location = New System.Drawing.Point(208, 3)
           Me.PropertyLabel.Name = "PropertyLabel"
           Me.PropertyLabel.Size = New System.Drawing.Size(59, 13)
           Me.PropertyLabel.TabIndex = 4
           Me.PropertyLabel.Text = "&Properties:"
           '
           'ColumnLabel
           '
           Me.ColumnLabel.AutoSize = True
           Me.ColumnLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
           Me.ColumnLabel.Location = New System.Drawing.Point(10, 3)
           Me.ColumnLabel.Name = "ColumnLabel"
           Me.ColumnLabel.Size = New System.Drawing.Size(55, 13)
           Me.ColumnLabel.TabIndex = 0
           Me.ColumnLabel.Text = "&Members:"
           '
           'ColumnPropertyGrid
           '
           Me.ColumnPropertyGrid.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                       Or System.Windows.Forms.AnchorStyles.Left) _
                       Or System.Windows.Forms.AnchorStyles.Right)
           Me.ColumnPropertyGrid.CommandsVisibleIfAvailable = True
           Me.ColumnPropertyGrid.ContextMenu = Me.PropertyGridContextMenu
           Me.ColumnPropertyGrid.HelpVisible = False
           Me.ColumnPropertyGrid.LargeButtons = False
           Me.ColumnPropertyGrid.LineColor = System.Drawing.SystemColors.ScrollBar
           Me.ColumnPropertyGrid.Location = New System.Drawing.Point(208, 18)
           Me.ColumnPropertyGrid.Name = "ColumnPropertyGrid"
           Me.ColumnPropertyGrid.PropertySort = System.Windows.Forms.PropertySort.Alphabetical
           Me.ColumnPropertyGrid.Size = New System.Drawing.Size(256, 234)
           Me.ColumnPropertyGrid.TabIndex = 5
           Me.ColumnPropertyGrid.Text = "propertyGrid1"
           Me.ColumnPropertyGrid.ViewBackColor = System.Drawing.SystemColors.Window
           Me.ColumnPropertyGrid.ViewForeColor = System.Drawing.SystemColors.WindowText
           '
           'ColumnListBox
           '
           Me.ColumnListBox.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                       Or System.Windows.Forms.AnchorStyles.Left)
           Me.ColumnListBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
           Me.ColumnListBox.IntegralHeight = False
           Me.ColumnListBox.Location = New System.Drawing.Point(10, 18)
           Me.ColumnListBox.Name = "ColumnListBox"
           Me.ColumnListBox.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
           Me.ColumnListBox.Size = New System.Drawing.Size(184, 206)
           Me.ColumnListBox.TabIndex = 1
           AddHandler Me.ColumnListBox.SelectedValueChanged, AddressOf Me.ColumnListBox_SelectedValueChanged
           AddHandler Me.ColumnListBox.SelectedIndexChanged, AddressOf Me.ColumnListBox_SelectedIndexChanged
           '
           'ColumnEditorDialog
           '
           Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
           Me.ClientSize = New System.Drawing.Size(471, 301)
           Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.RemoveButton, Me.PropertyLabel, Me.ColumnPropertyGrid, Me.AddButton, Me.ColumnListBox, Me.ColumnLabel, Me.OkButton, Me.CloseButton})
           Me.MaximizeBox = False
           Me.MinimizeBox = False
           Me.MinimumSize = New System.Drawing.Size(479, 328)
           Me.Name = "ColumnEditorDialog"
           Me.ShowInTaskbar = False
           Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
           Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
           Me.Text = "Columns Collection Editor"
           AddHandler Me.Closing, AddressOf Me.ColumnEditorDialog_Closing
           AddHandler Me.Paint, AddressOf Me.ColumnEditorDialog_Paint
           '
           Me.ResumeLayout(False)

       End Sub

#End Region

End Class
