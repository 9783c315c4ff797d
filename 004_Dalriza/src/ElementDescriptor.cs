using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

/// =======================================================================
/// ElementDescriptor
/// describes an element type that can be created and inserted
/// </summary>
/// =======================================================================
public class ElementDescriptor {
    private Type controlType;
    private string name;
    private string groupName;
    private string description;
    private Image image;
    private ElementPredicate2 selectFilter;
    private bool defaultActive = false;
    private bool defaultInsert = false;

    /// =======================================================================
    /// Initializes a new instance of the <see cref="ElementDescriptor"/> class.
    /// </summary>
    /// <param name="controlType">Type of the control.</param>
    /// <param name="name">The name.</param>
    /// <param name="group">The group.</param>
    /// <param name="image">The image.</param>
    /// <param name="description">The category.</param>
    /// =======================================================================
    public ElementDescriptor(Type controlType, string name, string group, Image image, string description) {
        this.controlType = controlType;
        this.name = name;
        this.image = image;
        this.description = description;
        this.groupName = group;
    }

    /// =======================================================================
    /// Initializes a new instance of the <see cref="ElementDescriptor"/> class.
    /// =======================================================================
    public ElementDescriptor(Type controlType, string name, string group, Image image, string description, bool activeDefault, bool insertDefault) {
        this.controlType = controlType;
        this.name = name;
        this.image = image;
        this.description = description;
        this.defaultActive = activeDefault;
        this.defaultInsert = insertDefault;
        this.groupName = group;
    }

    /// =======================================================================
    /// Matcheses the specified type.
    /// </summary>
    /// <param name="type">The type.</param>
    /// <returns></returns>
    /// =======================================================================
    public virtual bool Matches(Type type) {
        // if the item to add can be assigned from this type
        return controlType.IsAssignableFrom(type);
    }

    /// =======================================================================
    /// Creates the control.
    /// </summary>
    /// <returns></returns>
    /// =======================================================================
    public virtual ModelNode CreateElement() {
        return (ModelNode)Activator.CreateInstance(controlType);
    }

    /// =======================================================================
    /// Selects the filter handler.
    /// Used for building a list of available inserts,
    /// fe: if an element can support that type being inserted inside it.
    /// </summary>
    /// <param name="source">The source.</param>
    /// <returns></returns>
    /// =======================================================================
    protected virtual bool SelectFilterHandler(ModelNode source) {
        // if the object is of my type
        return controlType.IsAssignableFrom(source.GetType());
    }

    /// =======================================================================
    /// Gets or sets the select filter.
    /// </summary>
    /// <value>The select filter.</value>
    /// =======================================================================
    public virtual ElementPredicate2 SelectFilter {
        get {
            // if there is no select filter then use a default one
            if (selectFilter == null) {
                // create a default handler
                return new ElementPredicate2(SelectFilterHandler);
            }
        
            return selectFilter;
        }
        set {
            selectFilter = value;
        }
    }
    /// =======================================================================
    /// Gets or sets the type of the control.
    /// </summary>
    /// <value>The type of the control.</value>
    /// =======================================================================
    public Type ControlType {
        get { 
            return controlType;
        }
        set { 
            controlType = value;
        }
    }

    /// =======================================================================
    /// Gets or sets the name.
    /// </summary>
    /// <value>The name.</value>
    /// =======================================================================
    public string Name {
        get { 
            return name;
        }
        set { 
            name = value;
        }
    }

    /// =======================================================================
    /// Gets or sets the name of the group.
    /// </summary>
    /// <value>The name of the group.</value>
    /// =======================================================================
    public string GroupName {
        get { 
            return groupName;
        }
        set { 
            groupName = value;
        }
    }

    /// =======================================================================
    /// Gets or sets the category.
    /// </summary>
    /// <value>The category.</value>
    /// =======================================================================
    public string Category {
        get { 
            return description;
        }
        set { 
            description = value;
        }
    }

    /// =======================================================================
    /// Gets or sets the image.
    /// </summary>
    /// <value>The image.</value>
    /// =======================================================================
    public Image Image {
        get { 
            return image;
        }
        set { 
            image = value;
        }
    }
    /// =======================================================================
    /// Gets or sets a value indicating whether [default active].
    /// </summary>
    /// <value><c>true</c> if [default active]; otherwise, <c>false</c>.</value>
    /// =======================================================================
    public bool DefaultActive {
        get { 
            return defaultActive;
        }
        set { 
            defaultActive = value;
        }
    }
    /// =======================================================================
    /// Gets or sets a value indicating whether [default insert].
    /// </summary>
    /// <value><c>true</c> if [default insert]; otherwise, <c>false</c>.</value>
    /// =======================================================================
    public bool DefaultInsert {
        get { 
            return defaultInsert;
        }
        set { 
            defaultInsert = value;
        }
    }
}
