using System;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Collections;

using Dalriza.Common;
using Dalriza.Model;
using Dalriza.SDB;
using Dalriza.WinForm;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using MainForm = Dalriza.SDB.MainForm;

/// <summary>
/// Find and replace dialog for the diagram model.
/// </summary>
public partial class SearchReplaceForm : System.Windows.Forms.Form
{
	private const int HISTORY_DEPTH = 20;

	/// <summary>
	/// Initializes the form with the data it works on.
	/// </summary>
	/// <param name="currentForm">The current form.</param>
	/// <param name="diagramModel">The diagram model.</param>
	/// <param name="currentModel">The current model.</param>
	public void Initialize(System.Windows.Forms.Form currentForm, DiagramModel diagramModel, ModelNode currentModel)
	{
		m_pCurrentForm = currentForm;
		m_pDiagramModel = diagramModel;
		m_pCurrentModel = currentModel;
		m_fNeedToUpdateResults = false;
	}


	/// <summary>
	/// Raises the <see cref="Form.Load"/> event.
	/// </summary>
	/// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
	protected override void OnLoad(System.EventArgs e)
	{
		base.OnLoad(e);

		LoadPreferences();
	}


	protected SearchQuery BuildQuery()
	{
		string strSearch = m_pStringTextBox.Text;
		RegexOptions rxOptions = RegexOptions.Multiline;

		// Case insensitivity
		if (!cbCaseSensitive.Checked)
		{
			rxOptions |= RegexOptions.IgnoreCase;
		}

		// regular expressions
		if (!cbRegularExpressions.Checked)
		{
			strSearch = Regex.Escape(strSearch);
		}

		// Whole word match
		if (cbWholeWord.Checked)
		{
			strSearch = string.Format("{0}{1}{0}", @"\b", strSearch, @"\b");
		}

		Regex rx = new Regex(strSearch, rxOptions);
		SearchQuery oPatternMatchResult = new SearchQuery(rx);
		if (m_pSearchElementCombo.IsItemInList)
		{
			MainForm.SearchElementOptions oSearchFor = (MainForm.SearchElementOptions) m_pSearchElementCombo.Value;

			switch(oSearchFor)
			{
				case MainForm.SearchElementOptions.ActiveElementOnly:
					oPatternMatchResult.ActiveElementOnly = true;
					break;
				case MainForm.SearchElementOptions.AllDiagrams:
					oPatternMatchResult.AllDiagrams = true;
					break;
				case MainForm.SearchElementOptions.AllElements:
					oPatternMatchResult.AllElements = true;
					break;
				case MainForm.SearchElementOptions.Classifiers:
					oPatternMatchResult.Classifiers = true;
					break;
				case MainForm.SearchElementOptions.SequenceDiagrams:
					oPatternMatchResult.SequenceDiagrams = true;
					break;
			}
		}

		oPatternMatchResult.SearchDiagramNames = this.cbDiagramNames.Checked;
		oPatternMatchResult.SearchDescriptions = this.cbDescriptions.Checked;
		oPatternMatchResult.SearchComments = this.cbComments.Checked;
		oPatternMatchResult.SearchStereotypes = this.cbStereotypes.Checked;
		oPatternMatchResult.SearchTaggedValues = this.cbTaggedValues.Checked;
		oPatternMatchResult.SearchKeywords = this.cbKeywords.Checked;
		oPatternMatchResult.SearchNames = this.cbMessageLabels.Checked;

		return oPatternMatchResult;
	}

