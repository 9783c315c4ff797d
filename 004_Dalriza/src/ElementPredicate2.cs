/// <summary>
/// Tells whether a model node is one a descriptor's element may be created in.
/// </summary>
public delegate bool ElementPredicate2(ModelNode node);
