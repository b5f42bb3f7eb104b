/*
 * Defines the exceptions that creation code throws, all rooted in one abstract class derived from
 * ApplicationException that adds an ErrorCode to the message and inner exception. Every
 * constructor delegates, directly or through an intermediate class, to the base's four-argument
 * constructor, which is the only place ErrorCode is assigned; any overload that takes no code
 * supplies ErrorCode.None. CurveCreatorException, FaceCreatorException and FeatureCreatorException
 * each have subclasses, so catching one of them also catches its more specific kinds. Which
 * constructors a concrete type declares decides whether its throw sites can attach a cause, a
 * code, or both.
 */
using System;

using ErrorCode = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions.ErrorCode;


namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    /// <summary>
    /// Abstract, so a throw site must pick a concrete subclass, and a catch on CreatorException
    /// receives every exception defined here. Its constructors are public but can only be reached
    /// through base(...) calls from subclasses.
    /// </summary>
    abstract class CreatorException : ApplicationException
    {
        /// <summary>
        /// The null argument binds to the (string, Exception) overload, so the chain runs (message)
        /// to (message, null) to (message, null, ErrorCode.None): no cause and no code.
        /// </summary>
        public CreatorException(string message)
           : this(message, null)
        {
        }

        /// <summary>
        /// A wrapped cause without a code: ErrorCode falls back to ErrorCode.None, so a handler
        /// that branches on ErrorCode must look at the message or InnerException to learn more.
        /// </summary>
        public CreatorException(string message, Exception innerException)
           : this(message, innerException, ErrorCode.None)
        {
        }

        /// <summary>
        /// A code without a cause; null is passed on as the inner exception, so InnerException is
        /// null on the result.
        /// </summary>
        public CreatorException(string message, ErrorCode errorCode)
           : this(message, null, errorCode)
        {
        }

        /// <summary>
        /// Every other constructor in the file ends here, so this is the one place that reaches
        /// ApplicationException and the one place ErrorCode is set. No value is checked: any
        /// ErrorCode, None included, is stored as given.
        /// </summary>
        public CreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException)
        {
            this.ErrorCode = errorCode;
        }

        /// <summary>
        /// Private setter and no other writer, so the code is fixed once the constructor returns
        /// and stays with this exception object wherever it is caught.
        /// </summary>
        public ErrorCode ErrorCode { get; private set; }
    }

    /// <summary>
    /// Declares only the message form, so every instance has a null InnerException and
    /// ErrorCode.None.
    /// </summary>
    class TransactionFailException : CreatorException
    {
        public TransactionFailException(string message)
           : base(message)
        {
        }
    }

    /// <summary>
    /// No code-bearing constructor, so every instance reports ErrorCode.None whether or not a cause
    /// is attached.
    /// </summary>
    class XYZCreatorException : CreatorException
    {
        public XYZCreatorException(string message)
           : base(message)
        {
        }

        public XYZCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }
    }

    /// <summary>
    /// Parent of the line, arc and circle exceptions, so catching it handles all four types.
    /// Neither it nor its subclasses accept an ErrorCode, so the whole curve branch reports
    /// ErrorCode.None.
    /// </summary>
    class CurveCreatorException : CreatorException
    {
        public CurveCreatorException(string message)
           : base(message)
        {
        }

        public CurveCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }
    }

    /// <summary>
    /// Adds no state; the separate type lets a catch clause single out line failures while a
    /// CurveCreatorException handler still catches them.
    /// </summary>
    class LineCreatorException : CurveCreatorException
    {
        public LineCreatorException(string message)
           : base(message)
        {
        }

        public LineCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }
    }

    /// <summary>
    /// Same two forwarding constructors as the line type, and likewise caught by a
    /// CurveCreatorException handler.
    /// </summary>
    class ArcCreatorException : CurveCreatorException
    {
        public ArcCreatorException(string message)
           : base(message)
        {
        }

        public ArcCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }
    }

    /// <summary>
    /// To carry an ErrorCode here, CurveCreatorException would first need a constructor that
    /// forwards one, since it is the only base this type can call.
    /// </summary>
    class CircleCreatorException : CurveCreatorException
    {
        public CircleCreatorException(string message)
           : base(message)
        {
        }

        public CircleCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }
    }

    /// <summary>
    /// Only the (message, inner) form exists, so every throw site must pass a cause argument, null
    /// included, and the result always carries ErrorCode.None.
    /// </summary>
    class PlaneCreatorException : CreatorException
    {
        public PlaneCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }
    }

    /// <summary>
    /// Same single shape as the plane exception: a cause argument is required in the call and the
    /// code is always ErrorCode.None.
    /// </summary>
    class ProfilePathCreatorException : CreatorException
    {
        public ProfilePathCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }
    }

    /// <summary>
    /// Again only (message, inner), so a message-only or code-only throw cannot be written against
    /// this type.
    /// </summary>
    class ProfileCreatorException : CreatorException
    {
        public ProfileCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }
    }

    /// <summary>
    /// A code can be attached only together with a cause argument; there is no (message, code)
    /// form, so a throw site with a code but no cause has to pass null for the inner exception.
    /// </summary>
    class ProfileReferenceCreatorException : CreatorException
    {
        public ProfileReferenceCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public ProfileReferenceCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Same two shapes as ProfileReferenceCreatorException: cause alone, or cause with code.
    /// </summary>
    class PathCreatorException : CreatorException
    {
        public PathCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public PathCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Sibling of PathCreatorException, not a subtype, so catching one does not catch the other.
    /// </summary>
    class PathReferenceCreatorException : CreatorException
    {
        public PathReferenceCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public PathReferenceCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Also a direct CreatorException subclass; the path types share no intermediate parent, so
    /// only a CreatorException handler catches all three.
    /// </summary>
    class PathEntityCreatorException : CreatorException
    {
        public PathEntityCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public PathEntityCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Same cause-or-cause-and-code pair as the path exceptions; the sketch-plane exception below
    /// is a sibling, not a subtype.
    /// </summary>
    class SketchCreatorException : CreatorException
    {
        public SketchCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public SketchCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    class SketchPlaneCreatorException : CreatorException
    {
        public SketchPlaneCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public SketchPlaneCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Reference-curve failures: a cause argument is required and a code is optional.
    /// </summary>
    class ReferenceCurveCreatorException : CreatorException
    {
        public ReferenceCurveCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public ReferenceCurveCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// First type after the base to accept a code without a cause: the (message, code) form
    /// forwards through the base's (string, ErrorCode) constructor, leaving InnerException null.
    /// </summary>
    class ReferencePlaneCreatorException : CreatorException
    {
        public ReferencePlaneCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public ReferencePlaneCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public ReferencePlaneCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Accepts a message with or without a cause, never a code, so every instance reports
    /// ErrorCode.None.
    /// </summary>
    class MatrixCreatorException : CreatorException
    {
        public MatrixCreatorException(string message)
           : base(message)
        {
        }

        public MatrixCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }
    }

    /// <summary>
    /// Parent of the planar, conical, cylindrical, revolved and generic face exceptions, so
    /// catching it handles all six types. It has no message-only constructor; its subclasses
    /// declare the same three forms, each forwarding to the matching one here.
    /// </summary>
    class FaceCreatorException : CreatorException
    {
        public FaceCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public FaceCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public FaceCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Adds no state; it singles out planar face failures while a FaceCreatorException handler
    /// still catches it.
    /// </summary>
    class PlanarFaceCreatorException : FaceCreatorException
    {
        public PlanarFaceCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public PlanarFaceCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public PlanarFaceCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Conical face failures, with the same three forwarding forms.
    /// </summary>
    class ConicalFaceCreatorException : FaceCreatorException
    {
        public ConicalFaceCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public ConicalFaceCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public ConicalFaceCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    class CylindricalFaceCreatorException : FaceCreatorException
    {
        public CylindricalFaceCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public CylindricalFaceCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public CylindricalFaceCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    class RevolvedFaceCreatorException : FaceCreatorException
    {
        public RevolvedFaceCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public RevolvedFaceCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public RevolvedFaceCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Like the other face kinds it forwards unchanged, so any code passed reaches the base's
    /// ErrorCode as given.
    /// </summary>
    class GenericFaceCreatorException : FaceCreatorException
    {
        public GenericFaceCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public GenericFaceCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public GenericFaceCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Offers all four shapes of the base: message only, with a cause, with a code, or with both.
    /// </summary>
    class SolidBodyCreatorException : CreatorException
    {
        public SolidBodyCreatorException(string message)
           : base(message)
        {
        }

        public SolidBodyCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public SolidBodyCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public SolidBodyCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Parent of the extrusion, loft, pattern, revolution and sweep exceptions, so catching it
    /// handles all six types. Because it declares all four shapes, each subclass mirrors them one
    /// to one.
    /// </summary>
    class FeatureCreatorException : CreatorException
    {
        public FeatureCreatorException(string message)
           : base(message)
        {
        }

        public FeatureCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public FeatureCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public FeatureCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Each form passes straight through FeatureCreatorException to the base, so cause and code
    /// arrive unchanged.
    /// </summary>
    class ExtrusionCreatorException : FeatureCreatorException
    {
        public ExtrusionCreatorException(string message)
           : base(message)
        {
        }

        public ExtrusionCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public ExtrusionCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public ExtrusionCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    class LoftCreatorException : FeatureCreatorException
    {
        public LoftCreatorException(string message)
           : base(message)
        {
        }

        public LoftCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public LoftCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public LoftCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    class PatternCreatorException : FeatureCreatorException
    {
        public PatternCreatorException(string message)
           : base(message)
        {
        }

        public PatternCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public PatternCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public PatternCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    class RevolutionCreatorException : FeatureCreatorException
    {
        public RevolutionCreatorException(string message)
           : base(message)
        {
        }

        public RevolutionCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public RevolutionCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public RevolutionCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Sits under FeatureCreatorException, unlike the sweep-profile exception below.
    /// </summary>
    class SweepCreatorException : FeatureCreatorException
    {
        public SweepCreatorException(string message)
           : base(message)
        {
        }

        public SweepCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public SweepCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public SweepCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Derives directly from CreatorException, not from FeatureCreatorException or
    /// SweepCreatorException, so a handler for either of those does not receive it.
    /// </summary>
    class SweepProfileCreatorException : CreatorException
    {
        public SweepProfileCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public SweepProfileCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Family-parameter failures: a cause argument is required and a code is optional.
    /// </summary>
    class FamilyParameterCreatorException : CreatorException
    {
        public FamilyParameterCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public FamilyParameterCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Besides the cause forms, accepts a code alone, which leaves InnerException null.
    /// </summary>
    class ConnectorCreatorException : CreatorException
    {
        public ConnectorCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public ConnectorCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public ConnectorCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    class ConnectorLinkCreatorException : CreatorException
    {
        public ConnectorLinkCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public ConnectorLinkCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public ConnectorLinkCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Independent sibling of ConnectorLinkCreatorException rather than a subtype, so a catch on
    /// ConnectorLinkCreatorException does not receive it; only a CreatorException handler catches
    /// both.
    /// </summary>
    class ConnectorLinkConnectorMissingCreatorException : CreatorException
    {
        public ConnectorLinkConnectorMissingCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public ConnectorLinkConnectorMissingCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public ConnectorLinkConnectorMissingCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Takes a cause, a code, or both.
    /// </summary>
    class AssetCreatorException : CreatorException
    {
        public AssetCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public AssetCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public AssetCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Material and appearance exceptions take a cause argument in every form; a code can only be
    /// added next to it.
    /// </summary>
    class MaterialCreatorException : CreatorException
    {
        public MaterialCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public MaterialCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    class AppearanceCreatorException : CreatorException
    {
        public AppearanceCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public AppearanceCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }

    /// <summary>
    /// Takes a cause, a code, or both, like the connector and asset exceptions.
    /// </summary>
    class DerivedSubstituteGeometriesCreatorException : CreatorException
    {
        public DerivedSubstituteGeometriesCreatorException(string message, Exception innerException)
           : base(message, innerException)
        {
        }

        public DerivedSubstituteGeometriesCreatorException(string message, ErrorCode errorCode)
           : base(message, errorCode)
        {
        }

        public DerivedSubstituteGeometriesCreatorException(string message, Exception innerException, ErrorCode errorCode)
           : base(message, innerException, errorCode)
        {
        }
    }
}
