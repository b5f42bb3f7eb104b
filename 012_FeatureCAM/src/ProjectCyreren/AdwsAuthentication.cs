using System;
using System.Runtime.InteropServices;

// This wrapper class gives access to the native authentication library.
// Call Initialize once with the FeatureCAM path.
// Then to get the bearer token call:
//   string token = AdwsAuthentication.GetToken();

namespace ProjectCyreren
{
  public class AdwsAuthentication
  {
    /// <summary>
    /// Scopes are sent space-separated in one string, as OAuth2 expects.
    /// </summary>
    private const string OAUTH2_SCOPES = "data:read data:write";
    private const short SERVER = 0;
    private const string OXYGEN_KEY = "YOUR_OXYGEN_KEY";
    private const string OXYGEN_SECRET = "YOUR_OXYGEN_SECRET";
    private const string OAUTH2_KEY = "YOUR_OAUTH2_KEY";
    private const string OAUTH2_SECRET = "YOUR_OAUTH2_SECRET";

    [DllImport("FCAdwsWrapper.dll")]
    private static extern bool initialize(string fcPath, short server, string consumerOxygenKey, string consumerOxygenSecret, string appOauth2Key, string appOauth2Secret);
    [DllImport("FCAdwsWrapper.dll")]
    private static extern IntPtr get_token(string scope);

    /// <summary>
    /// This should be called once before the dialog is displayed.
    /// This means that you must pass fc.path as a parameter to this method.
    /// </summary>
    public static void Initialize(string path)
    {
      // The result of the native initialize is not checked, so a failed sign-in setup shows up
      // only later, when GetToken is called.
      bool res = initialize(path, SERVER, OXYGEN_KEY, OXYGEN_SECRET, OAUTH2_KEY, OAUTH2_SECRET);
    }

    public static string GetToken()
    {
      // The native call returns a pointer that is read as an ANSI string; get_token takes the
      // scope list as one space-separated string.
      IntPtr tokenPtr = get_token(OAUTH2_SCOPES);
      string token = Marshal.PtrToStringAnsi(tokenPtr);
      return token;
    }
  }
}
