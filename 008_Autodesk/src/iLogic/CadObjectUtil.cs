/*
 * Reads a property from any object by name through reflection, so a caller can probe for a
 * property without knowing the object's type.
 */
namespace iLogic
{
	using System;
	using System.Globalization;
	using System.Reflection;

	internal static class CadObjectUtil
	{
		private const BindingFlags kGetInstanceProperty = BindingFlags.Instance | BindingFlags.GetProperty;
		private const BindingFlags kSetInstanceProperty = BindingFlags.Instance | BindingFlags.SetProperty;

		// Return an object corresponding to the value of an instance property.
		public static object GetPropertyValue(object obj, string propertyName)
		{
			if (obj == null)
			{
				throw new ArgumentNullException("obj");
			}
			object propertyValue;
            try
            {
                propertyValue = obj.GetType().InvokeMember(
                    propertyName, BindingFlags.GetProperty, null, obj, null, CultureInfo.CurrentCulture);
            }
            catch {
                // Any failure, such as a missing property or a throwing getter, becomes null, so
                // callers cannot tell a missing property from one whose value is null.
                propertyValue = null;
            }
            return propertyValue;
		}
	}
}