	protected void RefreshResults()
	{
		m_pPreviewTextBox.Clear();
		lvAttributes.BeginUpdate();
		m_fUpdatingSelections = true;
		try
		{
			lvAttributes.Items.Clear();

			bool fSetColumnWidths = false;
			if(m_pidDefaultColumnWidths == null)
			{
				// our column autosizing is disabled, so get the default widths
				m_pidDefaultColumnWidths = new int[lvAttributes.Columns.Count];
				m_pidMaxColumnWidths = new int[lvAttributes.Columns.Count];
				fSetColumnWidths = true;
			}

			int i = 0;
			foreach(ColumnHeader lvch in lvAttributes.Columns)
			{
				if(fSetColumnWidths)
				{
					m_pidDefaultColumnWidths[i++] = lvch.Width;
				}
				else
				{
					lvch.Width = m_pidDefaultColumnWidths[i++];
				}
			}

			if(fSetColumnWidths)
			{
				m_pidMaxColumnWidths[0] = 2*m_pidDefaultColumnWidths[0];
				m_pidMaxColumnWidths[1] = 2*m_pidDefaultColumnWidths[1];
				m_pidMaxColumnWidths[2] = 2*m_pidDefaultColumnWidths[2];
				m_pidMaxColumnWidths[3] = 4*m_pidDefaultColumnWidths[3];
				m_pidMaxColumnWidths[4] = 8*m_pidDefaultColumnWidths[4];
			}

			bool b = false;
			if(m_pMatchResult != null) 
			{
				b = m_pMatchResult.Matches.Count > 0;
				foreach(ReplaceMatch oResult in m_pMatchResult.Matches)
				{
					ListViewItem lvItem = new ListViewItem(
						new string[]{
										oResult.BeforeText,
										oResult.Group,
										oResult.ElementName,
										oResult.Source,
										oResult.Text});
					lvItem.Tag = oResult;
					lvAttributes.Items.Add(lvItem);
				}
			}

			// Autosize the column widths
			if (b)
			{
				i = 0;
				foreach(ColumnHeader lvch in lvAttributes.Columns)
				{
					lvch.Width = -1;
					lvch.Width = Math.Min(Math.Max(lvch.Width, m_pidDefaultColumnWidths[i]), m_pidMaxColumnWidths[i]);
					i++;
				}
			}
		}
		finally
		{
			lvAttributes.EndUpdate();
			m_fUpdatingSelections = false;
		}

	}

	protected void SelectItem(int index, bool fScroll)
	{
		if(lvAttributes.Items.Count > index)
		{
			lvAttributes.Items[index].Selected = true;
			lvAttributes.Items[index].Focused = true;
			if(fScroll)
			{
				lvAttributes.EnsureVisible(index);
			}
			ShowSelectedMatch();
		}
	}

	protected void ShowSelectedMatch()
	{
		if(lvAttributes.SelectedItems.Count > 0)
		{
			ReplaceMatch oPatternMatch = (ReplaceMatch)lvAttributes.SelectedItems[0].Tag;
			m_pPreviewTextBox.Text = oPatternMatch.Text;
			int i = oPatternMatch.Text.Length;
			if(oPatternMatch.StartIndex < i)
			{
				m_pPreviewTextBox.SelectionStart = oPatternMatch.StartIndex;
				m_pPreviewTextBox.SelectionLength = Math.Min(oPatternMatch.Length, i-oPatternMatch.StartIndex);
				m_pPreviewTextBox.ScrollToCaret();
			}

			if(oPatternMatch.CanReplace && !oPatternMatch.Replaced)
			{
				m_pReplaceButton.Enabled = true;
			}
			else
			{
				m_pReplaceButton.Enabled = false;
			}
		}
	}

	/// <summary>
	/// Records a replacement so that it can be undone.
	/// </summary>
	/// <param name="pPatternMatch">The replaced match.</param>
	protected void PushUndo(ReplaceMatch pPatternMatch)
	{
		// add the undo
		m_pReplaceActions.Add (pPatternMatch);
		btUndo.Enabled = (m_pReplaceActions.Count > 0);
	}


	/// <summary>
	/// Handles the undo action.
	/// </summary>
	protected void Undo()
	{
		if (m_pReplaceActions.Count > 0)
		{
			ReplaceMatch oPatternMatch =(ReplaceMatch)m_pReplaceActions[m_pReplaceActions.Count -1];
			m_pReplaceActions.RemoveAt (m_pReplaceActions.Count -1);
			// now undo
			oPatternMatch.UndoReplace();
			SelectMatchItem   (oPatternMatch);

			m_pDiagramModel.FireUpdateEvent ((ModelElement)null, ModelUpdateEventType.ContentChange, 0);
		}

		btUndo.Enabled = (m_pReplaceActions.Count > 0);
	}


	protected bool SelectMatchItem(ReplaceMatch pPatternMatch)
	{
		// enumerate the items in the list view
		foreach (ListViewItem lvItem in lvAttributes.Items)
		{
			if (lvItem.Tag == pPatternMatch)
			{
				SelectItem (lvItem.Index, true);
				return true;
			}
		}

		return false;
	}

