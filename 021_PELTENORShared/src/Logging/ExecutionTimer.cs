using System;
using System.Diagnostics;

namespace PELTENOR.Logging
{
    /// <summary>
    /// Times a block and, when its logger is a timing logger, writes the block's messages and
    /// elapsed time. TTimer is the timer class handed to the block (one per logging namespace).
    /// </summary>
    public abstract class ExecutionTimerBase<TTimer> : IDisposable where TTimer : ExecutionTimerBase<TTimer>
    {
        private readonly QWLogger _logger;
        private readonly string _name;
        private readonly Stopwatch _stopwatch = Stopwatch.StartNew();
        private bool _disposed;

        protected ExecutionTimerBase(QWLogger logger, string name)
        {
            _logger = logger;
            _name = name ?? string.Empty;
        }

        public void Log(string template, params object[] args)
        {
            if (_logger?.TimingEnabled == true)
                _logger.LogDebug(template, args);
        }

        public void Using(Action<TTimer> action)
        {
            using (this)
                action((TTimer)this);
        }

        public T Using<T>(Func<TTimer, T> func)
        {
            using (this)
                return func((TTimer)this);
        }

        public void Dispose()
        {
            if (_disposed)
                return;

            _disposed = true;
            _stopwatch.Stop();
            Log("[{name}] Elapsed {elapsed} ms", _name, _stopwatch.ElapsedMilliseconds);
        }
    }

    public class ExecutionTimer : ExecutionTimerBase<ExecutionTimer>
    {
        public ExecutionTimer(QWLogger logger, string name = "") : base(logger, name) { }
    }
}
