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

        int chosen = ListChooser.Choose(this, this.selectTemplateButton.Text.Replace("&", string.Empty).Trim('.'), candidates.ToArray(), "Name", -1);
        if (chosen >= 0)
        {
            this.currentValue = (ModelNode)candidates[chosen];
            this.templateTextBox.Text = this.currentValue.Name;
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
