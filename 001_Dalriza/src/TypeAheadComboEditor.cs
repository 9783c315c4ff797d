using System;
using System.Windows.Forms;
using Dalriza.Common;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinGrid;


	/// <summary>
	/// A variation on the standard ComboEditor control from Infragistics.
	/// </summary>
	public class TypeAheadComboEditor : UltraComboEditor
	{
		/// <summary>
		/// Restarted on every searchable keystroke in DropDownList mode; when it fires, the
		/// accumulated type-ahead prefix is discarded.
		/// </summary>
		private Timer dataTimer;
		/// <summary>
		/// True only while SelectItemAt runs, so FireSelectionChanged can suppress the event for
		/// programmatic selection.
		/// </summary>
		private bool m_inSelectedIndex = false;
		private bool searchForTypedValues = true;
		private bool closeOnEscape = true;
		/// <summary>
		/// Lower-cased prefix built from recent keystrokes; it only grows when the extended prefix
		/// still matches an item.
		/// </summary>
		private string typedDataString = string.Empty;
		private bool wordNavigation = false;

		/// <summary>
		/// Initializes a new instance of the <see cref="TypeAheadComboEditor"/> class.
		/// </summary>
		public TypeAheadComboEditor() : base()
		{
			// Set up a timer to watch for quick keystrokes.  This is used
			// to provide type-ahead searching in the list.
			this.dataTimer = new Timer();
			// Half a second without a searchable key ends the current type-ahead word, so the next
			// key starts a fresh search.
			this.dataTimer.Interval = 500;
			this.dataTimer.Tick += new EventHandler( this.OnTimerTick );
		}


        /// <summary>
        /// Gets or sets the text of the control, selecting a value in the list
        /// if one is present that matches the display text.
        /// </summary>
        /// <value>A string value representing the text associated with this control.</value>
        /// <remarks>
        /// <para class="body">
        /// This property will return the value displayed in the text portion of a combo box.
        /// When set, the combo box's text will be set to this value, and if there is an item
        /// in its list that has the same <see cref="Infragistics.Win.ValueListItem.DisplayText"/>, then it will
        /// be selected in the list; otherwise no list value will be selected.
        /// </para>
        /// </remarks>
        public override string Text
        {
            get
            {
                string text = null;

                // If we're not in edit mode, just provide the base.Text implementation.  That will
                // pull the text from the current selction.
                if ( this.EditorWithCombo.IsInEditMode == false )
                    text = base.Text;
                    
                // If we are in edit mode, fetch the greatest, most recent text actually typed.
                else
                    text = this.GetText();

                // Callers never see null; an editor with no text reads as an empty string.
                return text != null ? text : string.Empty;
            }
            set
            {
                // Setting the same text again is skipped, which avoids leaving and re-entering
                // edit mode for nothing.
                if ( value != this.Text )
                    this.ApplyText( value == null ? string.Empty : value );
            }
        }



		/// <summary>
		/// Gets or sets the index of the selected item.
		/// </summary>
		public int CurrentIndex
		{
			get { return this.SelectedIndex; }
			set { this.SelectItemAt( value ); }
		}



		/// <summary>
		/// Gets whether an item is currently selected.
		/// </summary>
		public bool HasSelection
		{
			get { return this.SelectedItem != null; }
		}



		/// <summary>
		/// Gets or sets the data value of the selected item.  When set, the first item
		/// is selected if no item carries the given value.
		/// </summary>
		public object SelectedDataValue
		{
			get
			{
				if ( this.HasSelection )
					return this.SelectedItem.DataValue;

				return null;
			}
			// Falls back to index 0; with an empty list nothing is selected and the old selection
			// stays.
			set { this.SelectMatchingItem( value, 0 ); }
		}



		/// <summary>
		/// Gets or sets whether the Escape key closes an open drop-down.
		/// </summary>
		public bool CloseOnEscape
		{
			get { return this.closeOnEscape; }
			set { this.closeOnEscape = value; }
		}



		/// <summary>
		/// Gets or sets whether the arrow keys move and select word by word while editing.
		/// </summary>
		public bool WordNavigation
		{
			get { return this.wordNavigation; }
			set { this.wordNavigation = value; }
		}



        /// <summary>
        /// Convenience method for setting the text value of a combo box and selecting
        /// the matching list value if one exists.
        /// </summary>
        /// <param name="newValue">The text value to assign to a combo.</param>
        /// <remarks>
        /// <para class="body">
        /// This method allows you to set the text value on a combo box, and automatically
        /// select the list item that has a matching text value if one exists.
        /// </para>
        /// </remarks>
        public void ApplyText( string newValue )
        {
			if ( newValue == null )
				newValue = string.Empty;

			// Remember if we're in edit mode, because we'll need to re-enter edit mode
			// and do a handful of other things when we're done with our work here.
			bool wasInEditMode = this.EditorWithCombo.IsInEditMode;
			// Captured before leaving edit mode, because leaving it can move focus off the editor.
			bool shouldFocus = this.EditorWithCombo.Focused || this.Focused;

            // Exit edit mode, if we're in it.
            if ( wasInEditMode )
                this.EndEditModeIfActive();

			// Set the text
			base.Text = newValue;

            // Enter edit mode.
            if ( wasInEditMode )
                this.EnterEditMode( shouldFocus );
        }



        /// <summary>
        /// Convenience method to clear the text component of a combo box.
        /// </summary>
        public void ClearText()
        {
			this.ApplyText( string.Empty );
        }



		/// <summary>
		/// Exits edit mode, if we are currently in edit mode.
		/// </summary>
        public void EndEditModeIfActive()
        {
			if ( this.EditorWithCombo.IsInEditMode )
				this.EditorWithCombo.ExitEditMode( true, true );
        }



		/// <summary>
		/// Resets the value list for the combo box.
		/// </summary>
		public void ReactivateValueList()
		{
			// Deactivating and reactivating with the same owner makes the list rebuild its state;
			// a list without an owner is left alone.
			IValueListOwner listOwner = this.ValueList.Owner;
			if ( listOwner != null )
			{
				this.ValueList.Activate( null );
				this.ValueList.Activate( listOwner );
			}
		}



		/// <summary>
		/// Resets the value list and refocuses onto a given control.
		/// </summary>
		/// <param name="controlToFocus">The control that briefly receives the focus before it returns to this control.</param>
		public void TransferFocus( Control controlToFocus )
		{
			this.ReactivateValueList();

			// Bouncing focus to another control and back runs the leave and enter handling again;
			// without focus there is nothing to refresh.
			if ( this.Focused )
			{
				// Throws NullReferenceException when controlToFocus is null and this control has
				// focus.
				controlToFocus.Focus();
				this.Focus();
			}
		}



		/// <summary>
		/// Sets the SelectedIndex on the combo to a given index value.
		/// </summary>
		/// <param name="newIndex">The index to select or -1 if the selection should be removed.</param>
		public void SelectItemAt( int newIndex )
		{
			// Set before any selection change so every raise it causes stays quiet until the flag
			// is cleared.
			this.m_inSelectedIndex = true;
			
			try
			{
				if ( newIndex >= 0 )
				{
					// Bumped before indexing so the list's cached contents are treated as changed.
					this.ValueList.BumpContentsVersion();
					ValueListItem selectedItem = this.Items[newIndex];

					this.ValueList.SelectedIndex = newIndex;
					this.SelectedItem = selectedItem;
				}
				else
				{
					this.SelectedItem = null;
				}
			}
			catch ( ArgumentOutOfRangeException )
			{
			}
			catch ( Exception )
			{
			}
			finally
			{
				this.m_inSelectedIndex = false;
			}
		}



		/// <summary>
		/// Attempts to locate a value in the items list and select it.
		/// </summary>
		/// <param name="valueToMatch">The value to find.</param>
		/// <param name="backupIndex">The alternate value to select if the value could not be matched.</param>
		public virtual bool SelectMatchingItem( object valueToMatch, int backupIndex )
		{
			// An item matches only when its DataValue is non-null and equals valueToMatch; the
			// first match in list order wins.
			this.ValueList.BumpContentsVersion();

			// Search through the list of items for an item with a data value
			// equal to the value found in the database.
			for ( int i = 0; i < this.Items.Count; ++ i )
			{
				ValueListItem item = this.Items[i];

                if ( item.DataValue != null && item.DataValue.Equals( valueToMatch ) )
				{
					this.SelectItemAt( i );
					return true;
				}
			}

			// If we couldn't select an item, use the backup index.
			if ( this.Items.Count > backupIndex && backupIndex >= 0 )
				this.SelectItemAt( backupIndex );

			return false;
		}



        /// <summary>
        /// Removes items that match a specified value from the underlying collection of Items.
        /// Comparison is based on the <see cref="ValueListItem.DataValue">DataValue</see>.
        /// </summary>
        /// <param name="itemToRemoveByValue">Value representation</param>
        public virtual void RemoveMatchingItems( object itemToRemoveByValue )
        {
            // Starts true so the loop runs at least once; each pass removes at most one item, so n
            // matches cost n + 1 scans.
            bool removeHasOccured = true;

            // Removing an item invalidates the enumeration, so restart the search
            // after every removal until no more matches are found.

            this.ValueList.BumpContentsVersion();

            while ( removeHasOccured == true )
            {
                removeHasOccured = false;

                foreach ( ValueListItem item in this.Items )
                {
                    if ( item.DataValue != null && item.DataValue.Equals( itemToRemoveByValue ) )
                    {
                        this.Items.Remove( item );

                        removeHasOccured = true;
                        // Leaving the foreach right after Remove keeps the collection from being
                        // enumerated after it changed.
                        break;
                    }
                }
            }
        }



		/// <summary>
		/// Enters edit mode and optionally focuses this control.
		/// </summary>
		/// <param name="focus">True to focus this control, false to avoid it.</param>
		public virtual void EnterEditMode( bool focus )
		{
			if ( !this.IsInEditMode )
			{
				// Validate the child elements in our ui element (this ensures that the current
				// state of our elements is up to date).
				//
				this.UIElement.VerifyChildElements( true );

				// Get the editor element within this control by
				// asking the UIElement for a descendant of the desired type
				//
				EditorWithComboUIElement editorUIElem = this.UIElement.GetDescendant( typeof(Infragistics.Win.EditorWithComboUIElement) ) as EditorWithComboUIElement;
				// The editor element may not exist yet, for example before the control has been
				// laid out; edit mode is then not entered, but focus is still applied below.
				if ( editorUIElem != null )
				{
					// Call the editor's EnterEditMode passing in as the 
					// 'owner' our editor element. This will cause the editor
					// to initialize itself based on the values in the UIElement
					//
					this.EditorWithCombo.EnterEditMode( editorUIElem );
				}

				// If we should focus this control, do so.  Normally the
				// control will already have focus, but not always.
				if ( focus && !this.Focused )
					this.Focus();
			}
		}
	


		/// <summary>
		/// Handles the Enter event
		/// </summary>
		/// <param name="e">Event arguments</param>
		protected override void OnEnter( EventArgs e )
		{
			// Get the old selection before handling the event
			int oldSelection = this.SelectedIndex;
	
			// Call the base class OnEnter
			base.OnEnter (e);

			// If the selected index changed as a result of the event, restore it
			if ( oldSelection >= 0 && this.SelectedIndex != oldSelection )
			{
				this.SelectItemAt( oldSelection );
				this.FireSelectionChanged( EventArgs.Empty );
			}
		}



		/// <summary>
		/// Releases the unmanaged resources used by the TypeAheadComboEditor and optionally releases the managed resources.
		/// </summary>
		/// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(this.dataTimer != null)
				{
					this.dataTimer.Dispose();
					this.dataTimer = null;
				}
			}
			base.Dispose( disposing );
		}

		#region OnKeyDown

		/// <summary>
		/// Tells whether a shift selection is being extended from its right end toward the left, so
		/// the next shift-arrow moves the left edge instead of the right.
		/// </summary>
		private bool m_skipToPreviousLeftPart = false;

		/// <summary>
		/// Selection as it was at KeyDown; OnKeyUp compares against it to see which way the
		/// selection grew.
		/// </summary>
		private int startSelStart, startSelLength;

		/// <summary>
		/// Handles the KeyDown event (same as OnKeyDown event)
		/// </summary>
		/// <param name="e">Event arguments</param>
		protected override void OnKeyDown( KeyEventArgs e )
		{
			// Word navigation applies only to the editable DropDown style while editing;
			// DropDownList keeps the plain arrow behaviour.
			if ( this.IsInEditMode && this.DropDownStyle == Infragistics.Win.DropDownStyle.DropDown && this.WordNavigation )
			{
				this.startSelStart = this.SelectionStart;
				this.startSelLength = this.SelectionLength;

				if ( e.KeyCode == Keys.Left )
					this.HandleLeftArrow( e );
				else if ( e.KeyCode == Keys.Right )
					this.HandleRightArrow( e );
			}

			// Escape is marked handled when it closes the list, so the key doesn't also cancel the
			// edit or reach the form.
			if ( this.CloseOnEscape && e.KeyCode == Keys.Escape && this.EditorWithCombo != null && this.EditorWithCombo.IsDroppedDown )
			{
				this.CloseUp();
				e.Handled = true;
			}

			base.OnKeyDown (e);

			// Navigation keys such as arrows end the current type-ahead word, so typing after them
			// starts a new search.
			if ( this.IsInputKey( e.KeyData ) )
			{
				this.typedDataString = string.Empty;
				try	{ this.dataTimer.Stop(); } catch { }
			}
		}



		/// <summary>
		/// Handles the KeyUp event
		/// </summary>
		/// <param name="e">Event arguments</param>
		protected override void OnKeyUp( KeyEventArgs e )
		{
			base.OnKeyUp (e);

			if ( this.WordNavigation && this.IsInEditMode )
			{
				// If the start moved left of where it was at KeyDown, the selection grew leftwards
				// and is now anchored on its right end.
				if ( this.SelectionLength > 0 && this.SelectionStart < this.startSelStart )
				{
					this.m_skipToPreviousLeftPart = true;
					return;
				}

				// Growing to the right or collapsing the selection clears the left-extension mode.
				if ( this.SelectionLength > this.startSelLength || this.SelectionLength == 0 )
					this.m_skipToPreviousLeftPart = false;
			}
        }



		/// <summary>
		/// Handles the KeyPress event
		/// </summary>
		/// <param name="e">Event arguments</param>
		protected override void OnKeyPress( KeyPressEventArgs e )
		{
			// Type-ahead only runs in DropDownList style, where the text can't be edited, so
			// printable keys are used for searching.
			if ( this.DropDownStyle == DropDownStyle.DropDownList && this.searchForTypedValues )
			{
				if ( 
					Char.IsLetterOrDigit( e.KeyChar ) ||
					Char.IsPunctuation ( e.KeyChar ) ||
					Char.IsWhiteSpace  ( e.KeyChar ) ||
					Char.IsSeparator   ( e.KeyChar ) ||
					Char.IsSymbol      ( e.KeyChar ) )
				{
					// Handled before the search so the base control doesn't run its own single-key
					// selection as well.
					e.Handled = true;
					// Example: typed "ab" then "C" searches for "abc"; matching uses lower-cased
					// display text, so it ignores case.
					string nextSearch = this.typedDataString + Char.ToLower( e.KeyChar );
					bool matchFound = false;

					for ( int i = 0; i < this.Items.Count; ++ i )
					{
						ValueListItem item = this.Items[i];

						if ( item.DisplayText.ToLower().StartsWith( nextSearch ) )
						{
							this.SelectItemAt( i );
							// The user's key chose the item, so the selection is reported once.
							this.FireSelectionChanged( EventArgs.Empty );
							matchFound = true;
							break;
						}
					}

					// A key that extends no match is dropped from the prefix, so the next key
					// tries again from the last prefix that matched.
					if ( !matchFound )
						ChordState.PlaySuccessSound();
					else
						this.typedDataString = nextSearch;

					// Restarting the timer keeps the prefix alive while keys arrive less than 500
					// ms apart.
					try	{ dataTimer.Stop(); } catch { }
					dataTimer.Start();
				}
				else if ( Char.IsControl( e.KeyChar ) )
				{
					// Control characters such as Backspace throw the prefix away.
					this.typedDataString = string.Empty;
					try	{ dataTimer.Stop(); } catch { }
				}
			}

			base.OnKeyPress( e );
		}



		/// <summary>
		/// Handles the OnAfterDropDown event
		/// </summary>
		/// <param name="sender">Source of the event</param>
		/// <param name="e">Event arguments</param>
		protected override void OnAfterDropDown( object sender, EventArgs e )
		{
			base.OnAfterDropDown (sender, e);

			// Opening the list can leave focus elsewhere; focus is pulled back so the keys keep
			// reaching this control.
			if ( !this.ContainsFocus )
				this.Focus();
		}



		/// <summary>
		/// Raises the SelectionChanged event if the value has been changed due
		/// to user interaction (and not because they called SelectItemAt).
		/// </summary>
		/// <param name="e"></param>
		protected override void FireSelectionChanged( EventArgs e )
		{
			// Make sure that our event only fires when a user interacts
			// with the combo -- not when we call SelectItemAt.
			//
			if ( !this.m_inSelectedIndex )
				base.FireSelectionChanged ( e );
		}

		
		/// <summary>
		/// Create the embeddable editor owner.
		/// </summary>
		/// <returns>An EmbeddableEditorOwnerBase.</returns>
		protected override EmbeddableEditorOwnerBase CreateOwner()
		{
			return new ComboOwnerEditor( this );
		}

		/// <summary>
		/// Invoked (internally) when the Left arrow key is pressed and the 
		/// control is in edit-mode
		/// </summary>
		/// <param name="e">A KeyEventEventArgs that triggered the event</param>
		protected void HandleLeftArrow( KeyEventArgs e )
		{
			if ( e.Control )
			{
				e.Handled = this.MoveCaretLeft( e.Shift, e.Alt );
				return;
			}
			else if ( e.Shift )
			{

				// Shift+Left with a right-anchored selection widens it one character at a time on
				// the left, and stops at position 0.
				if ( this.SelectionLength > 0 && m_skipToPreviousLeftPart )
				{
					e.Handled = true;
					if ( this.SelectionStart > 0 )
					{
						this.SelectionStart -= 1;
						this.SelectionLength += 1;
					}
				}
			}
			else
			{
				// A plain Left with text selected only drops the selection, and the caret stays at
				// SelectionStart.
				if ( this.SelectionLength > 0 )
				{
					this.SelectionLength = 0;
					e.Handled = true;
				}
			}
		}

		/// <summary>
		/// Invoked (internally) when the Right arrow key is pressed and the 
		/// control is in edit-mode
		/// </summary>
		/// <param name="e">A KeyEventEventArgs that triggered the event</param>
		protected void HandleRightArrow( KeyEventArgs e )
		{
			if ( e.Control )
			{
				e.Handled = this.MoveCaretRight( e.Shift, e.Alt );
				return;
			}
			else if ( e.Shift )
			{

				// Shift+Right with a right-anchored selection pulls the left edge in; reaching
				// zero length ends that mode.
				if ( this.SelectionLength > 0 && m_skipToPreviousLeftPart )
				{
					e.Handled = true;
					this.SelectionStart += 1;
					this.SelectionLength -= 1;
					if ( this.SelectionLength == 0 )
					{
						this.m_skipToPreviousLeftPart = false;
						return;
					}
				}
			} 
			else
			{
				// A plain Right with text selected drops the selection and puts the caret at its
				// old end; for example, start 2 and length 3 puts the caret at 5.
				if ( this.SelectionLength > 0 )
				{
					int selectionLength = this.SelectionLength;
					this.SelectionLength = 0;
					this.SelectionStart += selectionLength;
					e.Handled = true;
				}
			}
		}
		
		/// <summary>
		/// Invoked (internally) when the CTRL key is held down as Left key is hit
		/// </summary>
		/// <param name="shift">whether Shift key is down or up</param>
		/// <param name="alt">whether ALT key is down or up</param>
		protected bool MoveCaretLeft( bool shift, bool alt )
		{
			bool handled = false;

			if ( this.SelectionLength == 0 )
			{
				handled = true;

				// The boundary search goes left from the caret; with shift the range runs from
				// that boundary to the old caret and becomes right-anchored.
				int length = StringHelper.FindWordBoundary( this.textValue, this.SelectionStart, true );

				if ( shift == false )
				{
					this.SelectionStart = length;
				}
				else
				{
					int selectionOldStart = this.SelectionStart;
					handled = this.SelectRange( length, selectionOldStart );
				}
			}
			else
			{
				handled = true;
				if ( m_skipToPreviousLeftPart ) // continue moving to the left
				{
					int selectionEnd = StringHelper.FindWordBoundary( this.textValue, this.SelectionStart, true );

					if ( shift == false )
					{
						this.SelectionLength = 0;
						this.SelectionStart = selectionEnd;
					}	
					else
					{
						int oldStart = this.SelectionStart;

						this.SelectionStart = selectionEnd;
						this.SelectionLength += oldStart - selectionEnd;
					}
				}	
				else // only selection length is decreased
				{
					// Left-anchored selection: the right edge jumps back a word. If it would cross
					// the anchor, the range flips to newEnd..start and becomes right-anchored.
					int oldEnd = this.SelectionStart + this.SelectionLength;
					int newEnd = StringHelper.FindWordBoundary( this.textValue, oldEnd, true );

					if ( shift == false )
					{
						this.SelectionLength = 0;
						this.SelectionStart = newEnd;
					}
					else
					{
						if ( newEnd < this.SelectionStart )
						{
							this.SelectRange( newEnd, this.SelectionStart );
						}
						else
						{
							this.SelectionLength = newEnd - this.SelectionStart;
							this.m_skipToPreviousLeftPart = false;	// we are jumping with start anchor
						}
					}				
				}
			}
				
			return handled;	
		}

		/// <summary>
		/// Invoked (internally) when the CTRL key is held down as Right key is hit
		/// </summary>
		/// <param name="shift">whether Shift key is down or up</param>
		/// <param name="alt">whether ALT key is down or up</param>
		protected bool MoveCaretRight( bool shift, bool alt )
		{		
			if ( this.SelectionLength == 0 )
			{
				// Without a selection, Shift+Ctrl+Right selects from the caret to the next word
				// boundary, left-anchored.
				int length = StringHelper.FindWordBoundary( this.textValue, this.SelectionStart, false );

				if ( shift == false )
				{	
					this.SelectionLength = 0;
					this.SelectionStart = length;
				}
				else
				{
					this.SelectionLength = length - this.SelectionStart;
				}
			}
			else
			{
				if ( m_skipToPreviousLeftPart ) // continue moving to the Right
				{
					int selectionEnd = StringHelper.FindWordBoundary( this.textValue, this.SelectionStart, false );

					if ( shift == false )
					{	
						this.SelectionLength = 0;
						this.SelectionStart = selectionEnd;
					}
					else
					{
						int oldEnd = this.SelectionStart + this.SelectionLength;

						// A right-anchored selection whose left edge jumps past the old end flips,
						// so the old end becomes the anchor and the selection becomes
						// left-anchored.
						if ( selectionEnd > oldEnd )
						{
							this.SelectionStart = oldEnd;
							this.SelectionLength = selectionEnd - oldEnd;
							this.m_skipToPreviousLeftPart = false;
						}
						else
						{
							this.SelectionStart = selectionEnd;
							this.SelectionLength = oldEnd - selectionEnd;
						}	
					}					
				}
				else // only the selection end moves
				{
					int oldEnd = this.SelectionStart + this.SelectionLength;
					int newEnd = StringHelper.FindWordBoundary( this.textValue, oldEnd, false );

					if ( shift == false )
					{
						this.SelectionLength = 0;
						this.SelectionStart = newEnd;
					}
					else
					{	
						this.SelectionLength = newEnd - this.SelectionStart;
					}				
				}
			}
              
			  return true;	
		}

		/// <summary>
		/// Callers must pass initialStart &lt;= initialEnd; the range is always marked as
		/// right-anchored.
		/// </summary>
		protected bool SelectRange( int initialStart, int initialEnd )
		{
			this.SelectionStart = initialStart;
			this.SelectionLength = initialEnd - initialStart;
			this.m_skipToPreviousLeftPart = true;

			return true;
		}
        #endregion // OnKeyDown

		/// <summary>
		/// Handles the BeforeExitEditMode event 
		/// </summary>
		/// <param name="sender">Sender of the event</param>
		/// <param name="e">Event arguments</param>
		/// <remarks>This override for BeforeExitEditMode is used to handle manually typed text
		/// that then doesn't trigger an ComboSelectionChanged event.</remarks>
		/// <seealso cref="Infragistics.Win.IValueSelectionOwner.BeforeExitEditMode"/>
		protected override void OnBeforeExitEditMode( object sender, BeforeExitEditModeEventArgs e )
		{
			base.OnBeforeExitEditMode( sender, e );

			// If the committed text differs from the editor's text, push it into the
			// editor so that the change is detected.
			if ( e.ApplyChanges == true && base.Text != this.GetText() )
				this.SetText( base.Text );
		}



		/// <summary>
		/// An override invoked by the ComboEditor after the IsInEdit mode goes from true to false. 
		/// </summary>
		protected override void OnAfterExitEditMode( object sender, System.EventArgs e )
		{
			base.OnAfterExitEditMode( sender, e );
		}



		/// <summary>
		/// Resets the type-ahead search once no key has been typed for a while.
		/// </summary>
		/// <param name="sender">Source of the event</param>
		/// <param name="e">Event arguments</param>
		private void OnTimerTick( object sender, EventArgs e )
		{
			// Fires when no key has come for one interval; the next key then starts a new search.
			this.typedDataString = string.Empty;
			try	{ this.dataTimer.Stop(); } catch { }
		}
	}
