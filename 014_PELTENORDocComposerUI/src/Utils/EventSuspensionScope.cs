/*
 * The first Suspend calls detach, and disposing the last outstanding guard calls attach, so nested
 * suspensions detach and reattach only once. Callers pass both callbacks to Create and dispose
 * each guard that Suspend returns. The counter is changed only through Interlocked.
 */
using System;
using System.Threading;

namespace PELTENOR.DocComposer.UI.Utils
{
    public sealed class EventSuspensionScope
    {
        private readonly Action _attach;
        private readonly Action _detach;
        private int _count;

        private EventSuspensionScope(Action attach, Action detach)
        {
            _attach = attach ?? throw new ArgumentNullException(nameof(attach));
            _detach = detach ?? throw new ArgumentNullException(nameof(detach));
        }

        public static EventSuspensionScope Create(Action attach, Action detach)
        {
            return new EventSuspensionScope(attach, detach);
        }

        public IDisposable Suspend()
        {
            // Only the step from 0 to 1 detaches. Two nested Suspend calls take the count to 2,
            // and attach runs after both guards are disposed.
            if (Interlocked.Increment(ref _count) == 1)
            {
                _detach();
            }

            return new ResumeGuard(this);
        }

        private void Resume()
        {
            if (Interlocked.Decrement(ref _count) == 0)
            {
                _attach();
            }
        }

        private sealed class ResumeGuard : IDisposable
        {
            private EventSuspensionScope _owner;

            public ResumeGuard(EventSuspensionScope owner)
            {
                _owner = owner;
            }

            public void Dispose()
            {
                // Swapping in null means repeated Dispose calls on one guard decrement the count
                // only once.
                var owner = Interlocked.Exchange(ref _owner, null);
                owner?.Resume();
            }
        }
    }
}
