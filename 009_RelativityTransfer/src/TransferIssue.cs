using System;

namespace Relativity.Transfer
{
    /// <summary>
    /// Represents a base implementation of the <see cref="ITransferIssue"/> interface which contains
    /// additional members and functionality for more advanced use cases.
    /// </summary>
    public class TransferIssue : ITransferIssue, IEquatable<ITransferIssue>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TransferIssue"/> class.
        /// </summary>
        public TransferIssue()
        {
            this.Attributes = IssueAttributes.None;
            this.Code = 0;
            // A new issue defaults to the first of one allowed attempt and counts as retryable.
            this.MaxRetryAttempts = 1;
            this.Message = null;
            this.Path = null;
            this.RetryAttempt = 1;
            this.Timestamp = DateTime.Now;
            this.IsRetryable = true;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TransferIssue"/> class.
        /// </summary>
        /// <param name="issue">The path issue.</param>
        public TransferIssue(ITransferIssue issue)
        {
            if (issue == null)
            {
                throw new ArgumentNullException("issue");
            }

            this.Attributes = issue.Attributes;
            this.Code = issue.Code;
            this.Index = issue.Index;
            this.MaxRetryAttempts = issue.MaxRetryAttempts;
            this.Message = issue.Message;
            this.Path = issue.Path;
            this.RetryAttempt = issue.RetryAttempt;
            this.Timestamp = issue.Timestamp;
            this.IsRetryable = issue.IsRetryable;
        }

        #region ITransferIssue Members

        /// <inheritdoc />
        public IssueAttributes Attributes { get; set; }

        /// <inheritdoc />
        public int? Code { get; set; }

        /// <inheritdoc />
        public int Index { get; set; }

        /// <inheritdoc />
        public int MaxRetryAttempts { get; set; }

        /// <inheritdoc />
        public string Message { get; set; }

        /// <inheritdoc />
        public TransferPath Path { get; set; }

        /// <inheritdoc />
        public bool IsRetryable { get; set; }

        /// <inheritdoc />
        public int RetryAttempt { get; set; }

        /// <inheritdoc />
        public DateTime Timestamp { get; set; }

        #endregion ITransferIssue Members

        #region Equality Stuff

        /// <summary>
        /// Implements the ==.
        /// </summary>
        /// <param name="x">The parameter x.</param>
        /// <param name="y">The parameter y.</param>
        /// <returns>The result of the operator</returns>
        public static bool operator ==(TransferIssue x, TransferIssue y)
        {
            // Two nulls compare equal; a single null does not.
            if (ReferenceEquals(x, y))
            {
                return true;
            }

            if (x is null)
            {
                return false;
            }

            if (y is null)
            {
                return false;
            }

            // Equality ignores MaxRetryAttempts, RetryAttempt and Timestamp, so issues that differ
            // only by attempt count compare equal.
            return x.Code == y.Code &&
                   x.Index == y.Index &&
                   x.Message == y.Message &&
                   x.Path == y.Path &&
                   x.Attributes == y.Attributes &&
                   x.IsRetryable == y.IsRetryable;
        }

        /// <summary>
        /// Implements the !=.
        /// </summary>
        /// <param name="x">The parameter x.</param>
        /// <param name="y">The parameter y.</param>
        /// <returns>The result of the operator.</returns>
        public static bool operator !=(TransferIssue x, TransferIssue y)
        {
            return !(x == y);
        }

        /// <summary>
        /// Serves as a hash function for the particular type.
        /// </summary>
        /// <returns>
        /// A hash code for the current <see cref="T:System.Object" />.
        /// </returns>
        public override int GetHashCode()
        {
            unchecked
            {
                // The hash uses only the fields that equality compares, so equal issues produce
                // the same hash code when used as dictionary or set keys.
                var hashCode = this.Code.GetHashCode();
                hashCode = (hashCode * 397) ^ this.Index;
                hashCode = (hashCode * 397) ^ (this.Message != null ? this.Message.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (this.Path != null ? this.Path.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ this.Attributes.GetHashCode();
                hashCode = (hashCode * 397) ^ this.IsRetryable.GetHashCode();
                return hashCode;
            }
        }

        /// <summary>
        /// Determines whether the specified <see cref="System.Object" />, is equal to this instance.
        /// </summary>
        /// <param name="obj">The <see cref="System.Object" /> to compare with this instance.</param>
        /// <returns>
        ///   <c>true</c> if the specified <see cref="System.Object" /> is equal to this instance; otherwise, <c>false</c>.
        /// </returns>
        public override bool Equals(object obj)
        {
            // Any object that is not an ITransferIssue becomes null and compares unequal.
            return this.Equals(obj as ITransferIssue);
        }

        /// <summary>
        /// Determines whether the specified <see cref="T:Relativity.Transfer.ITransferIssue" />, is equal to this instance.
        /// </summary>
        /// <param name="other">The <see cref="TransferIssue" /> to compare with this instance.</param>
        /// <returns>
        ///   <c>true</c> if the specified <see cref="T:Relativity.Transfer.ITransferIssue" /> is equal to this instance; otherwise, <c>false</c>.
        /// </returns>
        public bool Equals(ITransferIssue other)
        {
            if (other is null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            // This compares against any ITransferIssue implementation, using the same fields as
            // the == operator.
            return this.Code == other.Code &&
                   this.Index == other.Index &&
                   this.Message == other.Message &&
                   this.Path == other.Path &&
                   this.Attributes == other.Attributes &&
                   this.IsRetryable == other.IsRetryable;
        }
        #endregion Equality Stuff
    }
}
