// The results of the legacy Web API's asynchronous calls, which the completed-event delegates of
// CompletedEventHandlers.cs and ProxyProject1_*.cs carry; written like RetrieveAllAssignableInCaseCompletedEventArgs.
namespace Relativity.Transfer {
    using System;
    using System.ComponentModel;
    using System.Diagnostics;

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class IsAuditingEnabledCompletedEventArgs : AsyncCompletedEventArgs {

        /// <summary>
        /// The untyped result of the finished call. Result reads only element 0. The array is
        /// stored as given, not copied.
        /// </summary>
        private readonly object[] results;

        /// <summary>
        /// This constructor is internal, so only this assembly creates the object. The exception
        /// and cancelled flag go to the base class, which Result checks first.
        /// </summary>
        internal IsAuditingEnabledCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public bool Result {
            get {
                // Throws instead of returning when the call failed (a TargetInvocationException
                // wrapping Error) or was cancelled (an InvalidOperationException), so a failed
                // call never reaches the cast.
                this.RaiseExceptionIfNecessary();
                // Unboxing to bool throws InvalidCastException when element 0 holds another type,
                // and NullReferenceException when it is null. An empty array throws
                // IndexOutOfRangeException.
                return ((bool)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class IsImportEmailNotificationEnabledCompletedEventArgs : AsyncCompletedEventArgs {

        /// <summary>
        /// Holds the results array that the caller passed in. Only its first element is ever read.
        /// </summary>
        private readonly object[] results;

        internal IsImportEmailNotificationEnabledCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            // Keeps a reference to the caller's array, so later changes to that array show through
            // Result.
            this.results = results;
        }

        /// <remarks/>
        public bool Result {
            get {
                // Reading Result on a cancelled or failed call throws here, before any element of
                // the array is read.
                this.RaiseExceptionIfNecessary();
                // Unboxes element 0. A null element or a non-bool value throws instead of giving
                // false.
                return ((bool)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class LoggedInCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal LoggedInCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            // The array is stored as it arrives. It is not checked for null or length until Result
            // is read.
            this.results = results;
        }

        /// <remarks/>
        public bool Result {
            get {
                this.RaiseExceptionIfNecessary();
                // The same bool unboxing: only a boxed bool in slot 0 succeeds.
                return ((bool)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class LoginCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal LoginCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public bool Result {
            get {
                this.RaiseExceptionIfNecessary();
                // A null results array fails here with NullReferenceException, after the error and
                // cancel checks have passed.
                return ((bool)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class LoginWithAuthenticationTokenCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal LoginWithAuthenticationTokenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                // A reference cast: a null element gives a null string rather than throwing, but
                // any non-string value throws InvalidCastException.
                return ((string)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class PingCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal PingCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                // Callers must allow for null, because the string cast passes a null element
                // through.
                return ((string)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class ReadFileAsStringCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal ReadFileAsStringCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                // Element 0 is cast to string and returned unchanged. Any further elements in the
                // array are ignored.
                return ((string)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class ReceiveTextCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal ReceiveTextCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                // Raises the stored error or cancellation before this cast, so a string is
                // returned only for a call that completed normally.
                return ((string)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class RepositoryVolumeMaxCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal RepositoryVolumeMaxCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public int Result {
            get {
                this.RaiseExceptionIfNecessary();
                // Unboxing to int needs a boxed int exactly. For example, a boxed long in slot 0
                // throws InvalidCastException, and a null element throws NullReferenceException.
                return ((int)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class RetrieveCurrencySymbolCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal RetrieveCurrencySymbolCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                // A null element comes back as null, so an empty reply is not told apart from a
                // missing one here.
                return ((string)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class RetrieveRdcConfigurationCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal RetrieveRdcConfigurationCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public System.Data.DataSet Result {
            get {
                this.RaiseExceptionIfNecessary();
                // Returns the same DataSet instance that is held in the array, so changes made
                // through Result change that shared object.
                return ((System.Data.DataSet)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class RetrieveRelativityVersionCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal RetrieveRelativityVersionCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                // The string is cast and returned; it is not parsed.
                return ((string)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class ValidateBcpShareCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal ValidateBcpShareCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public bool Result {
            get {
                this.RaiseExceptionIfNecessary();
                // Unboxes slot 0 to bool after the error and cancel checks.
                return ((bool)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class ValidateSuccessfulLoginCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal ValidateSuccessfulLoginCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public bool Result {
            get {
                this.RaiseExceptionIfNecessary();
                // Throws rather than returning false when the call failed, so a caller cannot read
                // an error as a negative answer.
                return ((bool)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class FileFillCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal FileFillCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public IoResponse Result {
            get {
                this.RaiseExceptionIfNecessary();
                // A reference cast to IoResponse: null passes through, and any other type throws
                // InvalidCastException.
                return ((IoResponse)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class BeginFillCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal BeginFillCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public IoResponse Result {
            get {
                this.RaiseExceptionIfNecessary();
                // The same IoResponse cast as in the class above, after the base class has raised
                // any error or cancellation.
                return ((IoResponse)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class GenerateDistributedAuthenticationTokenCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal GenerateDistributedAuthenticationTokenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                // Returns element 0 as a string. If the call was cancelled, reading Result throws
                // InvalidOperationException.
                return ((string)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class GenerateAuthenticationTokenCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal GenerateAuthenticationTokenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                // Returns a string from element 0. A failed call throws TargetInvocationException,
                // whose InnerException is the call's error.
                return ((string)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class GetLatestAuthenticationTokenCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal GetLatestAuthenticationTokenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                // A null element yields null, so a caller should check the value before using it.
                return ((string)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class GetServerTimezoneOffsetCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal GetServerTimezoneOffsetCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public int Result {
            get {
                this.RaiseExceptionIfNecessary();
                // Returns the boxed int from slot 0 unchanged. It is not converted or scaled here.
                return ((int)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class GetRelativityUrlCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal GetRelativityUrlCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                // Cast to string once the stored error and cancel state allow it.
                return ((string)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class GetBcpShareSpaceReportCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal GetBcpShareSpaceReportCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public string[][] Result {
            get {
                this.RaiseExceptionIfNecessary();
                // Returns the jagged array from element 0 without copying it, so the caller and
                // the array share the same inner arrays.
                return ((string[][])(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class GetDefaultRepositorySpaceReportCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal GetDefaultRepositorySpaceReportCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public string[][] Result {
            get {
                this.RaiseExceptionIfNecessary();
                // The same string[][] cast: a null element gives null, and a one-dimensional
                // string[] throws InvalidCastException.
                return ((string[][])(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class GetInstanceInformationCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal GetInstanceInformationCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                // Returns element 0 as a string. Nothing is parsed, checked or trimmed here.
                return ((string)(this.results[0]));
            }
        }
    }

    /// <remarks/>
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class GetBcpSharePathCompletedEventArgs : AsyncCompletedEventArgs {

        private readonly object[] results;

        internal GetBcpSharePathCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <remarks/>
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                // Checks for an error or cancellation, then casts the first element of the stored
                // array to string.
                return ((string)(this.results[0]));
            }
        }
    }
}
