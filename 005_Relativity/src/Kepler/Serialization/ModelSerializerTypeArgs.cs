/*
 * Plain pair of settable Type values: a model type and a media format type.
 */
using System;

namespace Relativity.Kepler.Serialization
{
	public class ModelSerializerTypeArgs
	{
		public Type ModelType { get; set; }
		public Type MediaFormatType { get; set; }
	}
}
