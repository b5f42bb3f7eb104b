/*
 * Wraps a UI-less Revit session. The first read of Application finds the installed Revit product,
 * registers the client with a fixed id, the caller's name and version and a vendor id, applies the
 * preferred language and optional IFC support, and initializes the product; later reads reuse it.
 * ClientApplicationName, ClientApplicationVersion and PreferredLanguage must be set before that
 * first read. Dispose exits and disposes the product only if it was started, and
 * _SuppressRevitServerFinalize lets a failing caller stop the product from being finalized.
 */
using System;
using System.Runtime.InteropServices;
using RevitProduct = Autodesk.Revit.Product;
using RevitApplication = Autodesk.Revit.ApplicationServices.Application;
using RevitUIApplication = Autodesk.Revit.UI.UIApplication;
using RevitDocument = Autodesk.Revit.DB.Document;
using RevitLanguageType = Autodesk.Revit.ApplicationServices.LanguageType;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer
{
    class RevitServer : IDisposable
    {
        private const string AUTHORIZATION = "I am authorized by Autodesk to use this UI-less functionality.";
        private const string GUID = "2E03A927-4B4F-4792-AEA2-01942B96A2BF";
        private const string VENDERID = "jalranix";

        private RevitProduct product_;

        // ClientApplicationVersion and 
        // PreferredLanguage should be
        // initialized outside of this class
        public string ClientApplicationVersion { get; set; }
        public string ClientApplicationName { get; set; }
        private RevitLanguageType preferredLanguage_;
        public RevitLanguageType PreferredLanguage
        {
            get { return preferredLanguage_; }
            set { preferredLanguage_ = value; }
        }

        public RevitApplication Application
        {
            get
            {
                // product_ doubles as the started flag: once it is set, later reads skip setup and
                // return its Application directly.
                if (product_ == null)
                {
                    product_ = RevitProduct.GetInstalledProduct();

                    // With no installed product the getter returns null instead of throwing, and
                    // the name and version checks are never reached.
                    if (product_ == null)
                    {
                        return null;
                    }

                    if (string.IsNullOrEmpty(ClientApplicationVersion))
                    {
                        throw new ApplicationException("Property ClientApplicationVersion hasn't been initialized!");
                    }

                    if (string.IsNullOrEmpty(ClientApplicationName))
                    {
                        throw new ApplicationException("Property ClientApplicationName hasn't been initialized!");
                    }

                    // The client id combines the fixed GUID and vendor id with the caller's name,
                    // and the version is attached before Init receives the id.
                    Autodesk.Revit.DB.ClientApplicationId id = 
                        new Autodesk.Revit.DB.ClientApplicationId(new Guid(GUID), ClientApplicationName, VENDERID);
                    id.SetClientApplicationVer(ClientApplicationVersion);

                    // Language and IFC support are applied to the product before Init is called.
                    product_.SetPreferredLanguage(PreferredLanguage);

                    if (RCEFeaturesEnabler.IsIFCEnabled())
                    {
                        product_.EnableIFC(true);
                    }
                    product_.Init(id, AUTHORIZATION);
                }

                return product_.Application;
            }
        }

        public void Dispose()
        {
            // There is nothing to shut down when Application was never read.
            if (product_ == null)
            {
                return;                
            }

            product_.Exit();
            product_.Dispose();
        }

        /// <summary>
        /// Suppresses finalization of the Revit product, so that cleanup after a failure
        /// doesn't bring the process down.
        /// </summary>
        public void _SuppressRevitServerFinalize()
        {
            if (product_ == null)
            {
                return;
            }

            GC.SuppressFinalize(product_);
        }
    }
}
