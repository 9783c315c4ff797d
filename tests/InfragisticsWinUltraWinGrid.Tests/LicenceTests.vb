Public Class LicenceTests

	''' <summary>
	''' The grid and the combo ask the licence provider, as the drop-down does: it refuses, and
	''' their constructors' own handling of the missing licence lets them be made all the same.
	''' </summary>
	<Fact>
	Public Sub TheGridAndComboAskTheLicenceProviderWhichRefuses()
		For Each controlType As Type In New Type() {GetType(UltraGrid), GetType(UltraCombo)}
			Assert.Throws(Of IO.FileNotFoundException)(Sub() ComponentModel.LicenseManager.Validate(controlType))
		Next

		Using grid As New UltraGrid(), combo As New UltraCombo()
			Assert.NotNull(grid.DisplayLayout)
		End Using
	End Sub

End Class
