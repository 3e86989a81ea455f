/// <summary>
/// Delegate type for a handler that receives one string message.
/// </summary>
public delegate void PipeMessageHandler(string message);
