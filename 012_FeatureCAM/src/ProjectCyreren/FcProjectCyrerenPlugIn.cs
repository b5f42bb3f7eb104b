using FeatureCAM;
using System;
using System.Net;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Web.Script.Serialization;
using ProjectCyreren;

namespace ProjectCyreren
{
  public class FcProjectCyrerenPlugIn
  { // Here I am storing the references to the FeatureCAM application and any add-in we create
    /// <summary>
    /// Static, so the click handler reaches the application object that the host set through the
    /// Application property.
    /// </summary>
    private static FeatureCAM.Application fc;
    private static IFMDllAddIn ai;

    public static FeatureCAM.Application Application
    { set { fc = value; } get { return fc; } }

    public static IFMDllAddIn Addin
    { set { ai = value; } get { return ai; } }

    // This function will be called when FeatureCAM first loads up all add-ins.
    public static void OnConnect(Object obj, tagFMAddInFlags flags)
    {
      // We add a custom button to an already existing menu rather than create a new menu all alone

      // First let me setup a custom button.
      string strIcon = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\Fusion_Production.ico";
      // The same group and button names must be passed to DeleteButton on disconnect, or the
      // button stays behind.
      fc.CommandBars.CreateCustomButton("Utilities", "FusionProduction", strIcon, strIcon); 
    }

    // This one is called when the add-in gets disconnected in the Manage Add-in dialog
    public static void OnDisConnect(tagFMAddInFlags flags)
    {
      fc.CommandBars.DeleteButton("Utilities", "FusionProduction");
    }

    // This is the subroutine that we setup to be called when the button gets clicked
    public static void FusionProduction()
    {
      // You must call the next line to ensure that the Secure Socket Layer
      // protocol type is set to a more modern one that is accepted by our app.
      System.Net.ServicePointManager.SecurityProtocol |= SecurityProtocolType.Tls12;
      // Initialize runs on every button click, before the dialog is built, so the native library
      // has the application path before any request asks for a token.
      AdwsAuthentication.Initialize(fc.path);
      ProjectCyrerenDlg prDlg = new ProjectCyrerenDlg(fc);
      string title = "Fusion360Production";
      fc.AnalyticsAddin(title);
      prDlg.Show();
    }
  } // FcProjectCyrerenPlugin
} // ProjectCyreren
