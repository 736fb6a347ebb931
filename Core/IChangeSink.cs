/// <summary>
/// Receives a change either as ChangeArgs or as a plain string value.
/// </summary>
public interface IChangeSink
{
	void Apply(ChangeArgs args);
	void Apply(string value);
}
