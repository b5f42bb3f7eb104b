using System.Xml.Serialization;
using FeatureCAM;
using RestSharp;
using RestSharp.Serialization.Json;
using System.Windows.Forms;
using Operation = DalvoVel.Operation;
using DalvoVel;
using System.Drawing;
using Microsoft.CSharp.RuntimeBinder;
using System.Runtime.CompilerServices;

namespace DalvoVel
{
    partial class SSDictionaries
    {
    }
}

namespace FusionProduction
{
}
