    internal static partial class TaskStates
    {
        internal sealed partial class TaskStateFirst : IStateSequence<int>, IStateSource, IStateCursor<int>, IExecutable, IStateContext
        {
            /// <summary>
            /// Set from the constructor argument. The shown code does nothing else with it.
            /// </summary>
            private int state;
            private int current;
            /// <summary>
            /// Holds the managed thread id of the thread that ran the constructor.
            /// </summary>
            private int initialThreadId;
            private int step;

            [global::System.Diagnostics.DebuggerHiddenAttribute()]
            public TaskStateFirst(int state)
            {
                this.state = state;
                this.initialThreadId = global::System.Threading.Thread.CurrentThread.ManagedThreadId;
            }
        }

        internal sealed partial class TaskStateSecond : IStateSequence<int>, IStateSource, IStateCursor<int>, IExecutable, IStateContext
        {
            private int state;
            private int current;
            private int initialThreadId;
            private int step;
            /// <summary>
            /// Public and never assigned in the code here. resultCopy and source likewise have no
            /// shown assignments.
            /// </summary>
            public int Result;
            private int resultCopy;
            private IStateCursor<int> source;

            [global::System.Diagnostics.DebuggerHiddenAttribute()]
            public TaskStateSecond(int state)
            {
                this.state = state;
                this.initialThreadId = global::System.Threading.Thread.CurrentThread.ManagedThreadId;
            }
        }

        internal sealed partial class TaskStateThird : IStateSequence<int>, IStateSource, IStateCursor<int>, IExecutable, IStateContext
        {
            private int state;
            private int current;
            private int initialThreadId;
            private int step;
            /// <summary>
            /// Public output field. Like counter, index, outputCopy and source, it is not set by
            /// the constructor.
            /// </summary>
            public int Output;
            private int outputCopy;
            private int counter;
            private IStateCursor<int> source;
            private int index;

            [global::System.Diagnostics.DebuggerHiddenAttribute()]
            public TaskStateThird(int state)
            {
                this.state = state;
                this.initialThreadId = global::System.Threading.Thread.CurrentThread.ManagedThreadId;
            }
        }
    }
