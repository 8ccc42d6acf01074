namespace Fentaza.EDRMExporter
{
    /// <summary>
    /// The kind of archive an EDRMRoot writes: its file name, load files and metadata.
    /// </summary>
    public enum EDRMVersion
    {
        /// <summary>A logical image (".nli"): XML contents, hashes and image metadata.</summary>
        Undefined,
        /// <summary>A logical image with a Concordance .dat load file beside it.</summary>
        NuixLogicalImage_Concordance,
        /// <summary>An EDRM XML archive (".edrm.zip") with loadfile.xml.</summary>
        EDRM_XML,
        /// <summary>A zip with a Concordance loadfile.dat.</summary>
        Concordance,
        /// <summary>The EDRM 1.05 logical image: the same ".nli" that Undefined writes.</summary>
        EDRM_V1_05 = Undefined
    }
}
