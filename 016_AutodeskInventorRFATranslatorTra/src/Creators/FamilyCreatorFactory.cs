/*
 * Builds the creator objects that translate component features, faces, curves, sketches,
 * appearances and connectors into Revit family elements. Each Get method constructs a fresh
 * creator, wires it to the managers, object factory, utilities and log writer captured in the
 * constructor, and calls sibling Get methods for any sub-creators it needs. Every request
 * therefore yields a new object graph. Several creators receive the factory itself and can request
 * further creators from it. The matching manager made in the constructor is the only object this
 * class builds once and reuses, and every face and connector creator here receives it.
 */
using System;
using Autodesk.Revit.ApplicationServices;
using RevitDoc = Autodesk.Revit.DB.Document;
using Autodesk.Revit.DB;

using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    /// <summary>
    /// One object implements all three factory interfaces, so the same instance can be passed
    /// wherever a curve, face or family creator factory is expected.
    /// </summary>
    internal class FamilyCreatorFactory : IFamilyCreatorFactory, ICurveCreatorFactory, IFaceCreatorFactory
    {
        private Autodesk.Revit.DB.Document _document;
        private Autodesk.Revit.ApplicationServices.Application _application;
        private Component.ElementManager _elementManager;
        private IRevitElementManager _revitElementManager;
        private IRevitObjectFactory _revitObjectFactory;
        private IRevitMatchingManager _revitMatchingManager;
        private ICreatorLogWriter _logWriter;
        private RevitFailuresProcessor _creatorFailuresProcessor;
        /// <summary>
        /// _revitUtils fills both the parameter-util slot and the view-util slot of the extrusion,
        /// revolve and generic sweep creators.
        /// </summary>
        private RevitUtils _revitUtils;

        public FamilyCreatorFactory(Autodesk.Revit.DB.Document document,
                                    Autodesk.Revit.ApplicationServices.Application application,                                    
                                    Component.ElementManager elementManager,
                                    IRevitElementManager revitElementManager,
                                    IRevitObjectFactory revitObjectFactory,
                                    RevitUtils revitUtils,                                    
                                    ICreatorLogWriter logWriter,
                                    RevitFailuresProcessor creatorFailuresProcessor)
        {
            _document = document;
            _application = application;
            _elementManager = elementManager;
            _revitElementManager = revitElementManager;
            _revitObjectFactory = revitObjectFactory;
            
            // The log writer and object factory must be assigned before the matching manager is
            // built below, because GetProfileCreator passes both to the profile and profile path
            // creators it constructs. _revitUtils is not used on that path, so assigning it
            // afterwards is harmless.
            _logWriter = logWriter;
            _creatorFailuresProcessor = creatorFailuresProcessor;


            // The matching manager receives this factory and one profile creator. It is created
            // once and shared by all face and connector creators, unlike the objects returned by
            // the Get methods.
            _revitMatchingManager = new RevitMatchingManager(_elementManager, _revitElementManager, revitObjectFactory, this, GetProfileCreator());
            _revitUtils = revitUtils;
        }

        #region ICurveCreatorFactory
        public ICurveCreator GetCurveCreator(Component.Geometry.GeometryType curveType)
        {
            // Only lines, arcs and circles are supported, and any other geometry type raises
            // ArgumentException; each case gives the curve creator a new XYZ creator.
            switch (curveType)
            {
                case Component.Geometry.GeometryType.Line:
                    return new LineCreator(_revitObjectFactory, GetXYZCreator(), _logWriter);
                case Component.Geometry.GeometryType.Arc:
                    return new ArcCreator(_revitObjectFactory, GetXYZCreator(), _logWriter);
                case Component.Geometry.GeometryType.Circle:
                    return new CircleCreator(_revitObjectFactory, GetXYZCreator(), _logWriter);
                default:
                    throw new ArgumentException("unsupported curve", "curveType");
            }
        }
        #endregion

        #region IFaceCreatorFactory
        public IFaceCreator GetFaceCreator(Component.IFace face)
        {
            // Tests run in order and the first matching type wins; a face of none of these five
            // types raises NotSupportedException.
            if (face is Autodesk.Inventor.RFATranslator.Translate.Component.PlanarFace)
            {
                return GetPlanarFaceCreator();
            }
            else if (face is Autodesk.Inventor.RFATranslator.Translate.Component.CylindricalFace)
            {
                return GetCylindricalFaceCreator();
            }
            else if (face is Autodesk.Inventor.RFATranslator.Translate.Component.ConicalFace)
            {
                return GetConicalFaceCreator();
            }
            else if (face is Autodesk.Inventor.RFATranslator.Translate.Component.RevolvedFace)
            {
                return GetRevolvedFaceCreator();
            }
            else if (face is Autodesk.Inventor.RFATranslator.Translate.Component.GenericFace)
            {
                return GetGenericFaceCreator();
            }
            else
            {
                throw new NotSupportedException("unsupported face type");
            }
        }
        #endregion

        #region IFamilyCreatorFactory
        public IFeatureCreator GetFeatureCreator(Component.Feature.FeatureType featureType, Component.RFAExportSettings.RevitFamilyTemplateType templateType)
        {
            // The accepted features depend on the template. Adaptive families take extrusion,
            // sweep, loft and pattern, while every other template takes extrusion, revolve, sweep
            // and pattern; for example, a loft under a non-adaptive template or a revolve under
            // the adaptive one raises ArgumentException.
            if (templateType == Component.RFAExportSettings.RevitFamilyTemplateType.AdaptiveGeneric)
            {
                switch (featureType)
                {
                    case Component.Feature.FeatureType.Extrusion:
                        return new AdaptiveExtrusionCreator(_elementManager, _revitElementManager, _revitObjectFactory,
                            _revitUtils, _revitUtils, GetSketchCreator(), GetProfileCreator(), GetProfileReferenceCreator(), GetReferencePlaneCreator(), _logWriter, _creatorFailuresProcessor);
                    case Component.Feature.FeatureType.Sweep:
                        return new AdaptiveSweepCreator(_elementManager, _revitObjectFactory, _revitUtils, GetPathCreator(),
                            GetSketchCreator(), GetProfileReferenceCreator(), GetPathReferenceCreator(), GetProfileCreator(), _logWriter, _creatorFailuresProcessor);
                    case Component.Feature.FeatureType.Loft:
                        // The loft creator gets this factory so it can request more creators
                        // itself.
                        return new LoftCreator(_elementManager, _revitObjectFactory, GetSketchCreator(), GetProfileCreator(), _logWriter, _creatorFailuresProcessor, this);
                    case Component.Feature.FeatureType.Pattern:
                        return new PatternCreator(_elementManager, _revitElementManager, _revitObjectFactory, _logWriter, _creatorFailuresProcessor, GetMatrixCreator());
                    default:
                        throw new ArgumentException("unsupported feature", "featureType");
                }
            }
            else
            {
                switch (featureType)
                {
                    case Component.Feature.FeatureType.Extrusion:
                        // Takes exactly the same arguments as the adaptive extrusion creator; only
                        // the created class differs.
                        return new GenericExtrusionCreator(_elementManager, _revitElementManager, _revitObjectFactory,
                            _revitUtils, _revitUtils, GetSketchCreator(), GetProfileCreator(), GetProfileReferenceCreator(), GetReferencePlaneCreator(), _logWriter, _creatorFailuresProcessor);
                    case Component.Feature.FeatureType.Revolve:
                        return new RevolutionCreator(_elementManager, _revitElementManager, _revitObjectFactory,
                            _revitUtils, _revitUtils, GetSketchCreator(), GetProfileCreator(), GetProfileReferenceCreator(), _logWriter, _creatorFailuresProcessor);
                    case Component.Feature.FeatureType.Sweep:
                        // Unlike the adaptive sweep, the generic sweep gets a sweep profile
                        // creator that wraps a plain profile creator, and it gets the RevitUtils
                        // instance twice.
                        return new GenericSweepCreator(_elementManager, _revitObjectFactory, _revitUtils, _revitUtils, GetPathCreator(), 
                            GetSketchCreator(), GetSweepProfileCreator(), GetProfileReferenceCreator(), GetPathReferenceCreator(), _logWriter, _creatorFailuresProcessor);
                    case Component.Feature.FeatureType.Pattern:
                        // Pattern creation is identical under both templates.
                        return new PatternCreator(_elementManager, _revitElementManager, _revitObjectFactory, _logWriter, _creatorFailuresProcessor, GetMatrixCreator());
                    default:
                        throw new ArgumentException("unsupported feature", "featureType");
                }
            }
        }

        public ISolidBodyCreator GetSolidBodyCreator()
        {
            return new SolidBodyCreator(_revitObjectFactory, _revitElementManager, _logWriter);
        }

        public IPlanarFaceCreator GetPlanarFaceCreator()
        {
            return new PlanarFaceCreator(_elementManager, _revitElementManager, _revitMatchingManager,
                _revitObjectFactory, _revitUtils, GetReferencePlaneCreator(), _logWriter);
        }

        public ICylindricalFaceCreator GetCylindricalFaceCreator()
        {
            return new CylindricalFaceCreator(_revitMatchingManager, _logWriter);
        }

        public IConicalFaceCreator GetConicalFaceCreator()
        {
            return new ConicalFaceCreator(_revitMatchingManager, _logWriter);
        }

        public IRevolvedFaceCreator GetRevolvedFaceCreator()
        {
            return new RevolvedFaceCreator(_revitMatchingManager, _logWriter);
        }

        public IGenericFaceCreator GetGenericFaceCreator()
        {
            return new GenericFaceCreator(_revitMatchingManager, _logWriter);
        }

        public IPlaneCreator GetPlaneCreator()
        {
            return new PlaneCreator(_revitObjectFactory, GetXYZCreator(), _logWriter);
        }

        public IProfileCreator GetProfileCreator()
        {
            // Builds a new profile path creator on each call, and that creator is handed this
            // factory in turn.
            return new ProfileCreator(_revitObjectFactory, GetProfilePathCreator(), _logWriter);
        }

        public IProfilePathCreator GetProfilePathCreator()
        {
            return new ProfilePathCreator(_revitObjectFactory, this, _logWriter);
        }

        public IProfileReferenceCreator GetProfileReferenceCreator()
        {
            return new ProfileReferenceCreator(_revitElementManager, _revitObjectFactory, this, _logWriter);
        }

        public IReferenceCurveCreator GetReferenceCurveCreator()
        {
            return new ReferenceCurveCreator(_revitElementManager, _revitObjectFactory, this, _logWriter);
        }

        public IReferencePlaneCreator GetReferencePlaneCreator()
        {
            // Each plane, curve and reference plane creator gets its own new XYZ creator rather
            // than a shared one.
            return new ReferencePlaneCreator(_elementManager, _revitElementManager, _revitObjectFactory, _revitUtils, GetXYZCreator(), _logWriter);
        }

        public ISketchCreator GetSketchCreator()
        {
            // A sketch creator pulls in a sketch plane creator, which itself builds reference
            // plane, planar face and plane creators, so one call constructs a whole chain of new
            // objects.
            return new SketchCreator(_elementManager, _revitElementManager, GetSketchPlaneCreator(), GetReferenceCurveCreator(), _logWriter, _creatorFailuresProcessor);
        }

        public IVirtualSketchCreator GetVirtualSketchCreator()
        {
            return new VirtualSketchCreator(_elementManager, _revitElementManager, GetSketchPlaneCreator(), GetReferenceCurveCreator(), _logWriter);
        }

        public ISketchPlaneCreator GetSketchPlaneCreator()
        {
            return new SketchPlaneCreator(_elementManager, _revitObjectFactory, GetReferencePlaneCreator(), GetPlanarFaceCreator(), GetPlaneCreator(), _logWriter);
        }

        public IXYZCreator GetXYZCreator()
        {
            return new XYZCreator(_revitObjectFactory, _logWriter);
        }

        public IMatrixCreator GetMatrixCreator()
        {
            return new MatrixCreator(_revitObjectFactory, _logWriter);
        }

        public IFamilyParameterCreator GetFamilyParameterCreator()
        {
            return new FamilyParameterCreator(_revitObjectFactory, _revitElementManager, _logWriter);
        }

        public IOriginEntitiesCreator GetOriginEntitiesCreator()
        {
            return new OriginEntitiesCreator(_revitElementManager, _revitObjectFactory, _revitUtils, _revitUtils, GetXYZCreator(), GetReferencePlaneCreator());
        }

        public IConnectorCreator GetConnectorCreator()
        {
            // The location creator is built inline and given only to this connector creator; both
            // share the factory's matching manager.
            IConnectorLocationCreator locationCreator = new ReferencedConnectorLocationCreator(_revitObjectFactory, _revitMatchingManager, _logWriter);
            return new ConnectorCreator(_revitObjectFactory, _revitElementManager, _revitMatchingManager, locationCreator, _revitUtils, _logWriter);
        }

        public IConnectorLinkCreator GetConnectorLinkCreator()
        {
            return new ConnectorLinkCreator(_revitObjectFactory, _revitElementManager, _logWriter);
        }

        public IComponentDescriptionCreator GetComponentDescriptionCreator()
        {
            return new ComponentDescriptionCreator(_revitObjectFactory, _logWriter);
        }

        public IAssetCreator GetAssetCreator()
        {
            return new AssetCreator(_revitElementManager, _revitObjectFactory, _logWriter);
        }

        public IMaterialCreator GetMaterialCreator()
        {
            return new MaterialCreator(_elementManager, _revitElementManager, _revitObjectFactory, _logWriter);
        }

        public IAppearancesCreator GetAppearancesCreator()
        {
            // Receives this factory rather than individual sub-creators.
            return new AppearancesCreator(this, _elementManager);
        }

        public IFamilyAppearanceCreator GetFamilyAppearanceCreator()
        {
            return new FamilyAppearanceCreator(_revitObjectFactory, GetAssetCreator(), _logWriter);
        }

        public IBodyAppearanceCreator GetBodyAppearanceCreator()
        {
            return new BodyAppearanceCreator(_elementManager, _revitElementManager, _revitObjectFactory, _revitUtils, GetAssetCreator(), GetMaterialCreator(), _logWriter);
        }

        public IFeatureAppearanceCreator GetFeatureAppearanceCreator()
        {
            // The body and face appearance creators passed here are built with their own new asset
            // and material creators, so these are not shared between them through this factory.
            return new FeatureAppearanceCreator(_elementManager, _revitElementManager, _revitObjectFactory, _revitUtils, GetAssetCreator(), GetMaterialCreator(), GetBodyAppearanceCreator(), GetFaceAppearanceCreator(), _logWriter);
        }

        public IFaceAppearanceCreator GetFaceAppearanceCreator()
        {
            return new FaceAppearanceCreator(_elementManager, _revitElementManager, this, _revitObjectFactory, _revitUtils, GetAssetCreator(), GetMaterialCreator(), _logWriter);
        }
        #endregion

        #region internal methods
        /// <summary>
        /// The private helpers below are used only by the sweep creators and are not part of the
        /// factory interfaces.
        /// </summary>
        private IPathCreator GetPathCreator()
        {
            return new PathCreator(_revitObjectFactory, GetPathEntityCreator());
        }

        private IPathEntityCreator GetPathEntityCreator()
        {
            // Receives both a sketch creator and a virtual sketch creator along with this factory.
            return new PathEntityCreator(_elementManager, _revitObjectFactory, this, GetSketchCreator(), GetVirtualSketchCreator());
        }

        private IPathReferenceCreator GetPathReferenceCreator()
        {
            return new PathReferenceCreator(_revitObjectFactory, _revitElementManager, _revitUtils);
        }

        private ISweepProfileCreator GetSweepProfileCreator()
        {
            return new SweepProfileCreator(_revitObjectFactory, GetProfileCreator());
        }
        #endregion
    }
}
