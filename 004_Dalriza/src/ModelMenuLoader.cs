/// <summary>
/// A handler of the application that opens something (a model, the initial document) and tells
/// whether it did.
/// </summary>
public delegate bool ModelMenuLoader();
