/// <summary>
/// Subclass of NodePathException that adds no members of its own.
/// </summary>
public class DataRecord : NodePathException
{
    #region Constructors

    /// <summary>
    /// Forwards all three arguments unchanged to the base constructor.
    /// </summary>
    public DataRecord(string pcDBPath, IModelNode pcContext, string pcName)
        : base(pcDBPath, pcContext, pcName)
    {
    }

    #endregion // Constructors
}
