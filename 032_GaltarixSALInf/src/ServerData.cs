/*
 * Wraps a server result together with an optional exception. Reading Data throws the stored
 * exception instead of returning the value, so a caller gets the result only when no error was
 * recorded. ServerData<T> is the typed form and can be built from an untyped ServerData.
 */
using System;
using System.Runtime.Serialization;

namespace Galtarix.SAL.Inf
{
    [Serializable]
    [DataContract]
    [System.Reflection.Obfuscation( Exclude = true )]
    public class ServerData
    {
        [DataMember]
        private object _data;

        public object Data
        {
            get
            {
                if ( Exception == null )
                {
                    return _data;
                }
                // Throwing the stored object again resets its stack trace to this point.
                throw Exception;
            }
            set { _data = value; }
        }

        [DataMember]
        public Exception Exception { get; set; }

        public ServerData( object data )
        {
            _data = data;
        }
    }

    [Serializable]
    [System.Reflection.Obfuscation( Exclude = true )]
    [DataContract( Name = "ServerData{0}", Namespace = "Galtarix.SAL.Inf" )]
    public class ServerData<T>
    {
        [DataMember]
        private T _data;

        public T Data
        {
            get
            {
                if ( Exception == null )
                {
                    return _data;
                }
                throw Exception;
            }
            set { _data = value; }
        }

        [DataMember]
        public Exception Exception { get; set; }

        public ServerData( T data )
        {
            _data = data;
        }

        public ServerData( ServerData data )
        {
            // Reading data.Data throws if the source holds an exception, so converting a failed
            // result throws here rather than copying the Exception. A Data value that is not a T
            // throws InvalidCastException.
            _data = (T)data.Data;
            Exception = data.Exception;
        }
    }
}
