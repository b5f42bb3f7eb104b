/*
 * Checks at run time whether a dynamically typed attribute holds a usable value, rejecting null,
 * one fixed numeric constant, the empty string and false.
 */
using System;

namespace DalvoVel
{
	internal partial class SSDictionaries
	{
		bool OperationAttributeValid(dynamic attribute)
		{
			if (attribute != null)
			{
				if (attribute.GetType() == typeof(double) && attribute != 4.253529586511730747E+37)
				{
					return true;
				}
				if (attribute.GetType() == typeof(int) && attribute != 4.253529586511730747E+37)
				{
					return true;
				}
				if (attribute.GetType() == typeof(string) && !attribute.Equals(""))
				{
					return true;
				}
				// A bool counts as valid only when it is true.
				if (attribute.GetType() == typeof(bool))
				{
					return attribute;
				}
			}
            // Null and any other runtime type, such as float or long, end here because each check
            // compares exact types.
            return false;
        }
	}
}