	protected ReplaceMatch ReplaceCurrent(ReplaceMatch pCurrentMatch)
	{
		if(pCurrentMatch != null && pCurrentMatch.CanReplace && !pCurrentMatch.Replaced)
		{
			string strReplace = m_pReplaceComboEditor.Text;
			AddReplaceHistory(strReplace);

			if(!cbRegularExpressions.Checked)
			{
				strReplace = strReplace.Replace("\\$", "$");
			}
			pCurrentMatch.Replace(strReplace);
	
			PushUndo(pCurrentMatch);

			m_pDiagramModel.FireUpdateEvent ((ModelElement)null, ModelUpdateEventType.ContentChange, 0);
		}
		
		return FindNextOccurance(false);
	}

	/// <summary>
	/// Selects the next match after the selected one that is not replaced yet; with fWrap the
	/// search goes on from the top of the list.
	/// </summary>
	/// <returns>The match selected, or null when there is none.</returns>
	protected ReplaceMatch FindNextOccurance(bool fWrap)
	{
		int count = lvAttributes.Items.Count;
		int start = (lvAttributes.SelectedIndices.Count > 0) ? lvAttributes.SelectedIndices[0] + 1 : 0;
		int end = fWrap ? start + count : count;
		for (int i = start; i < end; i++)
		{
			ReplaceMatch oPatternMatch = (ReplaceMatch)lvAttributes.Items[i % count].Tag;
			if (!oPatternMatch.Replaced)
			{
				SelectItem(i % count, true);
				return oPatternMatch;
			}
		}
		return null;
	}


	protected void LoadPreferences()
	{
		Preferences oPreferenceManager = ErrorReporter.Instance.GetPreferences();

		if (oPreferenceManager.Contains("FindAndReplaceFormLocation"))
		{
			FormLayout objLayout = (FormLayout)oPreferenceManager.Get("FindAndReplaceFormLocation");
			objLayout.RestoreLayout (this); 
		}


		if (oPreferenceManager.Contains("FindAndReplaceFormSearchCombo"))
		{
			ArrayList items = (ArrayList) oPreferenceManager.Get("FindAndReplaceFormSearchCombo");
			m_pStringTextBox.Items.Clear();
			foreach (string item in items)
			{
				m_pStringTextBox.Items.Add(item);
			}
		}

		if (oPreferenceManager.Contains("FindAndReplaceFormReplaceCombo"))
		{
			ArrayList items = (ArrayList) oPreferenceManager.Get("FindAndReplaceFormReplaceCombo");
			m_pReplaceComboEditor.Items.Clear();
			foreach (string item in items)
			{
				m_pReplaceComboEditor.Items.Add(item);
			}
		}

		if (oPreferenceManager.Contains("FindAndReplaceFormSearchElement"))
		{
			MainForm.SearchElementOptions oSearchElement = (MainForm.SearchElementOptions) oPreferenceManager.Get("FindAndReplaceFormSearchElement");

			this.m_pSearchElementCombo.SelectMatchingItem (oSearchElement, 0);
		}

		if (oPreferenceManager.Contains("FindAndReplaceFormMessageLabels"))
		{
			this.cbMessageLabels.Checked =  oPreferenceManager.GetBoolean("FindAndReplaceFormMessageLabels");
		}

		if (oPreferenceManager.Contains("FindAndReplaceFormClassNames"))
		{
			this.cbComments.Checked =  oPreferenceManager.GetBoolean("FindAndReplaceFormClassNames");
		}


		if (oPreferenceManager.Contains("FindAndReplaceFormTags"))
		{
			this.cbStereotypes.Checked =  oPreferenceManager.GetBoolean("FindAndReplaceFormTags");
		}


		if (oPreferenceManager.Contains("FindAndReplaceFormActionMessages"))
		{
			this.cbDiagramNames.Checked =  oPreferenceManager.GetBoolean("FindAndReplaceFormActionMessages");
		}

		if (oPreferenceManager.Contains("FindAndReplaceFormScope"))
		{
			this.cbTaggedValues.Checked =  oPreferenceManager.GetBoolean("FindAndReplaceFormScope");
		}



		if (oPreferenceManager.Contains("FindAndReplaceFormUseRE"))
		{
			this.cbKeywords.Checked =  oPreferenceManager.GetBoolean("FindAndReplaceFormUseRE");
		}

		if (oPreferenceManager.Contains("FindAndReplaceFormCaseSense"))
		{
			this.cbDescriptions.Checked =  oPreferenceManager.GetBoolean("FindAndReplaceFormCaseSense");
		}


		if (oPreferenceManager.Contains("FindAndReplaceFormWholeWord"))
		{
			this.cbCaseSensitive.Checked =  oPreferenceManager.GetBoolean("FindAndReplaceFormWholeWord");
		}

		if (oPreferenceManager.Contains("FindAndReplaceFormRightToLeft"))
		{
			this.cbWholeWord.Checked =  oPreferenceManager.GetBoolean("FindAndReplaceFormRightToLeft");
		}

		if (oPreferenceManager.Contains("FindAndReplaceFormWrap"))
		{
			this.cbRegularExpressions.Checked =  oPreferenceManager.GetBoolean("FindAndReplaceFormWrap");
		}

	}


