using System.Collections;

// an element which contain another object
[ElementKind(23)]
public class GroupElement : ModelNode {
    private ArrayList elements = new ArrayList();
    public GroupElement() {
    }
    /// Gets the name of the serialization type string sn.
    /// </summary>
    /// <value>The name of the serialization type string sn.</value>
    public override string SerializationTypeString {
        get { 
            return StringDecoder.DecodeString("\t\u001E\u0018\t#).?7\u00175>?6");
        }
    }
    
    /// <summary>
    /// this is a container
    /// </summary>
    /// <value><c>true</c> if this instance is container; otherwise, <c>false</c>.</value>
    public override bool IsContainer {
        get {
            return true;
        }
    }
}
