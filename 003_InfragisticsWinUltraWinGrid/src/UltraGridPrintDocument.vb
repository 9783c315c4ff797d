#Region "Using directives"

Imports Infragistics.Win.Printing
Imports System.Security
Imports System.Security.Permissions

Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports System.Runtime.Serialization
Imports Infragistics.Win
Imports System.Drawing.Design

#End Region ' Using directives



''' <summary>
''' UltraGridPrintDocument allows you to send the contents of an UltraGrid to the
''' printer.
''' </summary>
<LicenseProvider(GetType(Infragistics.Shared.UltraLicenseProvider))>
<UltraLicense("UltraGridPrintDocument")>
<Designer(GetType(Infragistics.Shared.UltraComponentDesigner))>
<ToolboxBitmap(GetType(UltraGridPrintDocument))>
<DefaultProperty("Grid")>
Public Class UltraGridPrintDocument
	Inherits Infragistics.Win.Printing.UltraPrintDocument
	Implements IUltraLicensedComponent

#Region "Private Vars"

	''' <summary>
	''' These defaults are shared by the DefaultValue attributes, GetObjectData and Reset.
	''' Changing one here changes which values get serialized.
	''' </summary>
	Private Const RowPropertyCategoriesDefault As RowPropertyCategories = RowPropertyCategories.All
	Private Const FitWidthToPagesDefault As Integer = 0
	Private printedGrid As UltraGrid
	Private license As Infragistics.Shared.UltraLicense = Nothing
	''' <summary>
	''' Initial values equal the defaults, so a fresh instance writes none of these properties
	''' in GetObjectData.
	''' </summary>
	Private retainRowPropertyCategories As RowPropertyCategories = RowPropertyCategories.All
	Private fitWidthToPagesValue As Integer = 0
	Private columnClipModeValue As ColumnClipMode = Infragistics.Win.UltraWinGrid.ColumnClipMode.Default

