/*
 * Carries a file name and a writable Cancel flag, which starts false.
 */
namespace kCura.Utility
{
    internal class OnProcessFileEvent
    {
        public string FileName;
        public bool Cancel;
        public OnProcessFileEvent(string fileNameValue)
        {
            this.FileName = fileNameValue;
        }
    }
}
