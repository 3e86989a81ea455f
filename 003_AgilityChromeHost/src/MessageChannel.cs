using System;
using System.IO;
using System.Text;

#region Io Proxy

/// <summary>
/// Native Messaging class for reading/writing on streams encapsulated for the 
/// OperatingSystem.
/// </summary>
public sealed class MessageChannel
{
	#region Instantiation

	/// <summary>
	/// Each message is a 4-byte length in native byte order followed by that many UTF-8 bytes. On
	/// little-endian Windows, "{}" travels as 02 00 00 00 7B 7D.
	/// </summary>
	private Stream inputStream;
	private Stream outputStream;

	/// <summary>
	/// Initializes a new instance of the <see cref="MessageChannel"/> class.
	/// Obtains local IO streams for communication.
	/// </summary>
	public MessageChannel()
	{
		inputStream = Console.OpenStandardInput();
		outputStream = Console.OpenStandardOutput();
	}

	/// <summary>
	/// Initializes a new instance of the <see cref="MessageChannel"/> class.
	/// </summary>
	/// <param name="inputStream">Connection's readable stream.</param>
	/// <param name="outputStream">Connection's writable stream</param>
	public MessageChannel(
		Stream inputStream,
		Stream outputStream)
	{
		#region Preconditions

		if (inputStream == null)
		{
			throw new ArgumentNullException("inputStream");
		}
		if (outputStream == null)
		{
			throw new ArgumentNullException("outputStream");
		}

		#endregion

		this.inputStream = inputStream;
		this.outputStream = outputStream;
	}

	#endregion

	#region Read Text


	#region Methods

	/// <summary>
	/// Begins an asynchronous message read operation.
	/// </summary>
	/// <param name="callback">Callback invoked when the operation is complete.</param>
	/// <param name="state">A user-defined object that is returned as the AsyncState
	/// of the <see cref="System.IAsyncResult" /> object returned by this method.</param>
	/// <returns>
	/// </returns>
	public IAsyncResult BeginReadMessage(AsyncCallback callback, object state)
	{
		// A read may return fewer than 4 bytes. ReadHeaderCallback keeps reading until
		// HeaderOffset reaches 4.
		PipeAsyncResult natmsg = new PipeAsyncResult(this, callback, state);
		natmsg.HeaderBuffer = new byte[4];
		natmsg.HeaderOffset = 0;

		inputStream.BeginRead(natmsg.HeaderBuffer, natmsg.HeaderOffset, natmsg.HeaderBuffer.Length - natmsg.HeaderOffset,
			result =>
			{
				var nativeMessage = (PipeAsyncResult)result.AsyncState;
				// The channel comes from the state object, so every continuation runs against the
				// PipeAsyncResult's own channel.
				nativeMessage.GetChannel().ReadHeaderCallback(nativeMessage, result);
			}, natmsg);
		return natmsg;
	}

	#region Callback

	/// <summary>
	/// Callback on read-header completion.
	/// </summary>
	/// <param name="nativeMessage">Native message bag</param>
	/// <param name="result">Asynchronous result</param>
	private void ReadHeaderCallback(PipeAsyncResult nativeMessage, IAsyncResult result)
	{
		#region Read Message Header

		try
		{
			nativeMessage.CompletedFlag = result.IsCompleted;
			nativeMessage.SyncFlag = result.CompletedSynchronously;

			var bytesRead = inputStream.EndRead(result);
			if (bytesRead == 0)
			{
				// End of stream before any header byte is a clean close. After a partial header it
				// counts as a malformed message.
				if (nativeMessage.HeaderOffset == 0)
				{
					throw new PipeEndOfStreamException();
				}

				throw new PipeMalformedMessageException();
			}

			nativeMessage.HeaderOffset += bytesRead;
			if (nativeMessage.HeaderOffset < nativeMessage.HeaderBuffer.Length)
			{
				inputStream.BeginRead(nativeMessage.HeaderBuffer, nativeMessage.HeaderOffset,
					nativeMessage.HeaderBuffer.Length - nativeMessage.HeaderOffset,
					next =>
					{
						var pending = (PipeAsyncResult)next.AsyncState;
						pending.GetChannel().ReadHeaderCallback(pending, next);
					},
					nativeMessage);
				return;
			}

			// Header bytes 10 00 00 00 give a length of 16 on little-endian hardware.
			var headerPayloadLen = BitConverter.ToInt32(nativeMessage.HeaderBuffer, 0);
			// Zero and negative lengths are rejected. Any positive length is allocated in full
			// before the body is read.
			if (headerPayloadLen <= 0)
			{
				throw new PipeMalformedMessageException(string.Format("Bad message length: {0}", headerPayloadLen));
			}

			nativeMessage.PayloadBuffer = new byte[headerPayloadLen];
			nativeMessage.PayloadOffset = 0;
			
			#endregion

			#region Read Message

			inputStream.BeginRead(nativeMessage.PayloadBuffer, nativeMessage.PayloadOffset,
				nativeMessage.PayloadBuffer.Length - nativeMessage.PayloadOffset,
				next =>
				{
					var pending = (PipeAsyncResult)next.AsyncState;
					pending.GetChannel().ReadBodyCallback(pending, next);
				},
				nativeMessage);

			#endregion
		}
		#region Exception

		catch (Exception ex)
		{
			// The event is still set on failure, so EndReadMessage wakes and rethrows the stored
			// exception.
			nativeMessage.ReadException = ex;

			// Signal the client thread to continue.
			nativeMessage.GetEvent().Set();
			if (nativeMessage.GetCallback() != null)
			{
				nativeMessage.GetCallback()(nativeMessage);
			}
		}

		#endregion
	}