	protected void SavePreferences()
	{
		// save our preferences
		Preferences oPreferenceManager = ErrorReporter.Instance.GetPreferences();

		// save the size/location of our form
		FormLayout oLayout = new FormLayout(0,this, false, Location, Size);
		oPreferenceManager.Set("FindAndReplaceFormLocation" , oLayout, true);

		// save the recent find items
		int i =0;
		ArrayList arrayItems = new ArrayList(Math.Min(this.m_pStringTextBox.Items.Count, HISTORY_DEPTH));
		foreach (ValueListItem item in this.m_pStringTextBox.Items)
		{
			arrayItems.Add(item.DataValue);
			i++;
			if (i>= HISTORY_DEPTH)
			{
				break;
			}
		}

		oPreferenceManager.Set("FindAndReplaceFormSearchCombo", arrayItems, true);


		// save the recent replace items
		i=0;
		arrayItems = new ArrayList(Math.Min(this.m_pReplaceComboEditor.Items.Count, HISTORY_DEPTH));
		foreach (ValueListItem item in this.m_pReplaceComboEditor.Items)
		{
			arrayItems.Add(item.DataValue);
			i++;
			if (i>= HISTORY_DEPTH)
			{
				break;
			}
		}

		oPreferenceManager.Set("FindAndReplaceFormReplaceCombo", arrayItems, true);

		// Save the search element
		if (this.m_pSearchElementCombo.IsItemInList)
		{
			oPreferenceManager.Set("FindAndReplaceFormSearchElement", (MainForm.SearchElementOptions) this.m_pSearchElementCombo.Value, true);
		}
		else
		{
			oPreferenceManager.Set("FindAndReplaceFormSearchElement", MainForm.SearchElementOptions.AllElements, true);
		}

		// Save our check boxes
		oPreferenceManager.Set("FindAndReplaceFormMessageLabels", this.cbMessageLabels.Checked, true);
		oPreferenceManager.Set("FindAndReplaceFormClassNames", this.cbComments.Checked, true);
		oPreferenceManager.Set("FindAndReplaceFormTags", this.cbStereotypes.Checked, true);
		oPreferenceManager.Set("FindAndReplaceFormActionMessages", this.cbDiagramNames.Checked, true);
		oPreferenceManager.Set("FindAndReplaceFormScope", this.cbTaggedValues.Checked, true);
		oPreferenceManager.Set("FindAndReplaceFormUseRE", this.cbKeywords.Checked, true);
		oPreferenceManager.Set("FindAndReplaceFormCaseSense", this.cbDescriptions.Checked, true);
		oPreferenceManager.Set("FindAndReplaceFormWholeWord", this.cbCaseSensitive.Checked, true);
		oPreferenceManager.Set("FindAndReplaceFormRightToLeft", this.cbWholeWord.Checked, true);
		oPreferenceManager.Set("FindAndReplaceFormWrap", this.cbRegularExpressions.Checked, true);

	}

	protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
	{
		base.OnClosing (e);
		if (!e.Cancel)
		{
			this.SavePreferences();
		}
	}


	protected void AddFindHistory(string text)
	{
		m_pStringTextBox.RemoveMatchingItems(text);
		m_pStringTextBox.Items.Insert (0, text, text);
	}


	protected void AddReplaceHistory(string text)
	{
		m_pReplaceComboEditor.RemoveMatchingItems(text);
		m_pReplaceComboEditor.Items.Insert (0, text, text);
	}

	/// <summary>
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose( bool disposing )
	{
		if( disposing )
		{
			if(components != null)
			{
				components.Dispose();
			}
		}
		base.Dispose( disposing );
	}



