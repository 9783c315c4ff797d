/// <summary>
/// The model whose diagrams the exporter exports.
/// </summary>
public partial class DiagramExporter
{
	private DiagramModel m_model;

	public DiagramModel Model
	{
		get {return m_model;}
	}
}
