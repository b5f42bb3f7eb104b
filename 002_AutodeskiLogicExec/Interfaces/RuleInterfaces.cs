namespace Autodesk.iLogic.Interfaces
{
    /// <summary>
    /// Where a compiled source came from: the rule itself, an external file, or another rule.
    /// </summary>
    public enum RuleSourceType
    {
        Main,
        ExternalFile,
        VbExternal,
    }

    /// <summary>
    /// The host's list of compile errors and warnings.
    /// </summary>
    public interface IErrorList
    {
        void SetSource(RuleSourceType sourceType, string sourceName);
        void AddErrorMessage(int line, int column, bool isWarning, string errorNumber, string errorText);
    }

    /// <summary>
    /// What the engine asks of the program that runs a rule, and what the rule gets from it.
    /// </summary>
    public interface IRulesHost
    {
        IErrorList GetErrorList();
        string CompileErrorDialogTitle(string ruleName);
        /// <summary>Maps a line of the compiled text to the line the user wrote.</summary>
        int GetUserLineNum(int compiledLine);
        bool ShowCompilerErrors { get; }
        void SetCompilerMessages(string errors, string warnings, string title);
        /// <summary>The document the rule runs on.</summary>
        Inventor.Document Document { get; }
        /// <summary>ThisDoc of the rule: the runtime object over the document.</summary>
        ICadDoc ThisDoc { get; }
        /// <summary>ThisDrawing of the rule: the runtime object over the drawing document.</summary>
        ICadDrawing ThisDrawing { get; }
    }

    /// <summary>
    /// Implemented by the class that a compiled rule holds; the engine calls these in this order.
    /// </summary>
    public interface IRuleInterface
    {
        void SetHost(IRulesHost host);
        void RuleParametersInit();
        void Main();
        void RuleParametersOutput();
    }

    /// <summary>
    /// A form that rule code opens.
    /// </summary>
    public interface IiLogicForm
    {
    }
}
