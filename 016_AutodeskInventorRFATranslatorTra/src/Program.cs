    /*
     * Runs as a helper process that reads Inventor export data from shared memory, builds and
     * exports a Revit document through a hosted Revit server, and writes the outcome back to the
     * same shared memory. Main registers the assembly resolver for the directory given as its
     * second argument, then CreateFile opens the memory-mapped share named by the first argument
     * and reads the InvokerWrite segment. CreateFileWithRevitServer chooses a creator and exporter
     * pair from the export settings and runs creation, then export. Its finally block writes the
     * status, errors and finished objects to the RevitWrite segment. Exceptions that reach
     * CreateFile are caught and not rethrown.
     */
    using System;

    using System.Collections.Generic;
    using System.Security;
    using Autodesk.Revit.DB;
    using Autodesk.Revit.ApplicationServices;
    using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators;
    using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
    using Autodesk.Inventor.RFATranslator.Translate.Component;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer
{
    using Inventor.RFATranslator.Translate.Component.ShareMemory;
    using System.Runtime.ExceptionServices;
    using Autodesk.Inventor.RFATranslator.Translate.Component.Log;
    using Autodesk.Inventor.RFATranslator.Translate.Component.Utils;

    class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            // Both arguments are required: args[0] names the memory-mapped share and args[1] is
            // the directory that BIMResolver searches for assemblies.
            if(args.Length < 2)
                throw new ApplicationException("Usage: RFATranslator.Translate.RevitServer.exe <Memoery Mapped File GUID>.");

            // 2nd argument is BIM360 dir
            using (new BIMResolver(args[1]))
            {
                // Runs inside the using block so that assemblies first needed during creation and
                // export can be loaded from the resolver directory; the resolver is unhooked only
                // after CreateFile returns.
                CreateFile(args[0]);
            }
        }

        /// <summary>
        /// This attribute lets the catch below also receive corrupted-state exceptions such as
        /// access violations, so they end this method instead of escaping it.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        static void CreateFile(string memoryId)
        {
            // These are declared before the try so that a failure in any step leaves the locals in
            // a known state; the log writer exists even if opening the share fails.
            CreatorLogWriter logWriter = new CreatorLogWriter();
            InventorSharedData invData = null;
            MemoryMapShare shareMemory = null;
            try
            {
                shareMemory = new MemoryMapShare(memoryId);
                // Reads the segment written by the invoking side. If this throws,
                // CreateFileWithRevitServer never runs and no result is written back.
                shareMemory.ReadData<InventorSharedData>(MemoryMapShare.SegmentIndex.InvokerWrite, out invData);
                // The log writer is given the share before any Revit work begins, so errors logged
                // during creation can use it.
                logWriter.SetSharedMemoryObject(shareMemory);
                CreateFileWithRevitServer(invData, shareMemory, logWriter);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Any exception is rethrown to CreateFile after the finally block has already written
        /// results, so the shared memory still receives an E_RUN_FAIL status and the collected
        /// errors.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        static void CreateFileWithRevitServer(InventorSharedData invData, MemoryMapShare shareMemory, CreatorLogWriter logWriter)
        {
            // Starts as a failure; only the exporter reports success.
            RevitSharedData.RevitRunningStatus runningStatus = RevitSharedData.RevitRunningStatus.E_RUN_FAIL;

            string applicationName = invData.InventorApplicationName;
            string applicationVersion = invData.InventorDisplayVersion;
            // Unmapped Inventor languages fall back to English_USA; see GetRevitLanguageType.
            LanguageType language = GetRevitLanguageType(invData.InventorLanguageType);

            // The server is disposed when this block exits, after the application it hands out has
            // been disposed at the end of the inner using.
            using (RevitServer revitServer = new RevitServer
            {
                ClientApplicationName = applicationName,
                ClientApplicationVersion = applicationVersion,
                PreferredLanguage = language
            })
                
            {
                try
                {
                    using (Autodesk.Revit.ApplicationServices.Application app = revitServer.Application)
                    {
                        // Templates are chosen from the mapped Revit language and the Inventor
                        // display unit.
                        RevitTemplateManager templateManager = new RevitTemplateManager(app, language, invData.InventorDisplayUnit);
                        // Settings
                        RevitExportSettings createSettings = invData.ExportSettings;
                        Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators.IDocumentCreator documentCreator = null;
                        Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators.IDocumentExporter documentExporter = null;
                        // The creator normally gets the same settings as the exporter; only the
                        // derived-substitute IFC branch replaces them.
                        RevitExportSettings executeSettings = createSettings;

                        // RFA settings with DraftDerivedSubstitutedRFA use the derived-substitute
                        // creator, and any other RFA method uses RFADocumentCreator; both write
                        // through RFADocumentExporter. IFC settings with
                        // CustomDerivedSubstitutedIFC use the derived-substitute creator, and any
                        // other IFC method uses JALRANIXDocumentCreator; both export through
                        // IFCDocumentExporter with a FamilyToRVTAdapter. Any other format is
                        // handled like plain RFA.
                        switch (createSettings.RevitFileFormat)
                        {
                            case RevitExportSettings.RevitFileFormatType.RevitFormat_RFA:
                                // The as-cast relies on the settings object's runtime type
                                // matching RevitFileFormat; on a mismatch it yields null, reading
                                // ExportMethod throws, and the catch below rethrows after
                                // suppressing the server's finalization.
                                RFAExportSettings.RFAExportMethod rfaExportMethod = (createSettings as RFAExportSettings).ExportMethod;
                                if (rfaExportMethod == RFAExportSettings.RFAExportMethod.DraftDerivedSubstitutedRFA)
                                {
                                    documentCreator = new DerivedSubstituteRFADocuemntCreator(app, templateManager, logWriter);
                                    documentExporter = new RFADocumentExporter(app);
                                }
                                else
                                {
                                    documentCreator = new RFADocumentCreator(app, templateManager, logWriter);
                                    documentExporter = new RFADocumentExporter(app);
                                }
                                break;
                            case RevitExportSettings.RevitFileFormatType.RevitFormat_IFC:
                                IFCExportSettings.IFCExportMethod ifcExportMethod = (createSettings as IFCExportSettings).ExportMethod;
                                if (ifcExportMethod == IFCExportSettings.IFCExportMethod.CustomDerivedSubstitutedIFC)
                                {
                                    documentCreator = new DerivedSubstituteRFADocuemntCreator(app, templateManager, logWriter);
                                    DerivedSubstituteIFCExportSettings ifcSettings = createSettings as DerivedSubstituteIFCExportSettings;
                                    // The derived-substitute creator is given RFA-style settings
                                    // copied from the IFC settings' Data and template filename,
                                    // while the exporter below still receives the original IFC
                                    // settings.
                                    executeSettings = new DerivedSubstituteRFAExportSettings {Data = ifcSettings.Data, CustomFamilyTemplateFilenname = ifcSettings.CustomFamilyTemplateFilenname};
                                    documentExporter = new IFCDocumentExporter(new FamilyToRVTAdapter(app, templateManager, logWriter));
                                }
                                else
                                {
                                    documentCreator = new JALRANIXDocumentCreator(app, logWriter);
                                    documentExporter = new IFCDocumentExporter(new FamilyToRVTAdapter(app, templateManager, logWriter));
                                }
                                break;
                            default:
                                documentCreator = new RFADocumentCreator(app, templateManager, logWriter);
                                documentExporter = new RFADocumentExporter(app);
                                break;
                        }

                        Document revitDoc = documentCreator.Create(executeSettings);
                        // Export is the only step that can overwrite runningStatus; if Create
                        // throws, the status stays E_RUN_FAIL.
                        documentExporter.Export(revitDoc, createSettings, out runningStatus);
                    }
                }
                catch (Exception)
                {
                    // Called before rethrowing, so the server is disposed by the using block with
                    // this call already made; throw; keeps the original stack trace.
                    revitServer._SuppressRevitServerFinalize();
                    throw;
                }
                finally
                {
                    if (shareMemory != null)
                    {
                        // Reports the status and the log writer's errors and finished objects on
                        // both success and failure, so the invoking side sees an outcome even when
                        // the translation throws.
                        RevitSharedData sharedData = new RevitSharedData();
                        sharedData.RunningStatus = runningStatus;
                        sharedData.Errors = logWriter.GetErrorLists();
                        sharedData.ObjectsFinishedCreating = logWriter.GetObjectsFinishedCreating();
                        shareMemory.WriteData<RevitSharedData>(MemoryMapShare.SegmentIndex.RevitWrite, sharedData);
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds the 15-entry table on each call and looks up the Inventor code. For example,
        /// fra maps to French and ptb to Brazilian_Portuguese; any code missing from the table
        /// returns English_USA instead of throwing.
        /// </summary>
        private static LanguageType GetRevitLanguageType(InventorSharedData.LanguageType invLanguageType)
        {
            LanguageType revitLanguageType;
            Dictionary<InventorSharedData.LanguageType, LanguageType> map = new Dictionary<InventorSharedData.LanguageType, LanguageType>
            {
                { InventorSharedData.LanguageType.enu, LanguageType.English_USA },
                { InventorSharedData.LanguageType.deu, LanguageType.German },                  
                { InventorSharedData.LanguageType.esn, LanguageType.Spanish },
                { InventorSharedData.LanguageType.fra, LanguageType.French },
                { InventorSharedData.LanguageType.ita, LanguageType.Italian },
                { InventorSharedData.LanguageType.jpn, LanguageType.Japanese },
                { InventorSharedData.LanguageType.kor, LanguageType.Korean },
                { InventorSharedData.LanguageType.ptb, LanguageType.Brazilian_Portuguese },
                { InventorSharedData.LanguageType.rus, LanguageType.Russian },
                { InventorSharedData.LanguageType.chs, LanguageType.Chinese_Simplified },
                { InventorSharedData.LanguageType.cht, LanguageType.Chinese_Traditional },
                { InventorSharedData.LanguageType.csy, LanguageType.Czech },
                { InventorSharedData.LanguageType.plk, LanguageType.Polish },
                { InventorSharedData.LanguageType.huh, LanguageType.Hungarian },
                { InventorSharedData.LanguageType.nld, LanguageType.Dutch }
            };

            if (map.TryGetValue(invLanguageType, out revitLanguageType))
            {
                return revitLanguageType;
            }
            else
            {
                return LanguageType.English_USA;
            }
        }
    }
}
