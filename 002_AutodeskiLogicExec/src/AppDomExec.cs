/*
 * Compiles and runs rule code inside a given AppDomain by filling a fresh AppDomExec with the
 * inputs and passing one of its methods to AppDomain.DoCallBack. Results come back through domain
 * data rather than return values: "CurrentAssem" holds the compiled assembly's full name and
 * "ErrorLine" the first error line. Running a rule finds the loaded assembly with that exact full
 * name, creates the first type implementing IRuleInterface, and calls the rule's methods in a
 * fixed order.
 */
using System;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.IO;
using System.Globalization;
using System.Reflection;
using System.Text;
using Autodesk.iLogic.Interfaces;

namespace Autodesk.iLogic.Exec
{
    [Serializable]
    public partial class AppDomExec
    {
        /// <summary>
        /// Rule name given to HostInterface.CompileErrorDialogTitle to build the header of the
        /// compiler error text.
        /// </summary>
        public string CodeName { get; private set; }

        public string CodeText{ get; private set; }

        /// <summary>
        /// Full assembly name, as returned by CompileCodeInOtherDomain, that ExecCodeHere compares
        /// with each loaded assembly's FullName using an exact, case-sensitive match.
        /// </summary>
        public string AssemblyName { get; private set; }

        public IRulesHost HostInterface { get; set; } 

        private string m_parentAssemDir;

        private bool m_checkUnsafeCode = false;

        // Compile the rule in another AppDomain.
        public string CompileCodeInOtherDomain(AppDomain otherDomain, string codeName, string codeText, bool checkUnsafeCode)
        {
            // The compiler uses the directory of the parent exe assembly as a search location.
            //  This code might usually be the revit.exe, which is in the main Revit directory,  
            //  but not when another domain is being used, in which case C:\WINDOWS\system32 is used.
            // So we set the directory explicitly here.
            string assemLoc = GetType().Assembly.Location;
            m_parentAssemDir = Path.GetDirectoryName(assemLoc);
            m_checkUnsafeCode = checkUnsafeCode;

            // First let's put the compile data in our AppDomExec object.
            AppDomExec appDomExecObj = new AppDomExec(); 
            // The callback runs on this new object, so every input CompileCodeHere needs must be
            // copied onto it before DoCallBack; values left only on this instance are not visible
            // to the callback.
            appDomExecObj.CodeName = codeName;
            appDomExecObj.CodeText = codeText;
            appDomExecObj.HostInterface = this.HostInterface;
            appDomExecObj.m_parentAssemDir = m_parentAssemDir;
            appDomExecObj.m_checkUnsafeCode = m_checkUnsafeCode;
            otherDomain.DoCallBack(appDomExecObj.CompileCodeHere);

            // The name of the compiled assembly is stored in the domain data.
            return otherDomain.GetData("CurrentAssem").ToString();
        }

        // Execute code in an AppDomain.
        public void ExecCodeInOtherDomain(AppDomain otherDomain, string assemName)
        {
            // An empty name, as stored by RegisterAssembly for a null assembly, means there is
            // nothing to execute.
            if( string.IsNullOrEmpty(assemName))
                return;
            AppDomExec appDomExecObj = new AppDomExec();
            appDomExecObj.HostInterface = this.HostInterface;
            appDomExecObj.AssemblyName = assemName;
            otherDomain.DoCallBack(appDomExecObj.ExecCodeHere);
        }

