using System.Windows;
using System.Windows.Forms;

namespace FusionToolsExporter
{
    /// <summary>
    /// Interakční logika pro App.xaml
    /// </summary>
    public partial class App : System.Windows.Application
    {
    }
}
