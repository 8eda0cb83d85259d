// Stand-in for the maker's NorthernApex.Threading library, which no registry serves: only the members
// this project calls, written from their callers.
using System.Collections.Generic;
using System.Threading;

namespace NorthernApex.Threading
{
    /// <summary>Runs ThreadMain on a background thread until ShutdownEvent is set; can start again.</summary>
    public abstract class ThreadManager
    {
        private readonly ManualResetEvent mShutdownEvent = new ManualResetEvent(false);
        private Thread mThread;

        public WaitHandle ShutdownEvent => mShutdownEvent;
        public virtual string Name => GetType().Name;
        public bool IsRunning => mThread != null && mThread.IsAlive;

        protected abstract void ThreadMain();

        public void Start()
        {
            if (IsRunning) return;
            mShutdownEvent.Reset();
            mThread = new Thread(ThreadMain) { Name = Name, IsBackground = true };
            mThread.Start();
        }

        public void Shutdown() => mShutdownEvent.Set();

        /// <summary>True when the thread has ended within the time.</summary>
        public bool ShutdownWithWait(int Timeout_ms)
        {
            Shutdown();
            return mThread == null || mThread.Join(Timeout_ms);
        }

        public static void ShutdownThreads(int Timeout_ms, params ThreadManager[] Threads)
        {
            foreach (ThreadManager t in Threads) t?.Shutdown();
            foreach (ThreadManager t in Threads) t?.ShutdownWithWait(Timeout_ms);
        }
    }

    /// <summary>A thread-safe queue whose WaitDequeue handle is set while it holds items.</summary>
    public class BlockingQueue<T>
    {
        private readonly Queue<T> mQueue = new Queue<T>();
        private readonly ManualResetEvent mNotEmpty = new ManualResetEvent(false);

        public WaitHandle WaitDequeue => mNotEmpty;
        public bool IsEmpty { get { lock (mQueue) return mQueue.Count == 0; } }

        public void Enqueue(T Item)
        {
            lock (mQueue)
            {
                mQueue.Enqueue(Item);
                mNotEmpty.Set();
            }
        }

        public T Dequeue()
        {
            lock (mQueue)
            {
                T item = mQueue.Dequeue();
                if (mQueue.Count == 0) mNotEmpty.Reset();
                return item;
            }
        }
    }
}
