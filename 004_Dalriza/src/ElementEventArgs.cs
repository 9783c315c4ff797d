using System;

/// <summary>
/// Event data carrying a model element.
/// </summary>
public class ElementEventArgs : TreeNodeEventArgs {
    private ModelNode control = null;
  
    /// <summary>
    /// Initializes a new instance of the <see cref="ElementEventArgs"/> class.
    /// </summary>
    /// <param name="control">The element.</param>
    public ElementEventArgs(ModelNode control) : base(control) {
        // store the element
        this.control = control; 
    }
  
    /// <summary>
    /// Gets the element.
    /// </summary>
    /// <value>The element.</value>
    public ModelNode Element {
        get {
            // return the element
            return control;
        }
    }
}
