// Stand-in for the host's add-in contract (interop assembly Autodesk.Inventor.Interop, namespace Inventor):
// the interfaces an add-in implements and receives. No COM: the host example creates the add-in itself.
namespace Inventor
{
    public interface ApplicationAddInServer
    {
        void Activate(ApplicationAddInSite addInSiteObject, bool firstTime);
        void Deactivate();
        void ExecuteCommand(int commandID);
        object Automation { get; }
    }

    public interface ApplicationAddInSite
    {
        InventorServer InventorServer { get; }
    }

    public interface InventorServer
    {
    }

    public interface Application
    {
    }

    public partial interface Document
    {
        string DisplayName { get; set; }
        string FullFileName { get; }
    }
}
