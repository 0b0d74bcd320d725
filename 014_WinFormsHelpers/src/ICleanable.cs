/// <summary>
/// Declares a single parameterless Cleanup operation that implementing types provide.
/// </summary>
public interface ICleanable
{
    void Cleanup();
}