	/// <summary>
	/// Perform-Callback for Read-Text message.
	/// </summary>
	private void ReadBodyCallback(PipeAsyncResult nativeMessage, IAsyncResult result)
	{
		try
		{
			nativeMessage.ReadDone = result.IsCompleted;
			nativeMessage.ReadSync = result.CompletedSynchronously;

			var bytesRead = inputStream.EndRead(result);
			if (bytesRead == 0)
			{
				// End of stream partway through the body means fewer bytes came than the header
				// promised.
				throw new PipeMalformedMessageException();
			}

			nativeMessage.PayloadOffset += bytesRead;
			// Reading continues until PayloadOffset equals the length from the header.
			if (nativeMessage.PayloadOffset < nativeMessage.PayloadBuffer.Length)
			{
				inputStream.BeginRead(nativeMessage.PayloadBuffer, nativeMessage.PayloadOffset,
					nativeMessage.PayloadBuffer.Length - nativeMessage.PayloadOffset,
					next =>
					{
						var pending = (PipeAsyncResult)next.AsyncState;
						pending.GetChannel().ReadBodyCallback(pending, next);
					},
					nativeMessage);
				return;
			}

			// Signal the client thread to continue.
			nativeMessage.GetEvent().Set();
			// The event is set before the callback runs, so a thread waiting in EndReadMessage can
			// continue while the callback is still executing.
			if (nativeMessage.GetCallback() != null)
			{
				nativeMessage.GetCallback()(nativeMessage);
			}
		}
		#region Exception

		catch (Exception ex)
		{
			nativeMessage.ReadException = ex;

			// Signal the client thread to continue.
			nativeMessage.GetEvent().Set();
			if (nativeMessage.GetCallback() != null)
			{
				nativeMessage.GetCallback()(nativeMessage);
			}
		}

		#endregion
	}

	#endregion

	/// <summary>
	/// Ends a pending asynchronous message read operation.
	/// </summary>
	/// <param name="nativeMsg">The object returned by <see cref="BeginReadMessage" />.
	/// Required parameter.</param>
	/// <returns>
	/// UTF8 message text string that was read.
	/// </returns>
	public string EndReadMessage(IAsyncResult nativeMsg)
	{
		#region Preconditions

		if (nativeMsg == null)
		{
			throw new ArgumentNullException("natmsg");
		}
		// Only results created by this class carry the buffers and event read below.
		if (!typeof(PipeAsyncResult).IsInstanceOfType(nativeMsg))
		{
			throw new ArgumentException(string.Format("Must supply result type {0}.", typeof(PipeAsyncResult)));
		}

		#endregion

		// WaitOne has no timeout and blocks until a callback sets the event.
		var natmsg = (PipeAsyncResult)nativeMsg;

		// Wait until operation has completed.
		natmsg.GetEvent().WaitOne();

		if (natmsg.ReadException != null)
		{
			throw natmsg.ReadException;
		}
		if (natmsg.WriteException != null)
		{
			throw natmsg.WriteException;
		}

		try
		{
			return Encoding.UTF8.GetString(natmsg.PayloadBuffer);
		}
		catch (DecoderFallbackException ex)
		{
			throw new PipeMalformedMessageException("Invalid message received.", ex);
		}
	}

	#endregion

	#endregion

	#region Send Text

	#region Methods

