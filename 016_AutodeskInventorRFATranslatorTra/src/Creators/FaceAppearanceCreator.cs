/*
 * Applies an appearance to one face of the translated model by painting a material onto the
 * matching Revit faces. Create looks up the face record and asks a face creator from the factory
 * for the matching Revit faces and their owning element. It then creates the asset, builds a
 * material from it, and paints each face. Failures from each stage are wrapped as
 * AppearanceCreatorException, logged against the face id, and rethrown.
 */
using System;
using System.Collections.Generic;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
	internal class FaceAppearanceCreator : IFaceAppearanceCreator
	{
		private ElementManager _elementManager;

		private IRevitElementManager _revitElementManager;

		private IFaceCreatorFactory _faceCreatorFactory;

		private IRevitObjectFactory _revitObjectFactory;

		private IRevitParameterUtil _revitParameterUtil;

		private IAssetCreator _assetCreator;

		private IMaterialCreator _materialCreator;

		private ICreatorLogWriter _logWriter;

		public FaceAppearanceCreator(ElementManager elementManager, IRevitElementManager revitElementManager, IFaceCreatorFactory faceCreatorFactory, IRevitObjectFactory revitObjectFactory, IRevitParameterUtil revitParameterUtil, IAssetCreator assetCreator, IMaterialCreator materialCreator, ICreatorLogWriter logWriter)
		{
			_elementManager = elementManager;
			_revitElementManager = revitElementManager;
			_faceCreatorFactory = faceCreatorFactory;
			_revitObjectFactory = revitObjectFactory;
			_revitParameterUtil = revitParameterUtil;
			_assetCreator = assetCreator;
			_materialCreator = materialCreator;
			_logWriter = logWriter;
		}

		public void Create(FaceAppearanceData faceAppearanceData)
		{
			try
			{
				try
				{
					// The as-cast yields null when the id is missing or is not a face, and that
					// null goes straight to the factory.
					IFace iFaceData = _elementManager.FindElement(faceAppearanceData.FaceId) as IFace;
					IFaceCreator faceCreator = _faceCreatorFactory.GetFaceCreator(iFaceData);
					CombinableElement revitElement = null;
					IEnumerable<Face> enumerable = faceCreator.CreateMultiple(iFaceData, out revitElement);
					// Both results are needed: PaintFace takes the owning element's id as well as
					// each face.
					if (enumerable == null || revitElement == null)
					{
						throw new AppearanceCreatorException("Face matching failed", null);
					}
					// Face matching runs first, so a failed match stops before any asset or
					// material is created.
					Asset asset = _elementManager.FindElement<Asset>(faceAppearanceData.AssetId);
					if (asset == null)
					{
						throw new AppearanceCreatorException("FaceAppearanceCreator failed", null, Component.ErrorDefinitions.ErrorCode.ParameterElementNotSupportIt);
					}
					// The asset is created before the material because the material is built from
					// it.
					_assetCreator.Create(asset);
					Material material = _materialCreator.Create(asset);
					foreach (Face item in enumerable)
					{
						_revitObjectFactory.PaintFace(revitElement.Id, item, material.Id);
					}
				}
				catch (FaceCreatorException innerException)
				{
					throw new AppearanceCreatorException("Face matching failed", innerException, Component.ErrorDefinitions.ErrorCode.ParameterElementNotSupportIt);
				}
				catch (AssetCreatorException innerException2)
				{
					throw new AppearanceCreatorException("AssetCreator failed", innerException2, Component.ErrorDefinitions.ErrorCode.ParameterElementNotSupportIt);
				}
				catch (MaterialCreatorException innerException3)
				{
					throw new AppearanceCreatorException("MaterialCreator failed", innerException3, Component.ErrorDefinitions.ErrorCode.ParameterElementNotSupportIt);
				}
				catch (TransactionFailException innerException4)
				{
					throw new AppearanceCreatorException("FaceAppearanceCreator failed", innerException4, Component.ErrorDefinitions.ErrorCode.ParameterElementNotSupportIt);
				}
				catch (Autodesk.Revit.Exceptions.ApplicationException innerException5)
				{
					throw new AppearanceCreatorException("FaceAppearanceCreator failed", innerException5, Component.ErrorDefinitions.ErrorCode.ParameterElementNotSupportIt);
				}
			}
			catch (AppearanceCreatorException ex)
			{
				_logWriter.ReportError(faceAppearanceData.FaceId, ex.ErrorCode, ex.Message);
				throw;
			}
		}
	}
}
