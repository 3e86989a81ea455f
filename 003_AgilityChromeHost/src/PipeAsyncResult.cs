/*
 * Holds the state of one length-prefixed read or write on a MessageChannel: the 4-byte header and
 * payload buffers with their offsets, any exception from a failed stage, and an event the
 * channel's callbacks set when the operation ends. The End methods wait on that event, then
 * rethrow a stored exception. Each Begin call creates a new instance, and the event is never
 * reset.
 */
using System;
using System.Threading;

internal sealed class PipeAsyncResult : IAsyncResult
{
	private MessageChannel _channel;
	private AsyncCallback _callback;
	private object _state;
	private ManualResetEvent _event;

	public bool CompletedFlag;
	public bool SyncFlag;
	public byte[] HeaderBuffer;
	public int HeaderOffset;
	public Exception ReadException;
	public bool ReadDone;
	public bool ReadSync;
	public byte[] PayloadBuffer;
	public int PayloadOffset;
	public Exception WriteException;

	public PipeAsyncResult(MessageChannel channel, AsyncCallback callback, object state)
	{
		SetChannel(channel);
		SetCallback(callback);
		SetState(state);
		SetEvent(new ManualResetEvent(false));
		CompletedFlag = false;
		SyncFlag = false;
		HeaderBuffer = null;
		HeaderOffset = 0;
		ReadException = null;
		ReadDone = false;
		ReadSync = false;
		PayloadBuffer = null;
		PayloadOffset = 0;
		WriteException = null;
	}

	public object AsyncState => GetState();

	public WaitHandle AsyncWaitHandle => GetEvent();

	/// <summary>
	/// True only when both the header stage and the payload stage finished synchronously.
	/// </summary>
	public bool CompletedSynchronously => SyncFlag && ReadSync;

	public bool IsCompleted => CompletedFlag && ReadDone;

	public MessageChannel GetChannel()
	{
		return _channel;
	}

	private void SetChannel(MessageChannel channel)
	{
		_channel = channel;
	}

	public AsyncCallback GetCallback()
	{
		return _callback;
	}

	private void SetCallback(AsyncCallback callback)
	{
		_callback = callback;
	}

	public object GetState()
	{
		return _state;
	}

	private void SetState(object state)
	{
		_state = state;
	}

	public ManualResetEvent GetEvent()
	{
		return _event;
	}

	private void SetEvent(ManualResetEvent resetEvent)
	{
		_event = resetEvent;
	}
}
