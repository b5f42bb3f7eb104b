/*
 * Callback contract taking a class's short and full name, and a field's name with a flag named
 * readonlyA.
 */
namespace Autodesk.iLogic.Exec
{
    public interface IClassesReceiver
    {
        void StartClass(string name, string fullName);
        void AddField(string name, bool readonlyA);
    }
}