        /// <summary>
        /// Builds separate error and warning texts, maps each message to a user line number, adds
        /// each to the host error list when there is one, and stores the first error's line under
        /// "ErrorLine" in curDomain; it then either passes the texts to the host or throws
        /// FormatException with the error text, and in that case the warnings are dropped.
        /// </summary>
        private void ProcessCompilerErrors(CompilerResults results, List<string> externSourceFiles, List<string> externRuleNames, AppDomain curDomain)
        {
            IErrorList errList = HostInterface.GetErrorList();
            // Without external sources srcType stays Main, so every message goes through
            // GetUserLineNum.
            bool haveExterns = externSourceFiles.Count > 0 || externRuleNames.Count > 0;
            string srcName = string.Empty;
            RuleSourceType srcType = RuleSourceType.Main;

            StringBuilder errMsg = new StringBuilder();
            StringBuilder warnMsg = new StringBuilder();

            string msgHeader = HostInterface.CompileErrorDialogTitle(this.CodeName);

            int errorLinesStored = 0;
            errMsg.AppendLine(msgHeader).AppendLine();
            foreach (CompilerError compErr in results.Errors)
            {
                if (haveExterns)
                {
                    // The compiler file name carries a source number, for example "x.2.vb" gives
                    // 2; with 2 external files and 3 external rules, 2 maps to the second file, 4
                    // to the first rule, and 0 to Main with an empty name.
                    srcName = ExternalSources.GetSourceName(
                        ExternalSources.GetSourceFileNumber(compErr.FileName),
                        externSourceFiles, externRuleNames, ref srcType);
                    if (errList != null)
                        errList.SetSource(srcType, srcName);
                }
                int userErrLine = 0;
                // Only Main-source lines are mapped by the host; lines in external sources are
                // used as the compiler reports them.
                if (srcType == RuleSourceType.Main)
                {
                    userErrLine = HostInterface.GetUserLineNum(compErr.Line);
                }
                else
                {
                    userErrLine = compErr.Line;
                }
                if( !compErr.IsWarning)
                {
                    errMsg.AppendLine(string.Format(CultureInfo.CurrentCulture,
                        Properties.Resources.ErrorOnLine_Format, userErrLine, compErr.ErrorText));
                }
                else
                {
                    warnMsg.AppendLine(string.Format(CultureInfo.CurrentCulture,
                        Properties.Resources.WarningOnLine_Format, userErrLine, compErr.ErrorText));
                }
                if (errList != null)
                    errList.AddErrorMessage(userErrLine, compErr.Column, compErr.IsWarning, compErr.ErrorNumber, compErr.ErrorText);
                // Only the first error, not a warning, sets ErrorLine; later errors do not
                // overwrite it.
                if (errorLinesStored == 0 && !compErr.IsWarning)
                {
                    curDomain.SetData("ErrorLine", userErrLine);
                    errorLinesStored++;
                }
            }
            if (HostInterface.ShowCompilerErrors)
            {
                HostInterface.SetCompilerMessages(errMsg.ToString(), warnMsg.ToString(), msgHeader);
            }
            else
                throw new FormatException(errMsg.ToString());
        }

        // Execute the rule after it is registered in AppDomain.CurrentDomain.
        public void ExecCodeHere()
        {
            // Find the assembly from the AssemblyName.
            Assembly containingAssem = null;
            foreach (Assembly testAssem in AppDomain.CurrentDomain.GetAssemblies())
            {
                if (testAssem.FullName == AssemblyName)
                {
                    containingAssem = testAssem;
                    break;
                }
            }
            if (containingAssem == null)
                return;  // No assembly.
            ExecRuleInAssembly(containingAssem);
        }

        /// <summary>
        /// Records the compiled assembly for the calling domain: it stores its full name, resets
        /// ErrorLine to 0 and adds one to the DLL count, which starts from 0 when unset because
        /// GetData returns default(int); a null assembly only stores an empty name.
        /// </summary>
        private static void RegisterAssembly(Assembly assem)
        {
            AppDomain curDom = AppDomain.CurrentDomain;
            if (assem == null)
            {
                curDom.SetData("CurrentAssem", string.Empty);
                return;
            }
            curDom.SetData("CurrentAssem", assem.FullName);
            curDom.SetData("ErrorLine", 0);

            int currentCount = OurDomainManager.GetData<int>(curDom, OurDomainManager.DllCountPropertyName);
            curDom.SetData(OurDomainManager.DllCountPropertyName, currentCount + 1);
        }

        /// <summary>
        /// SetHost must come before RuleParametersInit, then Main, then RuleParametersOutput; if
        /// Main throws, the output step is skipped. Without a matching type nothing runs and
        /// nothing is reported.
        /// </summary>
        public void ExecRuleInAssembly(Assembly assem)
        {
            object objInst = CreateObjectWithInterface(assem, "IRuleInterface");
            if (objInst == null)
                return;
            IRuleInterface rule = (IRuleInterface)objInst;
            rule.SetHost(HostInterface);                    
            rule.RuleParametersInit();
            rule.Main();
            rule.RuleParametersOutput();
        }

        /// <summary>
        /// GetInterface is called with ignoreCase true and matches the simple interface name; the
        /// first type in GetTypes order wins and is created through its public parameterless
        /// constructor.
        /// </summary>
        public static object CreateObjectWithInterface(Assembly a, string interfaceName)
        {
            foreach (Type testType in a.GetTypes())
            {
                if (testType.GetInterface(interfaceName, true) != null)
                {
                    return a.CreateInstance(testType.FullName);
                }
            }
            return null;
        }
    }
}
