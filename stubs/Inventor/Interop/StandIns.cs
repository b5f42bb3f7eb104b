// Stand-in for the host program's objects (namespace Inventor): plain in-memory objects that hold the
// state the calls build. The host example and the tests create them in place of the running host.
namespace Inventor
{
    public partial class StandInServer : InventorServer
    {
    }

    public class StandInAddInSite : ApplicationAddInSite
    {
        public StandInAddInSite(InventorServer server)
        {
            InventorServer = server;
        }

        public InventorServer InventorServer { get; private set; }
    }

    public partial class StandInDocument : Document
    {
        public StandInDocument(string fullFileName)
        {
            FullFileName = fullFileName;
            DisplayName = System.IO.Path.GetFileName(fullFileName);
        }

        public string DisplayName { get; set; }
        public string FullFileName { get; private set; }
    }
}
