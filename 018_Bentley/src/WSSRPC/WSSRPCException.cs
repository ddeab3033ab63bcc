/*
 * Exception raised when a request fails, derived from ApplicationException and marked
 * serializable. Depending on the constructor used, it carries a message, an inner exception, and
 * the public Url and ErrorCode fields. The protected serialization constructor restores only the
 * base state.
 */
using System;
using System.Runtime.Serialization;

namespace Bentley.WSSRPC
{
    [Serializable]
    public class WSSRPCException : ApplicationException
    {
        /// <summary>
        /// Url and ErrorCode stay null unless a constructor that takes them is used; WSSRPC sets
        /// neither.
        /// </summary>
        public string Url;
        public string ErrorCode;

        public WSSRPCException()
        {
        }
        public WSSRPCException(string message)
        : base(message)
        {
        }
        public WSSRPCException(string message, string errorCode, String url)
            : base(message)
        {
            Url = url;
            ErrorCode = errorCode;
        }
        public WSSRPCException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
        public WSSRPCException(string message, string url, Exception innerException)
            : base(message, innerException)
        {
            Url = url;
        }
        protected WSSRPCException(SerializationInfo serializationInfo, StreamingContext streamingContext)
            : base(serializationInfo, streamingContext)
        {
        }

    }
}