	/// <summary>
	/// Gets the match selected in the results list.
	/// </summary>
	protected ReplaceMatch SelectedMatch
	{
		get
		{
			if (lvAttributes.SelectedItems.Count > 0)
			{
				return (ReplaceMatch) lvAttributes.SelectedItems[0].Tag;
			}
			else
			{
				return null;
			}
		}
	}

	#region uiEventHandlers

	/// <summary>
	/// Handles the Click event of the m_pFindButton control.
	/// </summary>
	/// <param name="sender">The source of the event.</param>
	/// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
	private void m_pFindButton_Click(object sender, System.EventArgs e)
	{
		if (!m_fNeedToUpdateResults)
		{
			if (this.m_pStringTextBox.Text.Length ==0)
			{
				return;
			}
			AddFindHistory (m_pStringTextBox.Text);
			m_fNeedToUpdateResults = true;

			SearchQuery oPatternMatchResult;
			try
			{
				oPatternMatchResult = this.BuildQuery();
			}
			catch (ArgumentException ex)
			{
				// a malformed regular expression: nothing is searched until the text is mended
				m_fNeedToUpdateResults = false;
				DrawingHelpers.ShowError(ex.Message, this.Text);
				return;
			}

			if (oPatternMatchResult.ActiveElementOnly)
			{
				this.m_pCurrentModel.Search (oPatternMatchResult);
			}
			else
			{
				this.m_pDiagramModel.Search (oPatternMatchResult);

			}

			m_pMatchResult = oPatternMatchResult;

			this.RefreshResults();

			if (this.lvAttributes.Items.Count > 0)
			{
				SelectItem (0, true);
			}
			this.lvAttributes.Focus();
		}
		else
		{
			this.FindNextOccurance (true);

		}
	}

	/// <summary>
	/// Handles the SelectedIndexChanged event of the results list.
	/// </summary>
	/// <param name="sender">The source of the event.</param>
	/// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
	private void m_pResults_SelectedIndexChanged(object sender, System.EventArgs e)
	{
		if (m_fUpdatingSelections)
		{
			return;
		}
		ShowSelectedMatch();
	}

	/// <summary>
	/// Handles the TextChanged event of the m_pStringTextBox control.
	/// </summary>
	/// <param name="sender">The source of the event.</param>
	/// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
	private void m_pStringTextBox_TextChanged(object sender, System.EventArgs e)
	{
		m_fNeedToUpdateResults = false;
		// validate our find button
		if (m_pStringTextBox.TextLength == 0)
		{
			m_pFindButton.Enabled = false;
		}
		else
		{
			m_pFindButton.Enabled = true;
		}
	}

	/// <summary>
	/// Handles the TextChanged event of the m_pReplaceComboEditor control.
	/// </summary>
	/// <param name="sender">The source of the event.</param>
	/// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
	private void m_pReplaceComboEditor_TextChanged(object sender, System.EventArgs e)
	{
		m_fNeedToUpdateResults = false;
	}

	/// <summary>
	/// Handles the Click event of the m_pReplaceButton control.
	/// </summary>
	/// <param name="sender">The source of the event.</param>
	/// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
	private void m_pReplaceButton_Click(object sender, System.EventArgs e)
	{
		ReplaceMatch pCurrentMatch = this.SelectedMatch;
		ReplaceCurrent (pCurrentMatch);
	}

	/// <summary>
	/// Handles the Click event of the btUndo control.
	/// </summary>
	/// <param name="sender">The source of the event.</param>
	/// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
	private void btUndo_Click(object sender, System.EventArgs e)
	{
		// do undo
		this.Undo();
	}

	/// <summary>
	/// Handles the Click event of the btFind control.
	/// </summary>
	/// <param name="sender">The source of the event.</param>
	/// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
	private void btFind_Click(object sender, System.EventArgs e)
	{
		ReplaceMatch pCurrentMatch = this.SelectedMatch;
		if (pCurrentMatch != null)
		{
			if (this.m_pCurrentForm != null)
			{
				if (this.m_pCurrentForm is IFindTarget)
				{
					((IFindTarget)this.m_pCurrentForm).SelectFindObject(pCurrentMatch.MatchObject, pCurrentMatch.MatchUserData);
				}
			}
		}
	}

