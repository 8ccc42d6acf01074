namespace Relativity.Services.Interfaces.Shared
{
using System;

/// <summary>
/// A value the caller may not be allowed to see: when Secured is true, Value is left empty.
/// </summary>
[Serializable]
    public class Securable<T>
    {
        public Securable()
        { }

        public Securable(T value)
        {
            this.Value = value;
        }

        public bool Secured { get; set; }

        public T Value { get; set; }

        public static implicit operator Securable<T>(T value)
        {
            return new Securable<T>(value);
        }
    }
}
