namespace Autodesk.iLogic.Plugin.Resources
{
    /// <summary>
    /// The add-in's messages, read from ExceptionMsgs.resx.
    /// </summary>
    internal class ExceptionMsgs
    {
        private static readonly global::System.Resources.ResourceManager resourceMan =
            new global::System.Resources.ResourceManager("Autodesk.iLogic.Plugin.Resources.ExceptionMsgs", typeof(ExceptionMsgs).Assembly);

        /// <summary>
        ///   Looks up a localized string similar to {0} is not available in this add-in.
        /// </summary>
        internal static string FunctionNotImplemented
        {
            get { return resourceMan.GetString("FunctionNotImplemented"); }
        }
    }
}
