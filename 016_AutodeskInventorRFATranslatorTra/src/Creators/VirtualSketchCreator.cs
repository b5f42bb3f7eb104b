/*
 * Creates the Revit sketch plane for a VirtualSketch, then the reference curve for its 3D sketch
 * entity, keyed by the sketch id. A plane already registered in the Revit element manager is
 * returned at once. Otherwise the plane is built and registered, and the curve is then drawn on
 * it. A failure in either step becomes a SketchCreatorException, is reported to the log writer
 * under the sketch id, and is rethrown.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;


namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal class VirtualSketchCreator : IVirtualSketchCreator
    {
        private ElementManager _elementManager;
        private IRevitElementManager _revitElementManager;
        private ISketchPlaneCreator _sketchPlaneCreator;
        private IReferenceCurveCreator _referenceCurveCreator;
        private ICreatorLogWriter _logWriter;

        public VirtualSketchCreator(ElementManager elementManager, IRevitElementManager revitElementManager,
            ISketchPlaneCreator sketchPlaneCreator, IReferenceCurveCreator referenceCurveCreator, ICreatorLogWriter logWriter)
        {
            _elementManager = elementManager;
            _revitElementManager = revitElementManager;
            _sketchPlaneCreator = sketchPlaneCreator;
            _referenceCurveCreator = referenceCurveCreator;
            _logWriter = logWriter;
        }
        public SketchPlane Create(VirtualSketch sketch)
        {
            uint id = sketch.Id;
            // A registered plane is returned unchanged, so neither a second plane nor a second
            // curve is created for this id.
            SketchPlane revitSketchPlane = _revitElementManager.FindSketchPlane(id);
            if (null != revitSketchPlane)
            {
                return revitSketchPlane;
            }

            try
            {
                try
                {
                    revitSketchPlane = _sketchPlaneCreator.Create(sketch.SketchPlane);
                }
                catch (SketchPlaneCreatorException ex)
                {
                    // A plane failure is reported as kFailedToCreateProfileRefPlane, whatever the
                    // inner error code was.
                    throw new SketchCreatorException("VirtualSketchCreator.Create failed to create sketch plane", ex, ErrorCode.kFailedToCreateProfileRefPlane);
                }
                // Registration happens before the curve step. If the curve then fails, the plane
                // stays registered, and a later call for this id returns it without retrying the
                // curve.
                _revitElementManager.RegisterSketchPlane(id, revitSketchPlane);

                try
                {
                    _referenceCurveCreator.Create(sketch.SketchEntity3D, revitSketchPlane);
                }
                catch (ReferenceCurveCreatorException ex)
                {
                    // A curve failure keeps the inner exception's ErrorCode.
                    throw new SketchCreatorException("VirtualSketchCreator.Create failed to create the SketchEntity3D", ex, ex.ErrorCode);
                }
                

                return revitSketchPlane;
            }
            catch (SketchCreatorException ex)
            {
                // Both wrapped failures arrive here because the inner catch blocks sit inside this
                // try. The bare throw rethrows the same exception after logging, while other
                // exception types skip the log entirely.
                _logWriter.ReportError(id, ex.ErrorCode, ex.Message);
                throw;
            }
        }

    }
}
