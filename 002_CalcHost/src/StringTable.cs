    internal static partial class StringTable
    {
        /// <summary>
        /// The shown members never read this field or the other fields declared below except
        /// keySeed.
        /// </summary>
        private static short version;

        private static int dataOffset;

        private static int keySeed;

        private static byte[] buffer;

        private static StringTable.StreamHolder streamHolder;

        private static StringTable.CallerFlags callerFlags;

        private static byte[] keyData;

        private static System.Collections.Concurrent.ConcurrentDictionary<int, string> stringCache;

        private static int entryCount;

        /// <summary>
        /// NoInlining keeps this constructor as its own stack frame, which the stack walk inside it
        /// relies on.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static StringTable()
        {
            int key;
            int skipFrames;
            // Key mixing starts from this seed, and every later step combines fixed constants with
            // it and offset.
            int seed = 1340728426;
            int offset = seed + -1739823654;
            stringCache = new global::System.Collections.Concurrent.ConcurrentDictionary<int, string>();
            skipFrames = 2;
            System.Diagnostics.StackFrame frame;
            // The trace skips two frames. skipFrames then drops to 0, so frame 0 of this shorter
            // trace is read, and every later "- skipFrames" or "+ skipFrames" adds nothing.
            System.Diagnostics.StackTrace stackTrace = new global::System.Diagnostics.StackTrace(skipFrames, false);
            skipFrames -= 2;
            frame = stackTrace.GetFrame(skipFrames);
            int frameIndex = skipFrames;

            // When the shortened trace has no frame, a full trace is taken instead and frame 1 is
            // read.
            if ((frame == null))
            {
                stackTrace = new global::System.Diagnostics.StackTrace();
                frameIndex = 1;
                frame = stackTrace.GetFrame(frameIndex);
            }
            key = -~~-(-~~-(-~~((1019002724 ^ seed) + offset))) ^ ~-(-~~-~-~(seed + -2054027277 - offset));

            global::System.Type declaringType;
            var methodBase = frame == null ? null : frame.GetMethod();
            
            if ((frame != null))
            {
                key ^= ~-(-~~-(-~-~~(1431973550 - seed ^ offset)));
            }

            declaringType = ((methodBase != null) ? methodBase.DeclaringType : null);

            // Sorts the caller into three cases by the frame method's declaring type:
            // RuntimeMethodHandle, no type, or any other type. Each case sets one flag and XORs in
            // its own constant.
            if ((declaringType == typeof(global::System.RuntimeMethodHandle)))
            {
                key ^= (seed ^ -1478514431) - offset + skipFrames;
                callerFlags |= CallerFlags.ReflectionCall;
            }
            else if ((declaringType == null))
            {
                // With no declaring type, IsKnownFrame only checks that a frame exists at
                // frameIndex.
                if (IsKnownFrame(stackTrace, frameIndex))
                {
                    callerFlags = CallerFlags.KnownCaller | callerFlags;
                    key ^= -~-~~-~-(-~~(seed + -941620242 ^ offset)) - skipFrames;
                }
                else
                {
                    callerFlags |= CallerFlags.UnknownCaller;
                    key ^= -~~-(-~~-(-~~(1739786608 - seed + offset)));
                }
            }
            else
            {
                callerFlags = CallerFlags.KnownCaller | callerFlags;
                key ^= ~-(-~-~-~~-~(-1739847690 + seed - offset)) - skipFrames;
            }

            // Adds the mixed key to keySeed, which starts at 0 here, since nothing shown assigns
            // it earlier.
            keySeed = key + keySeed;
        }

        /// <summary>
        /// Get and GetString both return the id's decimal text, so every lookup returns its own
        /// number as a string.
        /// </summary>
        internal static string Get(int id) { return id.ToString(); }

        internal static string GetString(int id) { return id.ToString(); }

        private static bool IsKnownFrame(System.Diagnostics.StackTrace stackTrace, int frameIndex) { return stackTrace.GetFrame(frameIndex) != null; }

        [System.Flags]
        private enum CallerFlags { KnownCaller = 1, UnknownCaller = 2, ReflectionCall = 4 }

        /// <summary>
        /// Pairs a stream with a fresh 4-byte buffer. Nothing here reads from either.
        /// </summary>
        private sealed class StreamHolder
        {
            private System.IO.Stream stream;
            private byte[] buffer;

            public StreamHolder(System.IO.Stream stream)
            {
                this.stream = stream;
                buffer = new byte[4];
            }
        }
    }
