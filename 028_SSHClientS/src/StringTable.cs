internal static partial class StringTable
{
	/// <summary>
	/// Holds a stream together with a 4-byte buffer.
	/// </summary>
	private sealed class StreamBuffer
	{
		private System.IO.Stream stream;

		private byte[] buffer;

		public StreamBuffer(System.IO.Stream stream)
		{
			this.stream = stream;
			buffer = new byte[4];
		}
	}

	private static StringTable.StreamBuffer streamBuffer;

	private static int position;

	private static byte[] data;

	private static System.Collections.Concurrent.ConcurrentDictionary<int, string> cache;

	private static int length;

	private static StringTable.LoadOptions options;

	private static short version;

	private static int seed;

	private static byte[] key;

	/// <summary>
	/// Runs once before StringTable is first used: it creates the cache, adjusts seed from fixed
	/// constants and sets option bit 16.
	/// </summary>
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
	static StringTable()
	{
		int baseValue = 149752270;
		int mixed = 996472118 ^ baseValue;
		cache = new System.Collections.Concurrent.ConcurrentDictionary<int, string>();
		seed += -~~-~-~-~-~(-330084756 - baseValue + mixed);
		options |= (StringTable.LoadOptions)16;
	}

	[System.Flags]
	private enum LoadOptions
	{
	}

	/// <summary>
	/// Returns the id's decimal text, so bt(-5) gives "-5".
	/// </summary>
	internal static string bt(int id)
	{
		return id.ToString();
	}
}
