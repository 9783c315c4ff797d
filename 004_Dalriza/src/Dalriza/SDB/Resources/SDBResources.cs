using System.Drawing;
using System.Resources;
using System.Windows.Forms;

namespace Dalriza.SDB.Resources
{
    /// <summary>
    /// Resource access methods.
    /// </summary>
    public class SDBResources
    {

        /// <summary>
        /// Gets the sDB system icon.
        /// </summary>
        /// <value>The S DB system icon.</value>
        public static Icon SDBSystemIcon
        {
            get
            {
                return new Icon( typeof( SDBResources ), "SDBSystemIcon.ico" );
            }
        }

        /// <summary>
        /// Gets the OpenFolderIcon folder icon.
        /// </summary>
        /// <value>The open folder icon.</value>
        public static Icon OpenFolderIcon
        {
            get
            {
                return new Icon( typeof( SDBResources ), "OpenFolderIcon.ico" );
            }
        }

        /// <summary>
        /// Gets the ClosedFolderIcon folder icon.
        /// </summary>
        /// <value>The closed folder icon.</value>
        public static Icon ClosedFolderIcon
        {
            get
            {
                return new Icon( typeof( SDBResources ), "ClosedFolderIcon.ico" );
            }
        }

        /// <summary>
        /// Gets the sequence diagram icon.
        /// </summary>
        /// <value>The sequence diagram icon.</value>
        public static Icon SequenceDiagramIcon
        {
            get
            {
                return new Icon( typeof( SDBResources ), StringDecoder.DecodeString( "\t?+\u001E3;=t395" ) );
            }
        }

        /// <summary>
        /// Gets the classifier icon.
        /// </summary>
        /// <value>The classifier icon.</value>
        public static Icon ClassifierIcon
        {
            get
            {
                return new Icon( typeof( SDBResources ), "ClassifierIcon.ico" );
            }
        }
        
        ////// <summary>
        /// Gets the DragCopyCursor cursor.
        /// </summary>
        /// <value>The DragCopyCursor cursor.</value>
        public static Cursor DragCopyCursor
        {
            get
            {
                return new Cursor( typeof( SDBResources ), "DragCopyCursor.cur" );
            }
        }

        ////// <summary>
        /// Gets the DragMoveCursor cursor.
        /// </summary>
        /// <value>The DragMoveCursor cursor.</value>
        public static Cursor DragMoveCursor
        {
            get
            {
                return new Cursor( typeof( SDBResources ), "DragMoveCursor.cur" );
            }
        }
    } // SDBResources
}
