/// <summary>
/// Callback taking any number of arguments, passed as one object array.
/// </summary>
public delegate void ParamsCallback(params object[] args);
