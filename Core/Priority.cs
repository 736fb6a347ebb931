/// <summary>
/// Five ordered levels, from Lowest at zero up to Highest at four.
/// </summary>
public enum Priority
{
    Lowest,
    Low,
    Medium,
    High,
    Highest
}
