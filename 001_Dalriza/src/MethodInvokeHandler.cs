using System.Reflection;

/// <summary>
/// Calls a command handler method on a target in place of a plain reflection call.
/// </summary>
public delegate object MethodInvokeHandler(object target, MethodInfo method, object[] args);
