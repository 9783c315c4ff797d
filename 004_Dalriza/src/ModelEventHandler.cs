/// <summary>
/// Handles the deletion of an element of the model.
/// </summary>
public delegate void ModelEventHandler(object sender, ModelDeletedEventArgs e);