	/// <summary>
	/// Begins an asynchronous message send operation.
	/// </summary>
	/// <param name="text">Unicode text to send.</param>
	/// <param name="callback">Callback invoked when the operation is complete.</param>
	/// <param name="state">A user-defined object that is returned as the AsyncState
	/// of the 'System.IAsyncResult' object returned by this method.</param>
	/// <returns></returns>
	public IAsyncResult BeginWriteMessage(string text, AsyncCallback callback, object state)
	{
		#region Preconditions

		if (text == null)
		{
			throw new ArgumentNullException("text");
		}

		#endregion

		// An empty string produces a zero-length header followed by no body.
		PipeAsyncResult natmsg = new PipeAsyncResult(this, callback, state);
		try
		{
			natmsg.PayloadBuffer = Encoding.UTF8.GetBytes(text);
			natmsg.PayloadOffset = 0;
		}
		catch (EncoderFallbackException ex)
		{
			throw new PipeMalformedMessageException("Unexpected text encoding.", ex);
		}

		// The header holds the UTF-8 byte count, not the character count: "é" is 2 bytes, giving
		// 02 00 00 00.
		natmsg.HeaderBuffer = BitConverter.GetBytes(natmsg.PayloadBuffer.Length);
		natmsg.HeaderOffset = 0;

		// The body write starts only after the header's EndWrite, so header and body always go out
		// in that order.
		outputStream.BeginWrite(natmsg.HeaderBuffer, natmsg.HeaderOffset,
			natmsg.HeaderBuffer.Length - natmsg.HeaderOffset,
			result =>
			{
				var nativeMessage = (PipeAsyncResult)result.AsyncState;
				nativeMessage.GetChannel().WriteHeaderCallback(nativeMessage, result);
			}, natmsg);

		return natmsg;
	}

	#region Callback

	/// <summary>
	/// Callback on write-header completion.
	/// </summary>
	/// <param name="result">Asynchronous result</param>
	private void WriteHeaderCallback(PipeAsyncResult nativeMessage, IAsyncResult result)
	{
		try
		{
			nativeMessage.CompletedFlag = result.IsCompleted;
			nativeMessage.SyncFlag = result.CompletedSynchronously;

			outputStream.EndWrite(result);

			outputStream.BeginWrite(nativeMessage.PayloadBuffer, nativeMessage.PayloadOffset,
				nativeMessage.PayloadBuffer.Length - nativeMessage.PayloadOffset,
				next =>
				{
					var pending = (PipeAsyncResult)next.AsyncState;
					pending.GetChannel().WriteBodyCallback(pending, next);
				},
				nativeMessage);
		}
		#region Exception

		catch (Exception ex)
		{
			// A header-write failure is stored as ReadException. EndWriteMessage checks both
			// fields, so it is rethrown either way.
			nativeMessage.ReadException = ex;

			// Signal the client thread to continue.
			nativeMessage.GetEvent().Set();
			if (nativeMessage.GetCallback() != null)
			{
				nativeMessage.GetCallback()(nativeMessage);
			}
		}

		#endregion
	}

	/// <summary>
	/// Callback on write-body completion.
	/// </summary>
	/// <param name="result">Asynchronous result.</param>
	private void WriteBodyCallback(PipeAsyncResult nativeMessage, IAsyncResult result)
	{
		try
		{
			// The write path reuses the read flags, so IsCompleted works the same for both
			// directions.
			nativeMessage.ReadDone = result.IsCompleted;
			nativeMessage.ReadSync = result.CompletedSynchronously;

			outputStream.EndWrite(result);

			// Signal the client thread to continue.
			nativeMessage.GetEvent().Set();
			if (nativeMessage.GetCallback() != null)
			{
				nativeMessage.GetCallback()(nativeMessage);
			}
		}
		#region Exception

		catch (Exception ex)
		{
			nativeMessage.WriteException = ex;

			// Signal the client thread to continue.
			nativeMessage.GetEvent().Set();
			if (nativeMessage.GetCallback() != null)
			{
				nativeMessage.GetCallback()(nativeMessage);
			}
		}

		#endregion
	}

	#endregion

	/// <summary>
	/// Ends a pending asynchronous message push operation.
	/// </summary>
	/// <param name="nativeMsg">The object returned by <see cref="BeginWriteMessage" />.
	/// Required parameter.</param>
	public void EndWriteMessage(IAsyncResult nativeMsg)
	{
		#region Preconditions

		if (nativeMsg == null)
		{
			throw new ArgumentNullException("natmsg");
		}
		if (!typeof(PipeAsyncResult).IsInstanceOfType(nativeMsg))
		{
			throw new ArgumentException(string.Format("Must supply result type {0}.", typeof(PipeAsyncResult)));
		}

		#endregion

		var natmsg = (PipeAsyncResult)nativeMsg;

		// Wait until operation has completed.
		natmsg.GetEvent().WaitOne();

		if (natmsg.ReadException != null)
		{
			throw natmsg.ReadException;
		}
		if (natmsg.WriteException != null)
		{
			throw natmsg.WriteException;
		}
	}

	#endregion

	#endregion

	#region Read Write

	/// <summary>
	/// Reads a text message from local input stream.
	/// </summary>
	/// <returns>UTF8-decoded text message</returns>
	public string ReadMessage()
	{
		// Synchronous wrapper that blocks the caller until a whole message or an error arrives.
		return EndReadMessage(BeginReadMessage(null, null));
	}

	/// <summary>
	/// Sends unicode text to local output stream.
	/// </summary>
	/// <param name="text">UTF8-encoding message</param>
	public void WriteMessage(string text)
	{
		// Blocks until the header and the body have both been written, or one of them fails.
		EndWriteMessage(BeginWriteMessage(text, null, null));
	}

	#endregion
}

#endregion
