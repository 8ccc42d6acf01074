using System;
using System.Runtime.Serialization;

namespace OutsideIn
{
  /// <summary>A wrapper for when to many exceptions occurr since they are not catch or wrapped anywhere, any API call should safty return a OutsideIn Exception</summary>
  [Serializable()]
  public class OutsideInException : Exception
  {
    /// <summary>Default constructor</summary>
    public OutsideInException()
    {
    }

    /// <summary>Constructor with initial error description</summary>
    /// <param name="err">The initial error description</param>
    public OutsideInException(string err) : base(err)
    {
    }

    /// <summary>Constructor with initial error description and inner exception</summary>
    /// <param name="err">The initial error description</param>
    /// <param name="ex">The initial inner exception</param>
    public OutsideInException(string err, Exception ex) : base(err, ex)
    {
    }

    /// <summary>Constructor with inner exception and it's message as error descripion</summary>
    /// <param name="ex">The inner exception</param>
    public OutsideInException(Exception ex) : base(ex.Message, ex)
    {
    }

    /// <summary>
    /// The message and inner exception both come from the link exception, and its SDK error is kept
    /// for ErrorCode and ErrorDescription.
    /// </summary>
    internal OutsideInException(OILink.OILinkErrorCodeException OILinkExcept) : base(OILinkExcept.Message, OILinkExcept)
    {
      _OIError = OILinkExcept.getSccErr();
    }

    /// <summary>
    /// The message comes from ex, while err only feeds ErrorCode and ErrorDescription.
    /// </summary>
    internal OutsideInException(Exception ex, OILink.OILinkSccErr err) : base(ex.Message, ex)
    {
      _OIError = err;
    }

    /// <summary>Description of the Outside In error, or null when no error code is attached</summary>
    public string ErrorDescription
    {
      get
      {
        // Null when a public constructor was used, so callers get null here rather than an empty
        // string.
        if (_OIError == null)
          return null;
        else
          return _OIError.getDescription();
      }
    }

    /// <summary>Outside In Error code. Severity 0 indecate success, thus the exception wrapper should never used for such severity
    /// <br/>These Error codes are specific to the SDK, not to the library(s) used, so may be different between SDK versions
    /// </summary>
    public int ErrorCode
    {
      get
      {
        // Returns 0 when no code is attached, which cannot be told apart from an SDK code of 0.
        if (_OIError == null)
          return 0;
        else
          return _OIError.getId();
      }
    }

    /// <summary>
    /// Only the internal constructors set this. It stays null for every public constructor.
    /// </summary>
    private OILink.OILinkSccErr _OIError;

    /// <summary>Implement serialization for C#</summary>
    protected OutsideInException(SerializationInfo info, StreamingContext context) : base(info, context) { }
  }
}
