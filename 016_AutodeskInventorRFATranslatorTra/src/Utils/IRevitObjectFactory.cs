using Autodesk.Revit.DB;
using System.Collections.Generic;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Plumbing;
using Autodesk.Revit.DB.Structure;
using Autodesk.Revit.DB.Electrical;
using AssetWrapper = Autodesk.Inventor.RFATranslator.Translate.RevitServer.RevitAPIWrapper.AssetWrapper;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    /// <summary>
    /// Interface for Revit element creation and reference.
    /// </summary>
    internal interface IRevitObjectFactory
    {
        //
        // Summary:
        //     Gets an element of the current document given its type and element ID.
        //
        // Type parameters:
        //   T:
        //     The type of the element.
        //
        // Parameters:
        //   elementId:
        //     The ElementId of the element.
        //
        // Returns:
        //     The element, or null if the element is not present in the current document.
        T GetElement<T>(ElementId elementId) where T : Element;
        //
        // Summary:
        //     Gets an element in the current document given its type and a reference to that
        //     element.
        //
        // Type parameters:
        //   T:
        //     The type of the element.
        //
        // Parameters:
        //   reference:
        //     A valid reference to an element in the current document.
        //
        // Returns:
        //     The element, or null if the element is not present in the current document.

        T GetElement<T>(Reference elementRef) where T : Element;
        //
        // Summary:
        //     Sets the visibility of an element to false.
        //
        // Parameters:
        //   combineElement:
        //     The combine element set to invisible.
        void SetElementInvisible(CombinableElement combineElement);

        //
        // Summary:
        //     Sets categories for revit family.
        //
        // Parameters:
        //   builtInCategory:
        //     category to associates
        //
        //   omniClassNumber:
        //     omni class number to associates
        void SetFamilyCategory(BuiltInCategory builtInCategory, string omniClassNumber);

        //
        // Summary:
        //     Flips the sketch plane direction from the XYZ,YZ to the XYZ,ZX axis or from
        //     the XZ,YZ to the XZ,ZY axis.
        //
        // Parameters:
        //   sketchPlane:
        //     The sketch object to flip.
        void FlipSketchPlane(SketchPlane sketchPlane);
        //
        // Summary:
        //     Rotates an element around a specified axis up to 180 degrees.
        //
        // Parameters:
        //   element:
        //     The element to rotate.
        //
        //   axis:
        //     The rotation axis.
        //
        //   angle:
        //     Angle in radians, between 0 and Math.PI.
        void RotateElement(Element element, Line axis, double angle);
        //
        // Summary:
        //     Changes material of a face, which can be found in specified element.
        //
        // Parameters:
        //   elementId:
        //     Id of element, to which face belongs.
        //
        //   face:
        //     Face of the element.
        //
        //   materialId:
        //     Material Id to assign to the face.
        void PaintFace(ElementId elementId, Face face, ElementId materialId);
        /// <summary>
        /// Joins the elements in the array into one combined element and returns it. Build the
        /// array with NewCombineElementArray so every member comes from the same family document.
        /// </summary>
        CombinableElement CombineElements(CombinableElementArray combineElementArray);
        /// <summary>
        /// Copies the given elements with the transform applied and returns the ids of the new
        /// copies. Read the returned collection rather than the input ids when you work on the
        /// copies afterwards.
        /// </summary>
        ICollection<ElementId> CopyElements(ICollection<ElementId> elements, Transform transform);
        /// <summary>
        /// Reads the appearance asset currently set on the family, wrapped in the RevitAPIWrapper
        /// type so callers need not touch the raw asset API.
        /// </summary>
        AssetWrapper GetFamilyAppearance();
        /// <summary>
        /// Sets the family appearance under the given name. Pass an asset from GetFamilyAppearance
        /// or CreateAsset so the wrapper types match.
        /// </summary>
        void SetFamilyAppearance(string name, AssetWrapper asset);
        /// <summary>
        /// Builds an appearance asset from raw bytes, with referenceLabel as its label. The bytes
        /// are passed through as given, so the caller must supply data in the form the asset reader
        /// expects.
        /// </summary>
        AssetWrapper CreateAsset(byte[] binaryStream, string referenceLabel);
        /// <summary>
        /// Creates a new material whose appearance is the given asset. Material names must be
        /// unique within a Revit document, so choose a name that is not already in use.
        /// </summary>
        Material CreateAppearanceMaterial(string name, AssetWrapper asset);
        /// <summary>
        /// Duplicates an existing material and then gives the copy the named appearance asset. The
        /// source material is left unchanged, so other elements that use it keep their look.
        /// </summary>
        Material DuplicateMaterial(Material material, string appearanceName, AssetWrapper asset);

        //
        // Summary:
        //     Creates a new Alignment and adds it to the document.A new Alignment creates
        //     constrains which forces two parts of elements(e.g.an edge of a wall and the
        //     edge of a text note) to always be located together.
        //
        // Parameters:
        //   view:
        //     The view in which dimension should added.
        //
        //   reference1:
        //     A associative reference to a linear object which will be aligned with the reference2.
        //
        //   reference2:
        //     A associative reference to a linear object which will be aligned with the reference1.
        Dimension NewAlignment(View view, Reference reference1, Reference reference2);
        //
        // Summary:
        //     creates arc.
        //
        // Parameters:
        //   end0:
        //     The first endpoint of the arc.
        //
        //   end1:
        //     The second endpoint of the arc.
        //
        //   pointOnArc:
        //     A point on the arc, between the first and second endpoints.
        Arc NewArc(XYZ end0, XYZ end1, XYZ pointOnArc);


        //
        // Summary:
        //     creates circle.
        //
        // Parameters:
        //   plane:
        //     The plane of the circle.
        //
        //   radius:
        //     The radius of the circle.
        Arc NewCircle(Plane plane, double radius);
        //
        // Summary:
        //     Creates a new CombineElementArray.
        //
        // Returns:
        //     The created CombineElementArray.
        CombinableElementArray NewCombineElementArray();
        //
        // Summary:
        //     Creates a new empty curve array.
        //
        // Returns:
        //     The new empty curve array.
        CurveArray NewCurveArray();
        //
        // Summary:
        //     Creates a new empty CurveArrArray.
        //
        // Returns:
        //     A new, empty CurveArrArray.
        CurveArrArray NewCurveArrArray();
        //
        // Summary:
        //     Creates a new Dimension and adds it to the document.A new Dimension creates
        //     constrains to associated reference planes, which forces two reference planes
        //     to always have the specified distance between them.
        //
        // Parameters:
        //   view:
        //     The view in which dimension should added.
        //
        //   referencePlane1:
        //     A reference plane to associated.
        //
        //   referencePlane2:
        //     A reference plane to associated.
        //
        //   parameter:
        //     Family parameter associated to the new dimension.
        Dimension NewDimension(View view, ReferencePlane referencePlane1, ReferencePlane referencePlane2,
            FamilyParameter parameter);
        //
        // Summary:
        //     Creates a new extrusion by sweeping the profile along a straight line.
        //
        // Parameters:
        //   sketchPlane:
        //     The plane of the profile. Cannot be null.
        //
        //   profile:
        //     The closed loop curves in the sketch plane that are revolved. Cannot be null.
        //
        //   startOffset:
        //     The extrusion amount (in feet) on the front side of the sketch plane
        //
        //   endOffset:
        //     The extrusion amount (in feet) on the back side of the sketch plane
        //
        //   isSolid:
        //     The boolean value, which determines whether the created Extrusion will be solid.
        Extrusion NewExtrusion(SketchPlane sketchPlane, CurveArrArray profile, double startOffset,
            double endOffset, bool isSolid);
        //
        // Summary:
        //     Creates a form that is computed from an extrusion.
        //
        // Parameters:
        //   sketchPlane:
        //     The sketch plane of the profile loops.
        //
        //   profile:
        //     A list of one or more loops that define the extrusion. Loops are a sequence
        //     of curves you can create using Autodesk.Revit.Creation.Application.NewCurveArray.
        //     The curve normals follow the right hand rule.
        //
        //   extent:
        //     The direction and length of the extrusion.
        //
        //   isSolid:
        //     If True, the extrusion form is a solid. If False, the extrusion form is a surface.
        Form NewExtrusionForm(SketchPlane sketchPlane, ReferenceArray profile, XYZ extent, bool isSolid);
        //
        // Summary:
        //     Creates a new FamilyParameter.
        //
        // Parameters:
        //   parameterName:
        //     A name of the new FamilyParameter. It should be not empty and should be unique.
        //
        //   parameterGroup:
        //     Parameter group.
        //
        //   parameterType:
        //     The parameter type of the new FamilyParameter.
        //
        //   isInstance:
        //     If True value of new FamilyParameter is different in every instance of family,
        //     and could be changed through the API.If False value of new FamilyParameter
        //     is the same for every instance of the family and is determined at design time.
        //
        // Returns:
        //     A newly created FamilyParameter.
        FamilyParameter NewFamilyParameter(string parameterName, BuiltInParameterGroup parameterGroup,
            ParameterType parameterType, bool isInstance);
        /// <summary>
        /// Each connector factory takes a reference to a planar face plus an edge on that face. The
        /// edge usually comes from IRevitMatchingManager.GetMatchedEdgeOnPlanarFace, which keeps
        /// face and edge consistent.
        /// </summary>
        ConnectorElement NewCableTrayConnector(Reference planarFace, Edge edge);
        /// <summary>
        /// Same face and edge contract as NewCableTrayConnector, but for conduit.
        /// </summary>
        ConnectorElement NewConduitConnector(Reference planarFace, Edge edge);
        /// <summary>
        /// The duct system type and the profile shape set how the connector is classified and
        /// sized. Use a profile shape that fits the edge, for example a round profile on a circular
        /// edge.
        /// </summary>
        ConnectorElement NewDuctConnector(DuctSystemType ductSystemType, ConnectorProfileType profileShape,
            Reference planarFace, Edge edge);
        /// <summary>
        /// Creates a named load classification. Electrical connectors can refer to it through their
        /// parameters.
        /// </summary>
        ElectricalLoadClassification NewElectricalLoadClassification(string name);
        /// <summary>
        /// The electrical system type sets the connector's domain within electrical systems. The
        /// face and edge rules are the same as for the other connector factories.
        /// </summary>
        ConnectorElement NewElectricalConnector(ElectricalSystemType electricalSystemType, Reference planarFace,
            Edge edge);
        /// <summary>
        /// The pipe system type classifies the connector within piping systems. The face and edge
        /// rules are the same as for the other connector factories.
        /// </summary>
        ConnectorElement NewPipeConnector(PipeSystemType pipeSystemType, Reference planarFace, Edge edge);

        //
        // Summary:
        //     Creates a new FilteredElementCollector.
        //
        // Returns:
        //     The created FilteredElementCollector.
        FilteredElementCollector NewFilteredElementCollector();
        //
        // Summary:
        //     Creates a Line as a bound curve.
        //
        // Parameters:
        //   endpoint1:
        //     The first endpoint.
        //
        //   endpoint2:
        //     The second endpoint.
        Line NewLineBound(XYZ endpoint1, XYZ endpoint2);
        /// <summary>
        /// Returns geometry options. These control detail level and whether references are computed
        /// when element geometry is read.
        /// </summary>
        Options NewOptions();
        /// <summary>
        /// The argument order is normal first, then origin. Swapping them still compiles, because
        /// both are XYZ, but it gives a different plane.
        /// </summary>
        Plane NewPlane(XYZ normal, XYZ origin);
        /// <summary>
        /// Returns an empty reference array to fill with profile or path references for
        /// NewExtrusionForm, NewSweep and NewSweepForm.
        /// </summary>
        ReferenceArray NewReferenceArray();
        /// <summary>
        /// The curve must lie in the sketch plane. The Revit API rejects curves that are off the
        /// plane.
        /// </summary>
        ModelCurve NewModelCurve(Curve geometryCurve, SketchPlane sketchPlane);
        /// <summary>
        /// Same in-plane rule as NewModelCurve, but the result is a reference line rather than
        /// visible model geometry.
        /// </summary>
        ModelCurve NewReferenceCurve(Curve geometryCurve, SketchPlane sketchPlane);
        /// <summary>
        /// Creates a reference point at the given position, in document coordinates.
        /// </summary>
        ReferencePoint NewReferencePoint(XYZ xyz);
        /// <summary>
        /// bubbleEnd and freeEnd set the line of the plane as seen in the view, and cutVec sets its
        /// tilt. cutVec must not be parallel to that line, or no plane can be formed.
        /// </summary>
        ReferencePlane NewReferencePlane(XYZ bubbleEnd, XYZ freeEnd, XYZ cutVec, View view);
        /// <summary>
        /// The three points must not be collinear. revitPlaneNormal picks which side the result
        /// faces, because the points alone leave the normal's sign open.
        /// </summary>
        ReferencePlane NewReferencePlaneByPoints(XYZ bubbleEnd,XYZ freeEnd,XYZ thirdPt,XYZ revitPlaneNormal, View view);
        //
        // Summary:
        //     Creates a new revolution by sweeping the profile around a given axis.
        //
        // Parameters:
        //   sketchPlane:
        //     The plane of the profile. Cannot be null.
        //
        //   profile:
        //     The closed loop curves in the sketch plane that are revolved. Cannot be null.
        //
        //   axis:
        //     The axis around which to sweep.
        //
        //   startAngle:
        //     The start angle of the revolution in radians.
        //
        //   endAngle:
        //     The end angle of the revolution in radians.
        //
        //   isSolid:
        //     The boolean value, which determines whether the created Revolution will be solid.
        Revolution NewRevolution(SketchPlane sketchPlane, CurveArrArray profile, Line axis, double startAngle,
            double endAngle, bool isSolid);
        //
        // Summary:
        //     Creates and new SketchPlane in document.
        //
        // Parameters:
        //   plane:
        //     The object representing plane, which will be part of created SketchPlane.
        //
        // Returns:
        //     New SketchPlane object.
        SketchPlane NewSketchPlane(Plane plane);
        /// <summary>
        /// Builds the sketch plane from an existing planar face. The plane stays tied to the face
        /// rather than copying its geometry.
        /// </summary>
        SketchPlane NewSketchPlane(PlanarFace planarFace);

        //
        // Summary:
        //     Creates a new SketchPlane and adds it to the document.
        //
        // Parameters:
        //   referencePlaneId:
        //     The id of the ReferencePlane to be used to create the SketchPlane. It must
        //     be a valid ElementId to a ReferencePlane in the associated family document.The
        //     normal of the ReferencePlane must not be contained in the other SketchPlane
        //     elements in the document.
        //
        // Returns:
        //     The created SketchPlane.
        SketchPlane NewSketchPlane(ElementId referencePlaneId);
        //
        // Summary:
        //     Creates a new sweep by sweeping a profile along a path.
        //
        // Parameters:
        //   path:
        //     The path the profile will sweep along
        //
        //   profile:
        //     The profile the sweep is swept along
        //
        //   profileLocationCurveIndex:
        //     The index of the curve in the profile that indicates the profile plane normal
        //
        //   profileLocation:
        //     The method of aligning the profile plane along the path
        //
        //   isSolid:
        //     If true, the sweep will be solid, if false it will be an empty shell
        Sweep NewSweep(ReferenceArray path, SweepProfile profile, int profileLocationCurveIndex,
            ProfilePlaneLocation profileLocation, bool isSolid);
        //
        // Summary:
        //     Creates a form that is computed from a sweep.
        //
        // Parameters:
        //   path:
        //     A list of edges that define the path of the sweep.
        //
        //   profile:
        //     A list of ReferenceArrays that define the profile of the sweep. The profile
        //     should be a plane figure, and each ReferenceArray should define a loop on that
        //     plane.
        //
        //   isSolid:
        //     If True, the form is a solid. If False, the form is a surface.
        Form NewSweepForm(ReferenceArray path, ReferenceArrayArray profile, bool isSolid);
        //
        // Summary:
        //     Creates a new SweepProfile.
        //
        // Parameters:
        //   curArrArr:
        //     A curve array array that contains a list of one or more closed loops. The first
        //     loop is the outer boundary and all loops must not intersect each other.
        //
        // Returns:
        //     A newly created SweepProfile.
        SweepProfile NewSweepProfile(CurveArrArray curArrArr);
        //
        // Summary:
        //     Creates a form that is computed from a loft.
        //
        // Parameters:
        //   profiles:
        //     A list of two or more ReferenceArrays that define the profile of the loft. Each
        //     profiles should be a plane figure, and each ReferenceArray defines a loop.
        //
        //   isSolid:
        //     If True, the form is a solid. If False, the form is a surface.
        Form NewLoft(ReferenceArrayArray profiles, bool isSolid);
        //
        // Summary:
        //     Creates a new Transaction with a given name to manage database changes on a
        //     document.
        //
        // Parameters:
        //   name:
        //     A description of the transaction.
        //
        // Returns:
        //     A new Transaction with a given name.
        Transaction NewTransaction(string name);
        //
        // Summary:
        //     Creates a new Transform object.
        //
        // Returns:
        //     The new transform object.
        Transform NewTransform();
        //
        // Summary:
        //     Creates a new XYZ object.
        //
        // Parameters:
        //   x:
        //     The x value of the new XYZ.
        //
        //   y:
        //     The y value of the new XYZ.
        //
        //   z:
        //     The z value of the new XYZ.
        //
        // Returns:
        //     The new XYZ object.
        XYZ NewXYZ(double x, double y, double z);
        /// <summary>
        /// Creates a 3D isometric view. The id must belong to a view family type for 3D views.
        /// </summary>
        View3D CreateIsometric(ElementId viewFamilyTypeId);
        /// <summary>
        /// Separate from NewOptions, but also returns a geometry Options object. Check which one a
        /// caller relies on before merging the two.
        /// </summary>
        Options NewGeometryOptions();
        /// <summary>
        /// Commits the transaction. errorMessage is the text to report if the commit does not
        /// succeed.
        /// </summary>
        void CommitTransaction(Transaction transaction, string errorMessage);
    }
}
