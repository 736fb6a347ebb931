/// <summary>
/// Five ordered stages, counting from First up to Fifth.
/// </summary>
public enum Step
{
	First,
	Second,
	Third,
	Fourth,
	Fifth
}
