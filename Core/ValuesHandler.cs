/// <summary>
/// Handler that receives any number of values as one object array.
/// </summary>
public delegate void ValuesHandler(params object[] values);
