/*
 * Defines a cast-specific OutsideInException whose only constructor is the protected serialization
 * one, which leaves ErrorCode at 0 and ErrorDescription null.
 */
using System;
using System.Runtime.Serialization;

namespace OutsideIn
{
  [Serializable()]
  public class OutsideInCastException : OutsideInException
  {
    /// <summary>The constructor must be protected</summary>
    protected OutsideInCastException(SerializationInfo info, StreamingContext context) : base(info, context) { }
  }
}
