/*
 * Gives one shared instance of T per closed type, created when the holder type's static fields are
 * initialized, so GetInstance returns that same object to every caller.
 */
using System;

namespace AgilityFramework {
    public class GenericSingletonHolder<T>
        where T : class, new() {
        private GenericSingletonHolder() { }

        private static volatile T instance = (T) Activator.CreateInstance(typeof(T));

        /// <summary>
        /// The two lock objects are themselves new T instances, so T's parameterless constructor
        /// runs three times during initialization.
        /// </summary>
        private static readonly T PadLock = (T) Activator.CreateInstance(typeof(T));
        private static readonly T LockTest = (T) Activator.CreateInstance(typeof(T));


        /// <summary>
        /// This is a thread-safe implementation of a Singleton Pattern class.
        /// Can be instantiated using GenericSingletonHolder&lt;our_typed_class&gt;.GetInstance
        /// </summary>
        public static T GetInstance {
            get {
                if (instance == null)
                    lock (PadLock) {
                        if (instance == null)
                            lock (LockTest) {
                                if (instance == null) {
                                    instance = (T) Activator.CreateInstance(typeof(T));
                                }
                            }
                    }

                return instance;
            }
        }
    }
}
