using System.Collections;

/// Element which contains other elements.
[ElementKind(22)]
public class ContainerElement : ModelElement {
    private ArrayList elements = new ArrayList();
    public ContainerElement() {
    }

    /// <summary>
    /// Gets the name of the serialization type string sn.
    /// </summary>
    /// <value>The name of the serialization type string sn.</value>
    public override string SerializationTypeString {
        get { 
            return StringDecoder.DecodeString("\t\u001E\u0018\t/8)#).?7");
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
