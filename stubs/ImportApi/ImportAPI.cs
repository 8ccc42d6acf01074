// Stand-in for the import library's entry class kCura.Relativity.ImportAPI.ImportAPI (the library
// can't be had): it holds the connection (a file: URL naming a workspace store on this machine, and
// the credentials) and hands out the two import jobs RelativityClient runs.
using kCura.Relativity.DataReaderClient;

namespace kCura.Relativity.ImportAPI
{
    public class ImportAPI
    {
        private readonly string userName;
        private readonly string password;
        private readonly string webServiceUrl;

        public ImportAPI(string userName, string password, string webServiceUrl)
        {
            this.userName = userName;
            this.password = password;
            this.webServiceUrl = webServiceUrl;
        }

        /// <summary>Signs in with a bearer token in place of a user name and password.</summary>
        public static ImportAPI CreateByBearerToken(string webServiceUrl, string bearerToken)
        {
            return new ImportAPI("bearer", bearerToken, webServiceUrl);
        }

        public ImportBulkArtifactJob NewNativeDocumentImportJob()
        {
            var job = new ImportBulkArtifactJob();
            SignIn(job.Settings);
            return job;
        }

        public ImageImportBulkArtifactJob NewImageImportJob()
        {
            var job = new ImageImportBulkArtifactJob();
            SignIn(job.Settings);
            return job;
        }

        private void SignIn(ImportSettingsBase settings)
        {
            settings.WebServiceURL = webServiceUrl;
            settings.RelativityUsername = userName;
            settings.RelativityPassword = password;
        }
    }
}
