using System;

namespace Autodesk.Windows
{
    /// <summary>
    /// Runs an action on a value when disposed, once.
    /// </summary>
    internal sealed class ManagedDisposable<T> : IDisposable
    {
        private Action<T> _dispose;
        private readonly T _value;

        public ManagedDisposable(Action<T> dispose, T value)
        {
            _dispose = dispose;
            _value = value;
        }

        public void Dispose()
        {
            Action<T> dispose = _dispose;
            _dispose = null;
            dispose?.Invoke(_value);
        }
    }
}