	/// <summary>
	/// Handles the Click event of the btClose control.
	/// </summary>
	/// <param name="sender">The source of the event.</param>
	/// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
	private void btClose_Click(object sender, System.EventArgs e)
	{
		// add any replacements that could be undone to the parent model
		int undoCount = m_pDiagramModel.UndoManager.UndoStack.Count;
		foreach (ReplaceMatch r in m_pReplaceActions)
		{
			if (r.MatchObject != null && r.MatchObject is ModelElement)
			{
				((ModelElement)r.MatchObject).AddUndoReplaceAction(r);
			}
		}
		// one undo step for all of them
		m_pDiagramModel.UndoManager.Group(m_pDiagramModel.UndoManager.UndoStack.Count - undoCount, "Replace");
		this.Close();
	}


	/// <summary>
	/// Handles the Click event of the btReplaceAll control.
	/// </summary>
	/// <param name="sender">The source of the event.</param>
	/// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
	private void btReplaceAll_Click(object sender, System.EventArgs e)
	{
		ReplaceMatch pCurrentMatch = this.SelectedMatch;
		while(pCurrentMatch != null)
		{
			pCurrentMatch = ReplaceCurrent (pCurrentMatch);
		}
	}

	/// <summary>
	/// Handles the Click event of the m_pHelp control.
	/// </summary>
	/// <param name="sender">The source of the event.</param>
	/// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
	private void m_pHelp_Click(object sender, System.EventArgs e)
	{
		ErrorReporter.Instance.GetHelp ("FindAndReplaceDialog");
	}

	/// <summary>
	/// Handles the HelpRequested event of the dialog.
	/// </summary>
	/// <param name="sender">The source of the event.</param>
	/// <param name="hlpevent">An <see cref="HelpEventArgs"/> that contains the event data.</param>
	private void m_pFindAndReplaceDialog_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
	{
		hlpevent.Handled = true;
		ErrorReporter.Instance.GetHelp ("FindAndReplaceDialog");
	}
	#endregion

	#region Windows-generated-code
	private System.Windows.Forms.Label	lbLabel;
	private OptionComboEditor			m_pSearchElementCombo;
	private System.Windows.Forms.Label	m_pStringLabel;
	private OptionComboEditor			m_pStringTextBox;
	private System.Windows.Forms.Label	m_pReplaceWithCaption;
	private OptionComboEditor			m_pReplaceComboEditor;
	private System.Windows.Forms.CheckBox cbMessageLabels;
	private System.Windows.Forms.CheckBox cbComments;
	private System.Windows.Forms.GroupBox groupBox1;
	private System.Windows.Forms.CheckBox cbStereotypes;
	private System.Windows.Forms.CheckBox cbDiagramNames;
	private System.Windows.Forms.GroupBox groupBox2;
	private System.Windows.Forms.CheckBox cbCaseSensitive;
	private System.Windows.Forms.CheckBox cbWholeWord;
	private System.Windows.Forms.CheckBox cbRegularExpressions;
	private System.Windows.Forms.Label lbResultsCaption;
	private System.Windows.Forms.ListView lvAttributes;
	private System.Windows.Forms.Label m_pPreviewCaption;
	private System.Windows.Forms.TextBox m_pPreviewTextBox;
	private Infragistics.Win.Misc.UltraButton m_pFindButton;
	private Infragistics.Win.Misc.UltraButton m_pReplaceButton;
	private Infragistics.Win.Misc.UltraButton btClose;
	private Infragistics.Win.Misc.UltraButton m_pHelp;
	private Infragistics.Win.Misc.UltraButton btFind;
	private System.Windows.Forms.CheckBox cbKeywords;
	private System.Windows.Forms.CheckBox cbDescriptions;
	private System.Windows.Forms.ColumnHeader columnHeader2;
	private System.Windows.Forms.ColumnHeader columnHeader3;
	private System.Windows.Forms.ColumnHeader columnHeader4;
	private System.Windows.Forms.ColumnHeader columnHeader5;
	private System.Windows.Forms.ColumnHeader columnHeader6;
	private Infragistics.Win.Misc.UltraButton btUndo;
	private System.Windows.Forms.CheckBox cbTaggedValues;
	private System.ComponentModel.Container components = null;
	private System.Windows.Forms.Form	m_pCurrentForm;
	private ModelNode					m_pCurrentModel;
	private DiagramModel				m_pDiagramModel;
	private bool						m_fNeedToUpdateResults;
	private SearchQuery					m_pMatchResult;
	private int[]						m_pidDefaultColumnWidths;
	private int[]						m_pidMaxColumnWidths;
	private bool						m_fUpdatingSelections;
	private System.Collections.ArrayList	m_pReplaceActions = new ArrayList();
	#endregion
}
