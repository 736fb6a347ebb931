/// <summary>
/// Accepts appended text, either as a Fragment or a plain string.
/// </summary>
public interface ITextSink
{
    void Append(Fragment fragment);

    void Append(string text);
}
