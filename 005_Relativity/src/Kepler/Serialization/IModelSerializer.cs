namespace Relativity.Kepler.Serialization
{
    /// <summary>
    /// Marks a model serializer; the models it handles are the type arguments of the
    /// IModelSerializer&lt;T&gt; interfaces it implements (see GetModelSerializerTypeArgs).
    /// </summary>
    public interface IModelSerializer
    {
    }

    /// <summary>
    /// This is the interface for model transformation methods that allow
    /// us to serialize and deserialize models.
    /// 
    /// It is typed for classes and always has converter methods that
    /// to and from an object that we will send over a network to the client
    /// or one we will receive from a client.
    /// </summary>
    /// <typeparam name="T">The type that will be returned in 
    /// TransformForDeserialize</typeparam>
    public interface IModelSerializer<T>
        : IModelSerializer
    {
        /// <summary> 
        /// Transforms a model typed to type T to be serialized
        /// </summary>
        /// <param name="model">The model.</param>
        /// <returns>An object that can be serialized.  Anonymous
        /// typed objects probably serialize a little better.</returns>
        object TransformForSerialize(T model);

        /// <summary>
        /// Transforms a model that needs to be deserialized to type T.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <returns>A model of the desired type.</returns>
        T TransformForDeserialize(object data);
    }
}
