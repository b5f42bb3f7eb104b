/*
 * Runs one translation request for an external caller. It reads the request from a shared memory
 * segment named by the first argument and starts a UI-less Revit session with the caller's name,
 * version and language. It then picks a document creator and exporter from the requested file
 * format and export method, creates the document and exports it. The status, errors and finished
 * objects are written back to a second segment of the same shared memory. This report is the
 * caller's only result, because every exception ends in CreateFile's empty catch.
 */
using System;
using System.Collections.Generic;
using Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using System.Runtime.ExceptionServices;
using RevitAPI = Autodesk.Revit.ApplicationServices.Application;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer
{
    class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            // args[0] names the shared memory and args[1] is the assembly directory; with fewer
            // than two arguments nothing is read or written.
            if (args.Length < 2)
            {
                throw new ApplicationException("Usage: RFATranslator.Translate.RevitServer.exe <Memoery Mapped File GUID>.");
            }

            // The resolver is in place before CreateFile runs and is removed when it returns, so
            // assemblies first needed during translation can be loaded from args[1].
            using (BIMResolver resolver = new BIMResolver(args[1]))
            {
                CreateFile(args[0]);
            }
        }

        /// <summary>
        /// The attribute lets the catch in this method also receive corrupted-state exceptions such
        /// as access violations, which would otherwise end the process.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        private static void CreateFile(String memoryId)
        {
            CreatorLogWriter logWriter = new CreatorLogWriter();
            MemoryMapShare shareMemory = null;
            try
            {
                shareMemory = new MemoryMapShare(memoryId);
                InventorSharedData invData;
                // The request is read before the log writer is bound to the shared memory; if this
                // read throws, no report is written at all.
                shareMemory.ReadData<InventorSharedData>(MemoryMapShare.SegmentIndex.InventorData, out invData);
                logWriter.SetSharedMemoryObject(shareMemory);
                // Exceptions rethrown from here are discarded by the catch below, so Main returns
                // normally even when translation fails.
                CreateFileWithRevitServer(invData, shareMemory, logWriter);
            }

            catch (Exception)
            { 
                // Do nothing here.
            }
        }

        [HandleProcessCorruptedStateExceptions]
        private static void CreateFileWithRevitServer(InventorSharedData invData, MemoryMapShare shareMemory, CreatorLogWriter logWriter)
        {
            // Stays E_RUN_FAIL unless Export assigns it, so the report in the finally block shows
            // failure for any throw before export.
            RevitSharedData.RevitRunningStatus status = RevitSharedData.RevitRunningStatus.E_RUN_FAIL;

            string invAplName = invData.InventorApplicationName;
            string invAplVersion = invData.InventorDisplayVersion;
            Autodesk.Revit.ApplicationServices.LanguageType preferredLanguage = GetRevitLanguageType(invData.InventorLanguageType);

            // The properties are set in the initializer because the first read of Application
            // throws if the name or version is empty.
            using (RevitServer revitServer =
                new RevitServer() {
                        ClientApplicationName = invAplName, 
                        ClientApplicationVersion = invAplVersion, 
                        PreferredLanguage = preferredLanguage})
            {
                try
                {
                    // Reading Application starts the Revit product; this using disposes the
                    // application object before the outer using exits and disposes the product.
                    using (RevitAPI revitApp = revitServer.Application) 
                    {
                        RevitTemplateManager revitTemplateMgr = new RevitTemplateManager(revitApp, preferredLanguage, invData.InventorDisplayUnit);
                        RevitExportSettings exportSettings = invData.ExportSettings;
                        IDocumentCreator creator = null;
                        IDocumentExporter exporter = null;

                        // The creator gets rEportSettings and the exporter gets exportSettings;
                        // they differ only in the derived-substitute IFC case below.
                        RevitExportSettings rEportSettings = exportSettings;
                        switch (exportSettings.RevitFileFormat)
                        {
                            case RevitExportSettings.RevitFileFormatType.E_RFA:
                                // The format value implies the settings' runtime type: for E_RFA
                                // it must be an RFAExportSettings, otherwise the as-cast yields
                                // null and reading ExportMethod throws.
                                if ((exportSettings as RFAExportSettings).ExportMethod == RFAExportSettings.RFAExportMethod.E_DERIVED_SUBSTITIUTE)
                                {
                                    creator = new DerivedSubstituteRFADocuemntCreator(revitApp, revitTemplateMgr, logWriter);
                                    exporter = new RFADocumentExporter(revitApp);
                                }
                                else // E_UNDERIVED_DIRECT 
                                {
                                    creator = new RFADocumentCreator(revitApp, revitTemplateMgr, logWriter);
                                    exporter = new RFADocumentExporter(revitApp);
                                }
                                break;
                            case RevitExportSettings.RevitFileFormatType.E_IFC:
                                if ((exportSettings as IFCExportSettings).ExportMethod == IFCExportSettings.IFCExportMethod.E_DERIVED_SUBSTITIUTE)
                                {
                                    creator = new DerivedSubstituteRFADocuemntCreator(revitApp, revitTemplateMgr, logWriter);
                                    // The same creator as in the RFA derived-substitute case is
                                    // used, so it is handed RFA-style settings carrying the IFC
                                    // settings' Data and family template file name. The exporter
                                    // still receives the original IFC settings. This path needs
                                    // exportSettings to be a DerivedSubstituteIFCExportSettings.
                                    var derivedIFCExportSettings = exportSettings as DerivedSubstituteIFCExportSettings;
                                    rEportSettings = new DerivedSubstituteRFAExportSettings()
                                    {
                                        Data = derivedIFCExportSettings.Data,
                                        CustomFamilyTemplateFilenname = derivedIFCExportSettings.CustomFamilyTemplateFilenname
                                    };
                                    exporter = new IFCDocumentExporter(new FamilyToRVTAdapter(revitApp, revitTemplateMgr, logWriter));
                                }
                                else 
                                {
                                    // The other IFC method uses JALRANIXDocumentCreator, which
                                    // takes no template manager.
                                    creator = new JALRANIXDocumentCreator(revitApp, logWriter);
                                    exporter = new IFCDocumentExporter(new FamilyToRVTAdapter(revitApp, revitTemplateMgr, logWriter));
                                }
                                break;
                            // Any other format value falls back to the underived direct RFA pair.
                            default:
                                creator = new RFADocumentCreator(revitApp, revitTemplateMgr, logWriter);
                                exporter = new RFADocumentExporter(revitApp);
                                break;
                        }

                        // Creation and export run in this order on the same Revit session; an
                        // exception from either skips the rest and goes to the catch below.
                        var doc = creator.Create(rEportSettings);
                        exporter.Export(doc, exportSettings, out status);
                    }
                }
                catch (Exception)
                {
                    // Finalization of the product is suppressed before rethrowing; the finally
                    // block still writes the report, and the using still calls Dispose afterwards.
                    revitServer._SuppressRevitServerFinalize();
                    throw;
                }
                finally
                {
                    // Runs on both success and failure, before revitServer is disposed, so the
                    // report holds the final status and everything the log writer collected.
                    if (shareMemory != null)
                    {
                        RevitSharedData reportData = new RevitSharedData();
                        reportData.RunningStatus = status;
                        reportData.Errors = logWriter.GetErrorLists();
                        reportData.ObjectsFinishedCreating = logWriter.GetObjectsFinishedCreating();
                        shareMemory.WriteData<RevitSharedData>(MemoryMapShare.SegmentIndex.RevitData, reportData);
                    }
                }
            }
        }

        /// <summary>
        /// Unlisted languages fall back to English_USA. For example, E_GERMAN maps to German, while
        /// a value missing from the table returns English_USA. The table is rebuilt on every call.
        /// </summary>
        private static Autodesk.Revit.ApplicationServices.LanguageType GetRevitLanguageType(InventorSharedData.LanguageType invLanguageType)
        {
            Dictionary<InventorSharedData.LanguageType, Autodesk.Revit.ApplicationServices.LanguageType> langTbl =
                new Dictionary<InventorSharedData.LanguageType, Autodesk.Revit.ApplicationServices.LanguageType>()
                {
                    { InventorSharedData.LanguageType.E_ENGLISH, Autodesk.Revit.ApplicationServices.LanguageType.English_USA },
                    { InventorSharedData.LanguageType.E_BRAZILIAN_PORTUGUESE, Autodesk.Revit.ApplicationServices.LanguageType.Brazilian_Portuguese },
                    { InventorSharedData.LanguageType.E_SIMPLIFIED_CHINESE, Autodesk.Revit.ApplicationServices.LanguageType.Chinese_Simplified },
                    { InventorSharedData.LanguageType.E_TRADITIONAL_CHINESE, Autodesk.Revit.ApplicationServices.LanguageType.Chinese_Traditional },
                    { InventorSharedData.LanguageType.E_CZECH, Autodesk.Revit.ApplicationServices.LanguageType.Czech },
                    { InventorSharedData.LanguageType.E_DUTCH, Autodesk.Revit.ApplicationServices.LanguageType.Dutch },
                    { InventorSharedData.LanguageType.E_FRENCH, Autodesk.Revit.ApplicationServices.LanguageType.French },
                    { InventorSharedData.LanguageType.E_GERMAN, Autodesk.Revit.ApplicationServices.LanguageType.German },
                    { InventorSharedData.LanguageType.E_HUNGARIAN, Autodesk.Revit.ApplicationServices.LanguageType.Hungarian },
                    { InventorSharedData.LanguageType.E_ITALIAN, Autodesk.Revit.ApplicationServices.LanguageType.Italian },
                    { InventorSharedData.LanguageType.E_JAPANESE, Autodesk.Revit.ApplicationServices.LanguageType.Japanese },
                    { InventorSharedData.LanguageType.E_KOREAN, Autodesk.Revit.ApplicationServices.LanguageType.Korean },
                    { InventorSharedData.LanguageType.E_POLISH, Autodesk.Revit.ApplicationServices.LanguageType.Polish },
                    { InventorSharedData.LanguageType.E_RUSSIAN, Autodesk.Revit.ApplicationServices.LanguageType.Russian },
                    { InventorSharedData.LanguageType.E_SPANISH, Autodesk.Revit.ApplicationServices.LanguageType.Spanish }
                };
            
            Autodesk.Revit.ApplicationServices.LanguageType revitLngType;
            if (langTbl.TryGetValue(invLanguageType, out revitLngType))
            {
                return revitLngType;
            }

            return Autodesk.Revit.ApplicationServices.LanguageType.English_USA;
        }
    }
}
