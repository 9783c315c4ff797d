/// <summary>
/// A handler of the application that does a job with no answer (save, help, settings).
/// </summary>
public delegate void ModelMenuSaver();
