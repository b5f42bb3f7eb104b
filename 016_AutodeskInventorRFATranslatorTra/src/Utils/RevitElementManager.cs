/*
 * Keeps, for each kind of Revit object the translator creates (reference planes, model curves,
 * sketch planes, family parameters, features, solid bodies, assets, materials, connectors), a
 * separate lookup from a uint id to that object. Each kind has a Register method that stores the
 * pair and a Find method that returns it later, or null when the id was never registered. Because
 * each kind has its own dictionary, the same id can be registered under several kinds without
 * clashing. A Find call only succeeds after the matching Register call for that id and kind.
 */
using System.Collections.Generic;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    class RevitElementManager : IRevitElementManager
    {
        private Document _familyDocument;

        public RevitElementManager(Document familyDocument)
        {
            _familyDocument = familyDocument;
        }

        #region reference plane dict
        /// <summary>
        /// Maps a uint id to the reference plane registered under it.
        /// </summary>
        private Dictionary<uint, ReferencePlane> _referencePlaneDict = new Dictionary<uint, ReferencePlane>();
        public ReferencePlane FindReferencePlane(uint elementId)
        {
            ReferencePlane stub;
            // TryGetValue sets stub to null on a miss, so unknown ids return null rather than
            // throwing.
            _referencePlaneDict.TryGetValue(elementId, out stub);
            return stub;
        }

        public void RegisterReferencePlane(uint Id, ReferencePlane element)
        {
            // Dictionary.Add throws ArgumentException if this id is already registered, so each
            // reference plane id can be registered only once.
            _referencePlaneDict.Add(Id, element);
        }

        #endregion

        #region ModelCurve Dictionary
        /// <summary>
        /// Model curves are stored and looked up through the ReferenceCurve-named methods.
        /// </summary>
        private Dictionary<uint, ModelCurve> _sketchEntityDict = new Dictionary<uint, ModelCurve>();
        public ModelCurve FindReferenceCurve(uint Id)
        {
            ModelCurve instance = null;
            _sketchEntityDict.TryGetValue(Id, out instance);
            return instance;
        }

        public void RegisterReferenceCurve(uint Id, ModelCurve referenceCurve)
        {
            // Registering the same id twice throws, as Dictionary.Add does not overwrite.
            _sketchEntityDict.Add(Id, referenceCurve);
        }
        #endregion // ModelCurve

        #region Sketch Plane Dictionary

        private Dictionary<uint, SketchPlane> _sketchPlaneDict = new Dictionary<uint, SketchPlane>();
        public SketchPlane FindSketchPlane(uint Id)
        {
            SketchPlane sketchPlane = null;
            _sketchPlaneDict.TryGetValue(Id, out sketchPlane);
            return sketchPlane;
        }

        public void RegisterSketchPlane(uint Id, SketchPlane sketchPlane)
        {
            // Duplicate ids throw here as well.
            _sketchPlaneDict.Add(Id, sketchPlane);
        }

        #endregion // Sketch Plane

        #region Family Parameter Dictionary

        private Dictionary<uint, FamilyParameter> _familyParameterDict = new Dictionary<uint, FamilyParameter>();
        public FamilyParameter FindFamilyParameter(uint Id)
        {
            FamilyParameter familyParameter = null;
            _familyParameterDict.TryGetValue(Id, out familyParameter);
            return familyParameter;
        }

        public void RegisterFamilyParameter(uint Id, FamilyParameter familyParameter)
        {
            // A second registration under an existing id throws.
            _familyParameterDict.Add(Id, familyParameter);
        }

        #endregion // Family Parameter

        #region FeatureDictionary

        /// <summary>
        /// Features and solid bodies share the CombinableElement type but live in separate
        /// dictionaries, so one id can map to a feature and to a different solid body.
        /// </summary>
        private Dictionary<uint, CombinableElement> _featureDict = new Dictionary<uint, CombinableElement>();

        public CombinableElement FindFeature(uint Id)
        {
            CombinableElement stub = null;
            _featureDict.TryGetValue(Id, out stub);
            return stub;
        }

        public void RegisterFeature(uint Id, CombinableElement combinableElement)
        {
            _featureDict.Add(Id, combinableElement);
        }

        #endregion

        #region SolidBodyDictionary

        private Dictionary<uint, CombinableElement> _solidBodyDict = new Dictionary<uint, CombinableElement>();
        public CombinableElement FindSolidBody(uint Id)
        {
            CombinableElement stub = null;
            _solidBodyDict.TryGetValue(Id, out stub);
            return stub;
        }

        public void RegisterSolidBody(uint Id, CombinableElement solidBody)
        {
            // Removing first turns registration into an overwrite: a solid body id may be
            // re-registered, and the newest element replaces the old one instead of Add throwing.
            _solidBodyDict.Remove(Id);
            _solidBodyDict.Add(Id, solidBody);
        }

        #endregion

        #region AssetDictionary

        /// <summary>
        /// Asset wrappers keyed by id; like most kinds here, a duplicate registration throws.
        /// </summary>
        private Dictionary<uint, RevitAPIWrapper.AssetWrapper> _assetDict = new Dictionary<uint, RevitAPIWrapper.AssetWrapper>();

        public RevitAPIWrapper.AssetWrapper FindAsset(uint Id)
        {
            RevitAPIWrapper.AssetWrapper instance = null;
            _assetDict.TryGetValue(Id, out instance);
            return instance;
        }

        public void RegisterAsset(uint Id, RevitAPIWrapper.AssetWrapper asset)
        {
            _assetDict.Add(Id, asset);
        }

        #endregion

        #region MaterialDictionary

        private Dictionary<uint, Material> _materialDict = new Dictionary<uint, Material>();

        public Material FindMaterial(uint Id)
        {
            Material instance = null;
            _materialDict.TryGetValue(Id, out instance);
            return instance;
        }

        public void RegisterMaterial(uint Id, Material material)
        {
            // Duplicate material ids throw ArgumentException.
            _materialDict.Add(Id, material);
        }

        #endregion

        #region ConnectorElementDictionary

        private Dictionary<uint, ConnectorElement> _connectorDict = new Dictionary<uint, ConnectorElement>();

        public ConnectorElement FindConnectorElement(uint Id)
        {
            ConnectorElement stub = null;
            _connectorDict.TryGetValue(Id, out stub);
            return stub;
        }

        public void RegisterConnectorElement(uint Id, ConnectorElement connectorElement)
        {
            // Duplicate connector ids throw ArgumentException.
            _connectorDict.Add(Id, connectorElement);
        }

        #endregion
    }
}
