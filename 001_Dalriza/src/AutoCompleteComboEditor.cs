using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Dalriza.Common;


	/// <summary>
	/// A combo box class capable of creating a fully-featured autocomplete list
	/// while also retaining all the existing functionality built into the existing
	/// combo box class.
	/// </summary>
	public class AutoCompleteComboEditor : TypeAheadComboEditor
	{
		private AutoCompleteList autoList;
		private bool m_hasAutoListValues = false;
		private AutoCompleteMatching matchStyle = AutoCompleteMatching.Contains;
		private int textSelectionStart = 0;
		private int textSelectionLength = 0;


		/// <summary>
		/// Initializes a new instance of the <see cref="AutoCompleteComboEditor"/> class.
		/// </summary>
		public AutoCompleteComboEditor() : base()
		{
			// Turns off the base editor's own autocomplete; this control runs its own suggestion
			// list. The later keyup and refresh checks read this property, so the custom list only
			// refreshes from value changes unless it is switched back on.
			this.AutoComplete = false;
		}



		#region OnKeyDown

		/// <summary>
		/// While true, RefreshAutoCompleteList does nothing, so text set from list navigation or
		/// base key handling doesn't filter the list again.
		/// </summary>
		private bool isDropDownApproved = false;
		/// <summary>
		/// Default number of rows the suggestion list shows.
		/// </summary>
		private int drawAutoListItemTotal = 6;
		/// <summary>
		/// Handles the base KeyDown event
		/// </summary>
		/// <param name="e">Event arguments</param>
		protected override void OnKeyDown( KeyEventArgs e )
		{
			// PreKeyDown subscribers and ProcessPreKeyDown run first, and may mark the key handled
			// before the arrow and Escape handling below.
			OnPreKeyDown( e );

			// Handle keys which may be added to the list pre-keydown
			bool hasModifiers = ( e.Modifiers != Keys.None );

			if ( !e.Handled )
			{
				// Allow the down arrow to select the drop-down if it hasn't been
				// selected already.
				if ( !hasModifiers && e.KeyCode == Keys.Down )
				{
					// Arrows move through the suggestions only while the list is open; otherwise
					// they reach the base control and change the selection.
					if ( this.m_hasAutoListValues )
					{
						e.Handled = true;
						this.isDropDownApproved = true;
						try
						{
							this.autoList.SelectNext();
							this.SetAutoCompleteText();
						}
						finally
						{
							this.isDropDownApproved = false;
						}
					}
				}
					// Allow the up arrow to select the drop-down if it hasn't been
				// selected already.
				else if ( !hasModifiers && e.KeyCode == Keys.Up )
				{
					if ( this.m_hasAutoListValues )
					{
						e.Handled = true;
						this.isDropDownApproved = true;
						try
						{
							this.autoList.SelectPrevious();
							this.SetAutoCompleteText();
						}
						finally
						{
							this.isDropDownApproved = false;
						}
					}
				}
				// Capture any of the allowed KeyDown events and allow our drop down
				// to close appropriately
				else if ( e.KeyCode == Keys.Escape && this.m_hasAutoListValues )
				{
					e.Handled = true;
					this.CloseAutoListDropDown();
				}
			}

			// Saved before the base handles the key, so OnKeyUp can tell whether the key changed
			// the caret or the selection.
			if ( this.IsInEditMode )
			{
				this.textSelectionLength	= this.SelectionLength;
				this.textSelectionStart		= this.SelectionStart;
			}

			// Hit ctrl+alt+enter to insert the space replacer at the caret.
			if ( !e.Handled && e.KeyCode == Keys.Enter && e.Alt && e.Control )
			{
				string originalText	= this.Text;
				int selectionStart	= this.SelectionStart;
				int selectionLength	= this.SelectionLength;

				string prefix = originalText.Substring( 0, selectionStart );
				string suffix = originalText.Substring( selectionStart + selectionLength, originalText.Length - ( selectionStart + selectionLength ) );

				string combinedString = prefix + ApplicationHost.spaceReplacer + suffix;
				this.Text = combinedString;

				// Place the caret after the inserted text.
				this.SelectionStart		= prefix.Length + ApplicationHost.spaceReplacer.Length;
				this.SelectionLength	= 0;

				e.Handled = true;
			}

			// The base key handling may change the text; refreshing is held off until it returns.
			this.isDropDownApproved= true;

			try
			{
				base.OnKeyDown( e );
			}
			finally
			{
				this.isDropDownApproved = false;
			}
		}



		/// <summary>
		/// Handles the KeyPress event
		/// </summary>
		/// <param name="e">Event arguments</param>
		protected override void OnKeyPress( KeyPressEventArgs e )
		{
			base.OnKeyPress( e );
		}



		/// <summary>
		/// Determines whether the specified key is a regular input key or a special key that requires preprocessing.
		/// </summary>
		/// <param name="keyData">One of the Keys values.</param>
		/// <returns>true if the specified key is a regular input key; otherwise, false.</returns>
		protected override bool IsInputKey( Keys keyData )
		{
			int retValue = (int)keyData;
			// Only the key code part is compared, so Enter counts with any modifiers.
			if( ( retValue & (int)Keys.KeyCode) == (int)Keys.Enter )
			{
				//
				// Always handle the enter key when the autolist is open
				//
				if ( this.AutoListDroppedDown && this.autoList != null && this.autoList.SelectedIndex >= 0 )
					return true;
				else if ( !this.AutoListDroppedDown && ((int) keyData & (int)Keys.Alt) == (int)Keys.Alt && ((int) keyData & (int)Keys.Control) == (int)Keys.Control )
					return true;
			}

			return base.IsInputKey (keyData);
		}



		/// <summary>
		/// Raised when a key is pressed, before the control processes it.
		/// </summary>
		public event KeyEventHandler PreKeyDown;



		/// <summary>
		/// Handles keystrokes which may be enqueued into the drop-down box.
		/// </summary>
		/// <param name="e"></param>
		protected virtual void OnPreKeyDown( KeyEventArgs e )
		{
			if ( this.PreKeyDown != null )
				this.PreKeyDown( this, e );

			this.ProcessPreKeyDown( e );
		}



		/// <summary>
		/// Handles keystrokes which may be enqueued into the drop-down box.
		/// </summary>
		/// <param name="e"></param>
		protected virtual void ProcessPreKeyDown( KeyEventArgs e )
		{
			// Close the autocompletion window if the enter key is pressed
			if ( !e.Handled && e.KeyCode == Keys.Enter && AutoListDroppedDown && this.autoList != null && this.autoList.SelectedIndex >= 0 )
			{
				e.Handled = true;
				this.CloseAutoListDropDown();
			}
		}
		#endregion//OnKeyDown

		#region AutoListMembers

		/// <summary>
		/// Gets an indication of whether the AutoList is dropped down
		/// </summary>
		public virtual bool AutoListDroppedDown
		{
			// Having values means the suggestion list is open; both are the same flag.
			get	{ return this.m_hasAutoListValues; }
		}


		/// <summary>
		/// Gets or sets the MatchStyle property - how we handle string filtering on our
		/// autocompletion.
		/// </summary>
		public virtual AutoCompleteMatching MatchStyle
		{
			get { return this.matchStyle; }
			set { this.matchStyle = value; }
		}


		/// <summary>
		/// Gets or sets the total number of items visible in the drop-down selection.
		/// </summary>
		public int DropDownAutoListItemDisplayCount
		{
			get { return this.drawAutoListItemTotal; }
			set { this.drawAutoListItemTotal = value; }
		}
		#endregion // AutoListMembers



		/// <summary>
		/// Releases the unmanaged resources used by the AutoCompleteComboEditor and optionally releases the managed resources.
		/// </summary>
		/// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if ( this.autoList != null )
				{
					this.CloseAutoListDropDown();

					this.autoList.Dispose();
					this.autoList = null;
				}
			}
			base.Dispose( disposing );
		}

		#region Autocomplete



		/// <summary>
		/// A helper method designed to add a value to the drop-down list.
		/// </summary>
		/// <param name="valueToAdd"></param>
		public new void ApplyText( string valueToAdd )
		{
			// Adds the string as a new item unless an item already has it as DataValue. Unlike the
			// base ApplyText, it doesn't set the text, and it only applies through a reference of
			// this type.
			foreach ( ValueListItem currentItem in this.Items )
			{
				if ( currentItem.DataValue != null && currentItem.DataValue.Equals( valueToAdd ) ) 
					return;
			}

			this.Items.Add( valueToAdd );
		}



		/// <summary>
		/// A helper method to set the autocomplete text when hovering over the drop-down.
		/// </summary>
		protected virtual void SetAutoCompleteText()
		{
			if ( this.autoList != null )
			{
				this.Text = this.autoList.GetDisplayText();
				this.SelectionStart		= this.TextLength;
				this.SelectionLength	= 0;
			}
		}





        /// <summary>
        /// Raises the OnKeyUp event conditional on whether AutoComplete is true
        /// </summary>		
        /// <param name="e">Event arguments</param>
		protected override void OnKeyUp( KeyEventArgs e )
		{
			base.OnKeyUp( e );

            // if we are in edit mode and autocomplete is enabled, auto-filter the
            // AutoCompleteList on key up.
			if ( this.AutoComplete && this.IsInEditMode && e.KeyCode != Keys.Left && e.KeyCode != Keys.Right )
			{
				// Keyup only refreshes when the caret or selection really moved during this key,
				// so modifier-only keys don't filter again.
				if ( this.SelectionLength != this.textSelectionLength || this.SelectionStart != this.textSelectionStart )
				{
					if ( !this.EditorWithCombo.IsDroppedDown )
						this.RefreshAutoCompleteList( true );
				}
			} 
		}



		/// <summary>
		/// Handles the value change when typing in
		/// </summary>
		/// <param name="e">Event arguments</param>
		protected override void FireValueChanged( EventArgs e )
		{
			base.FireValueChanged (e);

			// Changes made while the normal drop-down is open don't touch the suggestion list.
			if (!this.EditorWithCombo.IsDroppedDown)
				this.RefreshAutoCompleteList( false );
		}



		/// <summary>
		/// Handles the Leave event to hide the drop-down
		/// </summary>
		/// <param name="e">Event arguments</param>
		protected override void OnLeave( EventArgs e )
		{
			base.OnLeave( e );
			this.CloseAutoListDropDown();
		}



		/// <summary>
		/// Handles the BeforeDropDown event to hide the drop-down
		/// </summary>
		/// <param name="sender">The sender of the event</param>
		/// <param name="e">Event arguments</param>
		protected override void OnBeforeDropDown( object sender, CancelEventArgs e )
		{
			base.OnBeforeDropDown (sender, e);

			// The normal list and the suggestion list are never shown together.
			if ( !e.Cancel )
				this.CloseAutoListDropDown();
		}



		/// <summary>
		/// Drops down the drop-down window if it's not already visible
		/// </summary>
		protected virtual void DropDownAutoList()
		{
			this.CreateAutoCompleteList();

			if ( !this.m_hasAutoListValues )
			{
				// Another drop-down owned by this control is closed first, since the manager
				// handles one per owner.
				if ( DropDownManager.IsDroppedDown( this ) )
					DropDownManager.CloseDropDown( this );

				Rectangle screenRect = new Rectangle( 0, 0, this.Width, this.Height );
				screenRect = this.RectangleToScreen( screenRect );

				Size desiredSize			= new Size( this.Width, this.autoList.GetDesiredHeight() );
				Point exclusionPosition		= DropDownPositioner.GetExclusionPosition( screenRect );
     

				DropDownManager.DropDown(
					this,
					this.autoList,
					this.EditorWithCombo.TextBox,
					new EventHandler( this.AutoCompleteListDropDownClosedHandler),
					screenRect,
					desiredSize,
					exclusionPosition,
					false );

				// Set after DropDown so a close raised while opening isn't undone; Focus keeps
				// typing in the text box.
				this.m_hasAutoListValues = true;
				this.Focus();
			}
			else
			{
				Rectangle dropDownScreenRectangle = DropDownManager.GetDropDownScreenRect( this );
				int desiredHeight = this.autoList.GetDesiredHeight();

				// Only adjust the drop down if its changed
				if ( desiredHeight != dropDownScreenRectangle.Height )
				{
					Rectangle exclusionScreenRectangle = DropDownManager.GetExclusionScreenRect( this );
					
					dropDownScreenRectangle.Height = desiredHeight;
					Point exclusionPosition = DropDownPositioner.GetExclusionPosition( exclusionScreenRectangle );
					
					dropDownScreenRectangle.Location = exclusionPosition;

					DropDownManager.ResetDropDownPositionAndSize( this, dropDownScreenRectangle, Rectangle.Empty );
				}

			}
		}



		/// <summary>
		/// Closes the drop down autocompletion window
		/// </summary>
		protected virtual void CloseAutoListDropDown()
		{
			if ( this.autoList != null && this.m_hasAutoListValues )
			{
				DropDownManager.CloseDropDown( this );
				this.m_hasAutoListValues = false;
				this.autoList.Reset();
			}
		}



		/// <summary>
		/// Refreshes the list that is being autocompleted
		/// </summary>
		/// <param name="kickLocked">If true, the method is being invoked as a result of KeyUp</param>
		protected virtual void RefreshAutoCompleteList( bool kickLocked )
		{	
			if ( this.isDropDownApproved )
				return;

			// With AutoComplete on, only keyup refreshes, not value changes, so one keystroke
			// doesn't filter twice.
			if ( this.AutoComplete && !kickLocked )
				return;
			
			this.CreateAutoCompleteList();

			string currentText = this.Text; 

			// We want to select the text and show what would be there, but not
			// magically drop-down the list again.

			if ( this.AutoComplete && this.IsInEditMode && this.SelectionLength > 0 )
				currentText = this.Text.Substring( 0, Math.Min( this.SelectionStart, this.Text.Length - 1 ) );

			// Configure our filtering match style.
			this.autoList.UpdateMatchStyle( this.MatchStyle );

			this.autoList.SetFilter( currentText );
			
			if ( this.autoList.HasMatches )
			{
				// The list opens again only if it's already open, or if the mouse hasn't touched
				// it and focus is in this control.
				if ( this.m_hasAutoListValues || ( !this.autoList.HasMouseActivity && this.ContainsFocus ) )
					this.DropDownAutoList();
			}
			else
				this.CloseAutoListDropDown();
		}
	

		
		/// <summary>
		/// Creates and populates the list of autocompletable items
		/// </summary>
		protected virtual void CreateAutoCompleteList()
		{
			// If it's not created, create it
			if ( this.autoList == null )
			{
				this.autoList = new AutoCompleteList();
				this.autoList.SetHasMouseActivity( false );
				this.autoList.Click += new EventHandler(this.OnAutoListControlSelected);
			}

			// set how many items will we show in the drop down
			this.autoList.SetDrawItemTotal( this.DropDownAutoListItemDisplayCount );

			// If we're not dropped down, repopulate the list, otherwise we can continue to
			// leverage the cached values.
			if ( !this.m_hasAutoListValues )
			{
				// Bleed over all the values currently present in this list
				this.autoList.ClearStrings();

				foreach ( ValueListItem item in this.Items )
					this.autoList.AddString( item.DisplayText );
			}
		}



		/// <summary>
		/// Window gets closed even without making a selection 
		/// </summary>
		/// <param name="sender">
		/// Source of the event
		/// </param>
		/// <param name="e">
		/// The event arguments.
		/// </param>
		protected virtual void AutoCompleteListDropDownClosedHandler( object sender, EventArgs e )
		{
            //called after we close the dropdown
			this.m_hasAutoListValues = false;

			// Reset the list back to normal
			if ( this.autoList != null )
				this.autoList.Reset();
		}



		/// <summary>
		/// Takes over the text of the item clicked in the autocompletion window and closes it.
		/// </summary>
		/// <param name="sender">Source of the event</param>
		/// <param name="e">The event arguments.</param>
		private void OnAutoListControlSelected( object sender, EventArgs e )
		{
			if ( this.autoList != null )
			{
				// Setting Text raises a value change, and the approval flag keeps that from
				// reopening the list just being closed.
				this.isDropDownApproved = true;
				try
				{
					this.Text = this.autoList.GetDisplayText();
					this.SelectionStart		= this.TextLength;
					this.SelectionLength	= 0;
					this.CloseAutoListDropDown();
				}
				finally
				{
					this.isDropDownApproved = false;
				}
			}
		}

		#endregion//Autocomplete
	}
