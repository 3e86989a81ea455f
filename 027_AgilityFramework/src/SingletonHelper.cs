using System;

namespace AgilityFramework {
    /// <summary>
    /// Holds one shared instance of <typeparamref name="T"/>, built on first use.
    /// Setting <see cref="Instance"/> to null makes the next read build a fresh one.
    /// </summary>
    public static class SingletonHelper<T>
        where T : class {
        private static readonly object PadLock = new object();
        private static T instance;

        public static T Instance {
            get {
                lock (PadLock) {
                    return instance ?? (instance = (T) Activator.CreateInstance(typeof(T), true));
                }
            }
            set {
                lock (PadLock) {
                    instance = value;
                }
            }
        }
    }
}
