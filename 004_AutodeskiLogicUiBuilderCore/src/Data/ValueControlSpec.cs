using System.ComponentModel;

namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Base class for any control that has a value, whether that's an iLogic
	/// parameter or an iProperty.
	/// </summary>
	public abstract class ValueControlSpec : ControlSpec
	{
		private bool readOnly = false;
		private bool alwaysReadOnly = false;

		[DefaultValue(false)]
		public bool ReadOnly
		{
			get { return readOnly; }
			// Once AlwaysReadOnly is set, ReadOnly can never be cleared.
			set
			{
				if (alwaysReadOnly)
					readOnly = true;
				else
					readOnly = value;
			}
		}

		[DefaultValue(false)]
		public bool AlwaysReadOnly
		{
			get { return alwaysReadOnly; }
			set
			{
				// Clearing AlwaysReadOnly leaves ReadOnly true until it is set again.
				alwaysReadOnly = value;
				if (alwaysReadOnly)
					ReadOnly = true;
			}
		}
	}
}
