using System;

namespace Relativity.Services.DataContracts.DTOs.Support
{
    ///<summary>
    /// Defines attributes of a sample to create. You must supply one of the following: an existing sample token, the SamplingPercentage property, or the FixedSampleSize property
    ///</summary>
    public class SampleParameters
    {
        ///<summary>
        /// GUID token created for a subset of the original source documents. Optional. Supply a token only if you want to look at the same subset of documents that was previously sampled.
        ///</summary>
        public Guid ExistingToken { get; set; }

        ///<summary>
        /// Amount of error in the found percentage. Optional. Used as an input for the calculation to determine the sample size.
        ///</summary>
        public decimal MarginOfError { get; set; }

        ///<summary>
        /// Probable closeness of the sample to full review results. Optional. Used as an input for the calculation to determine the sample size.
        ///</summary>
        public decimal ConfidenceLevel { get; set; }

        ///<summary>
        /// Number for a size of the sample. Useful if you know the exact number of documents you want in the sample. Optional. You must supply a value for exactly one of the following properties: ExistingToken, SamplingPercentage, or FixedSampleSize.
        ///</summary>
        public int FixedSampleSize { get; set; }

        ///<summary>
        /// Percentage of the documents to create a sample. Optional. You must supply a value for exactly one of the following properties: ExistingToken, SamplingPercentage, or FixedSampleSize.
        ///</summary>
        public decimal SamplingPercentage { get; set; }
    }
}
