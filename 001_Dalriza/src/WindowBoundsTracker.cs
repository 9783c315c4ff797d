/*
 * Holds a window's location and size, which callers may also set directly, and takes new values
 * from the form only while it is in its normal state.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

public class WindowBoundsTracker {
    private Form form;
    private Point location;
    private Size size;

    public Point Location {
        get {
            return this.location;
        }
        set {
            this.location = value;
        }
    }

    public Size Size {
        get {
            return this.size;
        }
        set {
            this.size = value;
        }
    }

    public bool HasValidBounds {
        get {
            // A coordinate of int.MinValue marks unset; X = int.MinValue gives false, while
            // default zero values give true.
            return ((this.location.X > int.MinValue) && (this.size.Width > int.MinValue));
        }
    }

    private void OnFormLocationChanged(object sender, EventArgs e) {
        // Maximized or minimized positions are ignored, so the stored bounds stay the restorable
        // ones.
        if (this.form.WindowState == FormWindowState.Normal) {
            this.location = this.form.Location;
        }
    }

    private void OnFormSizeChanged(object sender, EventArgs e) {
        if (this.form.WindowState == FormWindowState.Normal) {
            this.size = this.form.Size;
        }
    }
}
