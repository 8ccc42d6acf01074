namespace Relativity.Transfer
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Represents the exception that is thrown when there is an error with a transfer operation.
    /// </summary>
    [Serializable]
    public class TransferException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TransferException"/> class.
        /// </summary>
        public TransferException()
            : this(false)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TransferException"/> class.
        /// </summary>
        /// <param name="fatal">if set to <c>true</c> the exception is fatal.</param>
        public TransferException(bool fatal)
        {
            // The parameterless and message-only constructors route here or to the message
            // overload with Fatal set to false.
            this.Fatal = fatal;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TransferException"/> class with a specified error message.
        /// </summary>
        /// <param name="message">The message that describes the error.</param>
        /// <param name="fatal">if set to <c>true</c> the exception is fatal.</param>
        public TransferException(string message, bool fatal)
            : base(message)
        {
            this.Fatal = fatal;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TransferException"/> class with a specified error message.
        /// </summary>
        /// <param name="message">The message that describes the error.</param>
        public TransferException(string message)
            : this(message, false)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TransferException"/> class with a specified error message
        /// and a reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">The error message that explains the reason for the exception.</param>
        /// <param name="innerException">The exception that is the cause of the current exception, or a null reference
        /// if no inner exception is specified.</param>
        /// <param name="fatal">if set to <c>true</c> the exception is fatal.</param>
        public TransferException(string message, Exception innerException, bool fatal)
            : base(message, innerException)
        {
            this.Fatal = fatal;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TransferException"/> class with a specified error message
        /// and a reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">The error message that explains the reason for the exception.</param>
        /// <param name="innerException">The exception that is the cause of the current exception, or a null reference
        /// if no inner exception is specified.</param>
        public TransferException(string message, Exception innerException)
            : this(message, innerException, false)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TransferException"/> class with serialized data.
        /// </summary>
        /// <param name="info">The <see cref="SerializationInfo"/> that holds the serialized object data about
        /// the exception being thrown.</param>
        /// <param name="context">The <see cref="StreamingContext"/> that contains contextual information about the
        /// source or destination.</param>
        protected TransferException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Deserialization expects a "Fatal" entry, which GetObjectData always writes; a
            // payload without it makes GetBoolean throw.
            this.Fatal = info.GetBoolean("Fatal");
        }

        /// <summary>
        /// Gets a value indicating whether the exception was fatal.
        /// </summary>
        public bool Fatal { get; }

        /// <summary>
        /// When overridden in a derived class, sets the <see cref="SerializationInfo"></see> with information about
        /// the exception.
        /// </summary>
        /// <param name="info">The <see cref="SerializationInfo"/> that holds the serialized object data about
        /// the exception being thrown.</param>
        /// <param name="context">The <see cref="StreamingContext"/> that contains contextual information about the
        /// source or destination.</param>
        /// <exception cref="System.ArgumentNullException">info</exception>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            if (info == null)
            {
                throw new ArgumentNullException("info");
            }

            // The Fatal flag is written before the base data so it round-trips through the
            // serialization constructor.
            info.AddValue("Fatal", this.Fatal);
            base.GetObjectData(info, context);
        }
    }
}
