namespace Autodesk.iLogic.Runtime
{
}
