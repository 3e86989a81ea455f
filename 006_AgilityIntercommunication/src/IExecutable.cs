/// <summary>
/// Contract for types whose work runs through a parameterless Execute call.
/// </summary>
internal interface IExecutable
{
    void Execute();
}
