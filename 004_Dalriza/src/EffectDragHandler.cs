using System;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// Drag handler that shows move and copy cursors during drag and drop.
/// </summary>
public partial class EffectDragHandler : IBodyDragHandler, IDragDropHandler, IDisposable {
    private Cursor movecursor;  // cursor that will be used during drag and drop operations
    private Cursor copycursor;
    private Cursor invalidcursor;

    private EffectCursors current;  // currently selected/displayed effect cursor
    private bool       allowCopy;
    private bool       hideInsert;

    /// <summary>
    /// Initializes a new instance of the <see cref="EffectDragHandler"/> class.
    /// </summary>
    /// <param name="body">body to which for source/target drop events</param>
    public EffectDragHandler( DragContext body, bool allowCopy ) 
    {
        DiagramView = null;
        movecursor = null;
        copycursor = null;
        invalidcursor = null;
        current = EffectCursors.None;
        
        this.allowCopy = true;
        hideInsert = true;
        
        DiagramView = body;
        this.allowCopy = allowCopy;
        
        try {
            copycursor = Dalriza.SDB.Resources.SDBResources.DragCopyCursor;
            movecursor = Dalriza.SDB.Resources.SDBResources.DragMoveCursor;
        }
        catch {}
    }

    /// <summary>
    /// Clean up the Drag-and-Drop cursors
    /// </summary>
    public virtual void Dispose()
    {
        if( copycursor != null ) {
            copycursor.Dispose();
            copycursor = null;
        }
        
        if( movecursor != null ) {
            movecursor.Dispose();
            movecursor = null;
        }
        
        if( invalidcursor != null ) {
            invalidcursor.Dispose();
            invalidcursor = null;
        }
    }

    /// <summary>
    /// recieves OnDrag and OnQueryContinueDrag notification BEFORE DragDrop is called
    /// </summary>
    /// <returns>always true</returns>
    public virtual bool StartDrag( Point dragPoint, bool copy )
    {
        return true;
    }

    /// <summary>
    /// Manages the changing of the mouse cursors
    /// </summary>
    public virtual void ContinueDrag( Point dragPoint, bool copy )
    {
        ControlStateChanged( copy );
    }

    /// <summary>
    /// recieves OnDragDrop notification AFTER DragDrop is called
    /// </summary>
    public virtual void EndDrag( Point dragPoint, bool copy, bool dropped )
    {
        CurrentEffect = EffectCursors.None;
    }

    /// <summary>
    /// Handles when a drag has been ended, but with no effects.
    /// </summary>
    public virtual void NoDragPerformed()
    {
        CurrentEffect = EffectCursors.None;
    }

    /// <summary>
    /// Manages the changing of the mouse cursors
    /// </summary>
    public virtual void ControlStateChanged( bool control )
    {
        if( control && allowCopy ) {
            CurrentEffect = EffectCursors.Copy;
        }
        else {
            CurrentEffect = EffectCursors.Move;
        }
    }

    /// <summary>
    /// Draw extra feedback on original drag source image
    /// </summary>
    /// <param name="e">Graphics object</param>
    public virtual void Draw( Graphics e )
    {
    }

    /// <summary>
    /// Updates the drag cursor to match the current effect value.
    /// </summary>
    protected void ApplyCursor()
    {
        Cursor cursor = null;
        switch( current )
        {
            case EffectCursors.Move:
                if( null != movecursor ) {
                    cursor = movecursor;
                }
                else {
                    cursor = Cursors.Arrow;
                }
                break;
            case EffectCursors.Invalid:
                if( null != invalidcursor ) {
                    cursor = invalidcursor;
                }
                else {
                    cursor = Cursors.No;
                }
                break;
            case EffectCursors.Copy:
                if( null != copycursor ) {
                    cursor = copycursor;
                }
                else {
                    cursor = Cursors.Arrow;
                }
                break;
            case EffectCursors.None:
                cursor = Cursors.Default;
                break;
            default:
                cursor = Cursors.Default;
                break;
        }
        
        if( null != cursor ) {
            Cursor.Current = cursor;
        }
    }

    /// <summary>
    /// Gets or sets whether copy operations are allowed
    /// </summary>
    /// <value>true to enable copy operations</value>
    public virtual bool AllowCopy
    {
        get {
            return allowCopy;
        }
        set {
            allowCopy = value;
        }
    }

    /// <summary>
    /// Gets or sets whether the drop location should be hidden
    /// </summary>
    /// <value>true to hide the arrow-line (splitter) at the drop point</value>
    public virtual bool HideInsertionPosition
    {
        get {
            return hideInsert;
        }
        set {
            hideInsert = value;
        }
    }
    
    /// <summary>
    /// Gets where the drag objects should be inserted.
    /// </summary>
    /// <value>the indicator of where the object should be inserted</value>
    public virtual DropTarget DropLocation
    {
        get {
            return DropTarget.None;
        }
    }
    
    /// <summary>
    /// Gets whether to show a pop-up "QuickGuide", similar to a Tooltip for rebound/anchoring
    /// </summary>
    /// <value>true to show pop-up guide</value>
    public virtual bool ShowFlowDropGuide
    {
        get {
            return false;
        }
    }
    
    /// <summary>
    /// Gets whether the drag object is a BodyElement instance
    /// </summary>
    /// <value>true to suggest object is a BodyElement</value>
    public virtual bool IsBodyElementDrag
    {
        get {
            return false;
        }
    }

    /// <summary>
    /// Gets and sets the current effect cursor, updating the displayed cursor when it changes
    /// </summary>
    protected EffectCursors CurrentEffect
    {
        get {
            return current;
        }
        set {
            if( current != value ) {
                current = value;
                ApplyCursor();
            }
        }
    }

    /// <summary>
    /// Cursor effects shown during drag and drop
    /// </summary>
    protected enum EffectCursors
    {
        None = 0,
        Move = 1,
        Copy = 2,
        Invalid = 3
    }
}