#End Region ' Private Vars 

	''' <summary>
	''' UltraGridPrintDocument constructor.
	''' </summary>
	Public Sub New()
		Me.New(Nothing)
	End Sub

	''' <summary>
	''' UltraGridPrintDocument constructor.
	''' </summary>
	''' <param name="container">Container</param>
	Public Sub New(container As IContainer)
		MyBase.New(container)
		Try
			' A missing license file is swallowed, leaving license as Nothing. Any other
			' validation failure propagates out of the constructor.
			license = TryCast(System.ComponentModel.LicenseManager.Validate(GetType(UltraGridPrintDocument), Me), Infragistics.Shared.UltraLicense)

		Catch ex As System.IO.FileNotFoundException
			' ignore this one.
		End Try
	End Sub

#Region "Public Properties"

	''' <summary>
	''' Gets or sets the <see cref="UltraGrid"/> to be printed.
	''' </summary>
	<LocalizedCategory("LC_Behavior")>
	<LocalizedDescription("LD_UltraGridPrintDocument_P_Grid")>
	<DefaultValue(CType(Nothing, String))>
	Public Property Grid As UltraGrid
		Get
			Return Me.printedGrid
		End Get

		Friend Set(value As UltraGrid)
			' Assigning the same grid again raises no property-change notification.
			If value Is Me.printedGrid Then
				Return
			End If

			If Me.printedGrid IsNot Nothing Then
				RemoveHandler Me.printedGrid.Disposed, AddressOf Me.OnGridDisposed
			End If
			Me.printedGrid = value
			If Me.printedGrid IsNot Nothing Then
				AddHandler Me.printedGrid.Disposed, AddressOf Me.OnGridDisposed
			End If

			Me.NotifyPropChange(PropertyIds.Grid)
		End Set
	End Property

	''' <summary>
	''' Gets or sets which row properties are to be printed.
	''' </summary>
	''' <remarks>
	''' <p class="body">This property is of an enumerated type and can accept a bitwise 
	''' combination (the Or operator in Visual Basic .NET, the | operator in C#) of one or 
	''' more flag values specifying which row properties will be printed.</p>
	''' </remarks>
	<LocalizedCategory("LC_Behavior")>
	<LocalizedDescription("LD_UltraGridPrintDocument_P_RowProperties")>
	<DefaultValue(RowPropertyCategoriesDefault)>
	<Editor(GetType(FlagsEnumUITypeEditor), GetType(UITypeEditor))>
	Public Property RowProperties As RowPropertyCategories
		Get
			Return Me.retainRowPropertyCategories
		End Get

		Set(value As RowPropertyCategories)
			If value = Me.retainRowPropertyCategories Then
				Return
			End If

			Me.retainRowPropertyCategories = value

			Me.NotifyPropChange(PropertyIds.RowProperties)
		End Set
	End Property

	''' <summary>
	''' Gets or sets how to handle the clipping of columns that are split across pages
	''' </summary>
	<LocalizedCategory("LC_Behavior")>
	<DefaultValue(Infragistics.Win.UltraWinGrid.ColumnClipMode.Default)>
	<LocalizedDescription("LD_UltraGridPrintDocument_P_ColumnClipMode")>
	Public Property ColumnClipMode As ColumnClipMode
		Get
			Return Me.columnClipModeValue
		End Get

		Set(value As ColumnClipMode)
			If value = Me.columnClipModeValue Then
				Return
			End If

			' validate enums
			'
			Me.VerifyEnumPropertyIsValid(GetType(ColumnClipMode), CInt(value))

			' The value is stored only after VerifyEnumPropertyIsValid passes. An undefined
			' value throws InvalidEnumArgumentException and the old mode is kept.
			Me.columnClipModeValue = value

			Me.NotifyPropChange(PropertyIds.ColumnClipMode)
		End Set
	End Property

	''' <summary>
	''' Gets or sets whether or not to print all columns on the same page.
	''' </summary>
	''' <remarks>
	''' <p class="body">If the number of columns (and their respective widths) would cause the grid 
	''' to span more than one horizontal sheet of paper, settinig the FitWidthToPages property to 1 
	''' will cause the grid's printing logic to attempt to shrink columns and text so that they will 
	''' fit on one page.<p/>
	''' <p class="body">If the absolute minimum widths of the columns and their contents would cause 
	''' the grid to still span more than one horizontal sheet of paper, then the leftmost column is 
	''' cut in half and the contents of the cut column are put in the first row heading cell of the next 
	''' page.</p>
	''' <p class="body">You can adjust this amount in multiples of whole pages by setting the FitWidthToPages 
	''' property to the number of pages you want to fit all columns on.  Additional rows are added, if required, 
	''' to accomodate row heights.  If the contents and row heading columns on one of the row heading rows 
	''' for a group of multiple heading rows can not fit on a single row, they are wrapped.  Settiing the 
	''' FitWidthToPages property to 0 will allow columns to be split across different pages if required.</p>
	''' </remarks>
	<LocalizedCategory("LC_Behavior")>
	<LocalizedDescription("LD_UltraGridPrintDocument_P_FitWidthToPages")>
	<DefaultValue(FitWidthToPagesDefault)>
	Public Property FitWidthToPages As Integer
		Get
			Return Me.fitWidthToPagesValue
		End Get

		Set(value As Integer)
			If value = Me.fitWidthToPagesValue Then
				Return
			End If

			' 0 lets columns split across pages, and 1 or more fits all columns into that many
			' page widths. For example, 2 spreads every column over two sheets side by side. A
			' negative value throws and the old value is kept.
			If value < 0 Then
				Throw New ArgumentOutOfRangeException("value", value, SR.GetString("LER_ValueTooLow", "FitWidthToPages", 0))
			End If

			Me.fitWidthToPagesValue = value

			Me.NotifyPropChange(PropertyIds.FitWidthToPages)
		End Set
	End Property

	''' <summary>
	''' Returns the area in which printing can begin
	''' </summary>
	Friend Function CalculateAvailablePageSize(pageSize As System.Drawing.Size) As System.Drawing.Size
		' Exposes the protected base calculation of the page body area to friend code.
		Return MyBase.CalculatePageBodyArea(pageSize)
	End Function

#End Region ' Public Properties

#Region "Private Methods"

	''' <summary>
	''' Clears the reference through the Grid property when the grid is disposed.
	''' </summary>
	Private Sub OnGridDisposed(sender As Object, e As EventArgs)
		Me.Grid = Nothing
	End Sub

	Private Sub VerifyEnumPropertyIsValid(enumType As System.Type, value As Integer)
		' Enum.IsDefined accepts only exact declared values, so combined flag values would be
		' rejected. Use this only for non-flags enums such as ColumnClipMode.
		If Not [Enum].IsDefined(enumType, value) Then
			Throw New System.ComponentModel.InvalidEnumArgumentException("value", value, enumType)
		End If
	End Sub

#End Region ' Private Methods

#Region "Base Class Overrides"

	''' <summary>
	''' Deserializes a component property
	''' </summary>
	''' <param name="entry">Contains the component property to be deserialized</param>
	Protected Overrides Sub DeserializeProperty(entry As System.Runtime.Serialization.SerializationEntry)
		Select Case entry.Name
			Case "FitWidthToPages"
				' Deserialization writes the backing fields directly. It raises no change
				' notifications and skips both the FitWidthToPages range check and enum
				' validation.
				Me.fitWidthToPagesValue = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me.fitWidthToPagesValue), Integer)
			Case "ColumnClipMode"
				Me.columnClipModeValue = DirectCast(Utils.DeserializeProperty(entry, GetType(ColumnClipMode), Me.columnClipModeValue), ColumnClipMode)
			Case "RowProperties"
				Me.retainRowPropertyCategories = DirectCast(Utils.DeserializeProperty(entry, GetType(RowPropertyCategories), Me.retainRowPropertyCategories), RowPropertyCategories)
			Case Else
				' Names not handled here belong to the base document.
				MyBase.DeserializeProperty(entry)
		End Select
	End Sub

	''' <summary>
	''' Override clean up resources so as to dispose of the license.
	''' </summary>
	''' <param name="disposing">Determines whether or not the dispose was invoked by the user.</param>
	Protected Overrides Sub Dispose(disposing As Boolean)
		' The license is released only on an explicit Dispose, not on the finalizer path.
		If disposing Then
			If Me.license IsNot Nothing Then
				Me.license.Dispose()
				Me.license = Nothing
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	''' <summary>
	''' Serializes a component's state and places it into the ObjectStreamer.Dictionary 
	''' of the specified ObjectStreamer.
	''' </summary>
	''' <param name="streamer">The streamer containing the Dictionary to serialize into.</param>
	Protected Overrides Sub GetObjectData(streamer As ObjectStreamer)
		' Base state is written first, then only non-default values. The keys must match the
		' names read in DeserializeProperty; an absent key leaves the value set by Reset.
		MyBase.GetObjectData(streamer)

		Dim propertyDictionary As IDictionary = streamer.Dictionary

		If Me.fitWidthToPagesValue <> FitWidthToPagesDefault Then
			propertyDictionary.Add("FitWidthToPages", Me.fitWidthToPagesValue)
		End If

		If Me.columnClipModeValue <> Infragistics.Win.UltraWinGrid.ColumnClipMode.Default Then
			propertyDictionary.Add("ColumnClipMode", Me.columnClipModeValue)
		End If

		If Me.retainRowPropertyCategories <> RowPropertyCategoriesDefault Then
			propertyDictionary.Add("RowProperties", Me.retainRowPropertyCategories)
		End If
	End Sub

	''' <summary>
	''' Called when printing is about to begin.
	''' </summary>
	''' <param name="e">A <see cref="PrintEventArgs"/> object.</param>
	''' <remarks>
	''' <p class="body">If you set <paramref name="e"/>.Cancel to true, the print job is cancelled.</p>
	''' </remarks>
	Protected Overrides Sub OnBeginPrint(e As PrintEventArgs)
		MyBase.OnBeginPrint(e)

		' The base handler may already have cancelled; in that case no grid work is started
		' and OnPrintEnded is not raised here.
		If e.Cancel Then
			Return
		End If

		' If the grid doesn't exist or has no rows then set the cancel flag
		If Me.printedGrid Is Nothing OrElse
			Me.printedGrid.Rows.Count = 0 Then
			' With no grid or no rows there is nothing to lay out, so the job is cancelled.
			e.Cancel = True
			Return
		End If

		' The job is cancelled if the grid rejects this document or provides no PrintManager.
		If Not Me.printedGrid.PrintDocumentHelper(Me) Then
			e.Cancel = True
		Else
			Dim manager As PrintManager = Me.printedGrid.PrintManager
			If manager Is Nothing Then
				e.Cancel = True
			Else
				manager.BeginPrint(Me, e)
			End If
		End If

		' if the cancel flag has been set to true then
		' raise the OnPrintEnded
		'
		If e.Cancel Then
			' A job cancelled here still gets OnPrintEnded, so the grid's print helper is
			' disposed.
			Me.OnPrintEnded()
		End If
	End Sub

	''' <summary>
	''' Called after a page has been printed.
	''' </summary>
	''' <param name="e">A <see cref="PagePrintedEventArgs"/> object.</param>
	''' <remarks>
	''' <p class="body">If more pages are to be printed, set the <see cref="PagePrintedEventArgs.HasMorePages"/> property of <paramref name="e"/> to true.</p>
	''' </remarks>
	Protected Overrides Sub OnPagePrinted(e As PagePrintedEventArgs)
		MyBase.OnPagePrinted(e)

		If Not e.HasMorePages AndAlso Me.printedGrid IsNot Nothing Then
			' A True from the base is kept; otherwise the grid's print manager decides whether
			' another page follows.
			e.HasMorePages = printedGrid.PrintManager.HasMorePages
		End If

	End Sub

	''' <summary>
	''' Called when printing is finished.
	''' </summary>
	Protected Overrides Sub OnPrintEnded()
		' The base end handling runs before the grid's print helper is disposed.
		MyBase.OnPrintEnded()
		If Me.printedGrid IsNot Nothing Then
			' Dispose any objects created for printing
			Me.printedGrid.DisposePrintHelper()
		End If
	End Sub

	''' <summary>
	''' Reset component to default values.
	''' </summary>
	''' <param name="deserializing">Flag to determine whether function was called by a serializer</param>
	Public Overrides Sub Reset(deserializing As Boolean)
		MyBase.Reset(deserializing)

		' The rowCollection objects needs the grid to refer to if we are
		' going to serialize it. If we are deserializing we still need to hang on to 
		' the reference for the rowcollection object
		' 
		If Not deserializing Then
			If Me.printedGrid IsNot Nothing Then
				Me.printedGrid = Nothing
			End If
		End If

		' The print settings return to their defaults whether or not the grid reference was
		' kept.
		Me.columnClipModeValue = Infragistics.Win.UltraWinGrid.ColumnClipMode.Default
		Me.fitWidthToPagesValue = FitWidthToPagesDefault
		Me.retainRowPropertyCategories = RowPropertyCategoriesDefault
	End Sub

	''' <summary>
	''' Retrieves whether or not table items will resize to fit a page
	''' </summary>
	Protected Overrides ReadOnly Property SupportsVariableSectionSize As Boolean
		Get
			Return False
		End Get
	End Property

#End Region ' Base Class Overrides

#Region "IUltraLicensedComponent"

	Private ReadOnly Property IUltraLicensedComponent_License As Infragistics.Shared.UltraLicense Implements IUltraLicensedComponent.License
		Get
			' This is Nothing when validation was skipped because of a missing license file,
			' or after Dispose.
			Return Me.license
		End Get
	End Property
#End Region ' IUltraLicensedComponent
End Class
