/*
 * Lets one rule run on a document. The rule's bare statements become the body of Main in a
 * generated class that implements IRuleInterface, and that wrapped text is what gets compiled.
 * Once compiled, the class's SetHost copies Document, ThisDoc and ThisDrawing from this host into
 * its own fields. Compiler line numbers count from the top of the wrapped text, so GetUserLineNum
 * takes off the header's line count to point back at the user's text. Compile messages go straight
 * on to the add-in.
 */
using Autodesk.iLogic.Interfaces;
using iLogic;
using Inventor;

namespace Autodesk.iLogic.Core
{
    /// <summary>
    /// The host one rule run gets: wraps the rule's statements into a class, maps compiled lines
    /// back to the user's lines, hands compile messages to the add-in, and gives the rule its
    /// document (ThisDocument in the rule) and 008's runtime objects over it (ThisDoc, ThisDrawing).
    /// </summary>
    internal class RuleHost : IRulesHost
    {
        /// <summary>
        /// Every part ends with a newline, so the header adds only whole lines and the user's text
        /// starts on a fresh line. Main can read the fields because SetHost fills them before Main
        /// is called.
        /// </summary>
        private const string Header =
            "Imports System\n" +
            "Imports System.Collections.Generic\n" +
            "Imports Microsoft.VisualBasic\n" +
            "Imports Inventor\n" +
            "Public Class ThisRule\n" +
            "Implements Autodesk.iLogic.Interfaces.IRuleInterface\n" +
            "Private ThisDocument As Inventor.Document\n" +
            "Private ThisDoc As Autodesk.iLogic.Interfaces.ICadDoc\n" +
            "Private ThisDrawing As Autodesk.iLogic.Interfaces.ICadDrawing\n" +
            "Public Sub SetHost(host As Autodesk.iLogic.Interfaces.IRulesHost) Implements Autodesk.iLogic.Interfaces.IRuleInterface.SetHost\n" +
            "ThisDocument = host.Document\n" +
            "ThisDoc = host.ThisDoc\n" +
            "ThisDrawing = host.ThisDrawing\n" +
            "End Sub\n" +
            "Public Sub RuleParametersInit() Implements Autodesk.iLogic.Interfaces.IRuleInterface.RuleParametersInit\n" +
            "End Sub\n" +
            "Public Sub RuleParametersOutput() Implements Autodesk.iLogic.Interfaces.IRuleInterface.RuleParametersOutput\n" +
            "End Sub\n" +
            "Public Sub Main() Implements Autodesk.iLogic.Interfaces.IRuleInterface.Main\n";
        /// <summary>
        /// The leading newline keeps End Sub off the user's last line when the rule text has no
        /// trailing newline.
        /// </summary>
        private const string Footer = "\nEnd Sub\nEnd Class\n";
        private static readonly int HeaderLines = Header.Split('\n').Length - 1;

        private readonly iLogicAddin m_addin;

        internal RuleHost(iLogicAddin addin, Document doc, InventorServer server)
        {
            m_addin = addin;
            Document = doc;
            ThisDoc = new Autodesk.iLogic.Runtime.CadDoc(doc, server);
            ThisDrawing = new Autodesk.iLogic.Runtime.CadDrawing(doc, server);
        }

        internal string WrapRule(string ruleText)
        {
            return Header + ruleText + Footer;
        }

        public Document Document { get; private set; }

        public ICadDoc ThisDoc { get; private set; }

        public ICadDrawing ThisDrawing { get; private set; }

        public IErrorList GetErrorList()
        {
            return null;
        }

        public string CompileErrorDialogTitle(string ruleName)
        {
            return "Rule Compile Errors in " + ruleName;
        }

        public int GetUserLineNum(int compiledLine)
        {
            return compiledLine - HeaderLines;
        }

        public bool ShowCompilerErrors
        {
            get { return true; }
        }

        public void SetCompilerMessages(string errors, string warnings, string title)
        {
            m_addin.ShowCompileErrors(errors, warnings, title);
        }
    }
}
