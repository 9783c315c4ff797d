using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

public partial class NewItemDialog
{
    private DiagramModel diagramModel;

    /// <summary>
    /// Picks the template of the new item: an item of the model of the selected kind, which the
    /// new item starts from.
    /// </summary>
    private void OnSelectTemplateClick(object sender, EventArgs e)
    {
        if (this.selectedItem == null)
        {
            return;
        }

        ArrayList candidates = new ArrayList();
        this.CollectTemplates(this.diagramModel, candidates);

        using (Form chooser = new Form())
        using (ListBox list = new ListBox())
        using (Button okButton = new Button())
        using (Button cancelButton = new Button())
        {
            chooser.Text = this.selectTemplateButton.Text.Replace("&", string.Empty).Trim('.');
            chooser.FormBorderStyle = FormBorderStyle.FixedDialog;
            chooser.StartPosition = FormStartPosition.CenterParent;
            chooser.MinimizeBox = false;
            chooser.MaximizeBox = false;
            chooser.ShowInTaskbar = false;
            chooser.ClientSize = new Size(280, 240);
            list.SetBounds(8, 8, 264, 190);
            list.DisplayMember = "Name";
            list.Items.AddRange(candidates.ToArray());
            okButton.SetBounds(116, 206, 75, 24);
            okButton.Text = "OK";
            okButton.DialogResult = DialogResult.OK;
            cancelButton.SetBounds(197, 206, 75, 24);
            cancelButton.Text = "Cancel";
            cancelButton.DialogResult = DialogResult.Cancel;
            chooser.Controls.AddRange(new Control[] { list, okButton, cancelButton });
            chooser.AcceptButton = okButton;
            chooser.CancelButton = cancelButton;

            if ((chooser.ShowDialog(this) == DialogResult.OK) && (list.SelectedItem != null))
            {
                this.currentValue = (ModelNode)list.SelectedItem;
                this.templateTextBox.Text = this.currentValue.Name;
            }
        }
    }

    private void CollectTemplates(ModelNode node, ArrayList candidates)
    {
        foreach (ModelNode child in node.ChildNodes)
        {
            if (this.selectedItem.Matches(child.GetType()))
            {
                candidates.Add(child);
            }
            this.CollectTemplates(child, candidates);
        }
    }
}
