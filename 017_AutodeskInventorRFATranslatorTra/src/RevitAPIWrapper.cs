using System;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer
{
#if SECOND_COPY // 016's RevitAPIWrapper (in RevitAPISupport.cs) is built; only typedef<T> below is taken from this file
    /// <summary>
    /// Wrapper class for deprecated Revit methods.
    /// </summary>
    class RevitAPIWrapper
    {
        public static Autodesk.Revit.DB.Reference ReferenceOfReferencePlane(Autodesk.Revit.DB.ReferencePlane referencePlane)
        {
            return referencePlane.Reference;
        }

        public static Autodesk.Revit.DB.Plane PlaneOfReferencePlane(Autodesk.Revit.DB.ReferencePlane referencePlane)
        {
            return referencePlane.Plane;
        }
 
        public static Autodesk.Revit.DB.XYZ NormalOfPlanarFace(Autodesk.Revit.DB.PlanarFace planarFace)
        {
            return planarFace.Normal;
        }
        
        public static Autodesk.Revit.DB.Plane CreatePlaneByNormalAndOrigin(Autodesk.Revit.Creation.Application creationApplication,
            Autodesk.Revit.DB.XYZ normal, Autodesk.Revit.DB.XYZ origin)
        {
            return creationApplication.NewPlane(normal, origin);
        }

        /// <summary>
        /// Gives the Revit Asset type a named wrapper that gets the loose operator and equality
        /// behaviour of typedef.
        /// </summary>
        public class AssetWrapper : typedef<Autodesk.Revit.Utility.Asset>
        {
            public AssetWrapper()
            { }
            public AssetWrapper(Autodesk.Revit.Utility.Asset value)
                : base(value)
            { }
        }

        /// <summary>
        /// The label is passed through unchanged; a null asset returned by Revit is still wrapped,
        /// not rejected.
        /// </summary>
        public static AssetWrapper DeSerializeAsset(byte[] binaryStream, String referenceLabel)
        {
            Autodesk.Revit.Utility.Asset asset = Autodesk.Revit.Utility.AssetInternalUtils.DeSerializeAsset(binaryStream, referenceLabel);
            return new AssetWrapper(asset);
        }
    }
#endif

    /// <summary>
    /// Holds a single value of T and forwards equality, hashing and text to it. Arithmetic and
    /// logic operators work only on primitive numbers, booleans and strings, and otherwise return
    /// the operand unchanged.
    /// </summary>
    public class typedef<T>
    {
        protected T m_value;

        public typedef()
        {
            m_value = default(T);
        }

        public typedef(T value)
        {
            m_value = value;
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            // Another typedef is compared by its wrapped value; a null wrapped value equals only null.
            if (obj is typedef<T>)
            {
                obj = ((typedef<T>)obj).m_value;
            }
            if (m_value == null || obj == null)
            {
                return Object.Equals(m_value, obj);
            }
            if (m_value.GetType() != obj.GetType())
            {
                return false;
            }

            // Compares the wrapped value with the raw value or the other wrapper's value.
            return m_value.Equals(obj);
        }

        public override int GetHashCode()
        {
            return m_value.GetHashCode();
        }

        public override String ToString()
        {
            return m_value.ToString();
        }

        private static bool IsInteger(object value)
        {
            return value is SByte || value is Byte || value is Int16 || value is UInt16
                || value is Int32 || value is UInt32 || value is Int64 || value is UInt64;
        }

        private static bool IsFloatingPoint(object value)
        {
            return value is float || value is double || value is decimal;
        }

        private static bool IsNumeric(object value)
        {
            return IsInteger(value) || IsFloatingPoint(value);
        }

        /// <summary>
        /// Any integer or floating type is widened to decimal, so double values outside the decimal
        /// range throw OverflowException here.
        /// </summary>
        private static decimal GetNumeric(object value)
        {
            if (!IsNumeric(value))
            {
                throw new InvalidOperationException();
            }
            return (decimal)Convert.ChangeType(value, TypeCode.Decimal);
        }

        private static Int64 GetInteger(object value)
        {
            if (!IsInteger(value))
            {
                throw new InvalidOperationException();
            }
            // A UInt64 above Int64.MaxValue throws OverflowException.
            return (Int64)Convert.ChangeType(value, TypeCode.Int64);
        }

        private static decimal GetFloatingPoint(object value)
        {
            if (!IsFloatingPoint(value))
            {
                throw new InvalidOperationException();
            }
            return (decimal)Convert.ChangeType(value, TypeCode.Decimal);
        }

        // !!!NOTE!!!: All the following operator overloading only support 
        // fundemental types, such as numeric types, boolean, enum and string, 
        // no matter whether value to be convert or be operated has overloaded 
        // the corresponding operator/convertion.
        public static implicit operator typedef<T>(T value)
        {
            return new typedef<T>(value);
        }

        public static explicit operator T(typedef<T> value)
        {
            return value.Value;
        }

        public static T operator +(typedef<T> operand)
        {
            T value = operand.m_value;

            if (IsInteger(value))
            {
                // The Int64 or decimal result is converted back to T; for example a typedef<int>
                // yields an int.
                return (T)Convert.ChangeType(GetInteger(value), typeof(T));
            }
            else if (IsFloatingPoint(value))
            {
                return (T)Convert.ChangeType(GetFloatingPoint(value), typeof(T));
            }

            return value;
        }

        public static T operator -(typedef<T> operand)
        {
            T value = operand.m_value;

            if (IsInteger(value))
            {
                return (T)Convert.ChangeType(-GetInteger(value), typeof(T));
            }
            else if (IsFloatingPoint(value))
            {
                return (T)Convert.ChangeType(-GetFloatingPoint(value), typeof(T));
            }

            return value;
        }

        public static T operator !(typedef<T> operand)
        {
            T value = operand.m_value;

            if (value is Boolean)
            {
                return (T)(object)(!(Boolean)Convert.ChangeType(value, TypeCode.Boolean));
            }
            else if (IsNumeric(value))
            {
                decimal val = (decimal)Convert.ChangeType(value, TypeCode.Decimal);
                // Returns 1 or 0, converted to T.
                return (T)Convert.ChangeType((val == 0) ? 1m : 0m, typeof(T));
            }

            try
            {
                // Non-numeric, non-boolean values are returned unchanged.
                return (value == null) ? (T)(object)(null) : value;
            }
            catch (Exception)
            {
                throw new InvalidOperationException();
            }
        }

        public static T operator ~(typedef<T> operand)
        {
            T value = operand.m_value;
            if (IsInteger(value))
            {
                return (T)Convert.ChangeType(~GetInteger(value), typeof(T));
            }

            return value;
        }

        public static bool operator true(typedef<T> operand)
        {
            T value = operand.m_value;
            if (value is bool)
            {
                return (bool)Convert.ChangeType(value, TypeCode.Boolean);
            }
            else if (value is char)
            {
                // A char is true when it is not NUL; the numeric branches below count only
                // strictly positive values as true, so -1 is false.
                return ((char)Convert.ChangeType(value, TypeCode.Char) != (char)0);
            }
            else if (value is String)
            {
                return (!String.IsNullOrEmpty((String)(object)value));
            }
            else if (IsInteger(value))
            {
                return ((Int64)Convert.ChangeType(value, TypeCode.Int64) > 0);
            }
            else if (IsFloatingPoint(value))
            {
                return ((decimal)Convert.ChangeType(value, TypeCode.Decimal) > (decimal)0);
            }

            try
            {
                return (value != null);
            }
            catch (Exception)
            {
                throw new InvalidOperationException();
            }
        }

        public static bool operator false(typedef<T> operand)
        {
            // Relies on operator true, so false is always the exact opposite of true.
            if (operand)
            {
                return false;
            }

            return true;
        }

        public static T operator +(typedef<T> left, typedef<T> right)
        {
            T leftValue = left.m_value;
            T rightValue = right.m_value;

            if ((leftValue is String) && (rightValue is String))
            {
                return (T)(object)((String)(object)leftValue + (String)(object)rightValue);
            }
            else if (IsNumeric(leftValue) && IsNumeric(rightValue))
            {
                // Numeric values are combined as decimal and the result is converted to T.
                return (T)Convert.ChangeType(GetNumeric(leftValue) + GetNumeric(rightValue), typeof(T));
            }

            // When either side is not numeric, the left value is returned and the right one is
            // dropped.
            return leftValue;
        }

        public static T operator -(typedef<T> left, typedef<T> right)
        {
            T leftValue = left.m_value;
            T rightValue = right.m_value;

            if (IsNumeric(leftValue) && IsNumeric(rightValue))
            {
                return (T)Convert.ChangeType(GetNumeric(leftValue) - GetNumeric(rightValue), typeof(T));
            }

            return leftValue;
        }

        public static T operator *(typedef<T> left, typedef<T> right)
        {
            T leftValue = left.m_value;
            T rightValue = right.m_value;

            if (IsNumeric(leftValue) && IsNumeric(rightValue))
            {
                return (T)Convert.ChangeType(GetNumeric(leftValue) * GetNumeric(rightValue), typeof(T));
            }

            return leftValue;
        }

        public static T operator /(typedef<T> left, typedef<T> right)
        {
            T leftValue = left.m_value;
            T rightValue = right.m_value;

            if (IsNumeric(leftValue) && IsNumeric(rightValue))
            {
                // A zero divisor throws DivideByZeroException from decimal division.
                return (T)Convert.ChangeType(GetNumeric(leftValue) / GetNumeric(rightValue), typeof(T));
            }

            return leftValue;
        }

        public static T operator %(typedef<T> left, typedef<T> right)
        {
            T leftValue = left.m_value;
            T rightValue = right.m_value;

            if (IsNumeric(leftValue) && IsNumeric(rightValue))
            {
                return (T)Convert.ChangeType(GetNumeric(leftValue) % GetNumeric(rightValue), typeof(T));
            }

            return leftValue;
        }

        public static T operator &(typedef<T> left, typedef<T> right)
        {
            T leftValue = left.m_value;
            T rightValue = right.m_value;

            if (IsInteger(leftValue) && IsInteger(rightValue))
            {
                return (T)Convert.ChangeType(GetInteger(leftValue) & GetInteger(rightValue), typeof(T));
            }

            return leftValue;
        }

        public static T operator |(typedef<T> left, typedef<T> right)
        {
            T leftValue = left.m_value;
            T rightValue = right.m_value;

            if (IsInteger(leftValue) && IsInteger(rightValue))
            {
                return (T)Convert.ChangeType(GetInteger(leftValue) | GetInteger(rightValue), typeof(T));
            }

            return leftValue;
        }

        public static T operator ^(typedef<T> left, typedef<T> right)
        {
            T leftValue = left.m_value;
            T rightValue = right.m_value;

            if (IsInteger(leftValue) && IsInteger(rightValue))
            {
                return (T)Convert.ChangeType(GetInteger(leftValue) ^ GetInteger(rightValue), typeof(T));
            }

            return leftValue;
        }

        public static T operator <<(typedef<T> left, int right)
        {
            T value = left.m_value;

            if (IsInteger(value))
            {
                return (T)Convert.ChangeType(GetInteger(value) << right, typeof(T));
            }

            return value;
        }

        public static T operator >>(typedef<T> left, int right)
        {
            T value = left.m_value;

            if (IsInteger(value))
            {
                return (T)Convert.ChangeType(GetInteger(value) >> right, typeof(T));
            }

            return value;
        }

        public static bool operator ==(typedef<T> left, typedef<T> right)
        {
            // Object.Equals is used so that comparing with null does not call this operator again.
            if (Object.Equals(left, null))
            {
                return Object.Equals(right, null);
            }

            return left.Equals(right);
        }

        public static bool operator !=(typedef<T> left, typedef<T> right)
        {
            return !(left == right);
        }

        public static bool operator <(typedef<T> left, typedef<T> right)
        {
            T leftValue = left.m_value;
            T rightValue = right.m_value;

            // Non-numeric operands make every ordering operator false, so a < b and a >= b can
            // both be false.
            return IsNumeric(leftValue) && IsNumeric(rightValue) &&
                (GetNumeric(leftValue) < GetNumeric(rightValue));
        }

        public static bool operator >(typedef<T> left, typedef<T> right)
        {
            T leftValue = left.m_value;
            T rightValue = right.m_value;

            return IsNumeric(leftValue) && IsNumeric(rightValue) &&
                (GetNumeric(leftValue) > GetNumeric(rightValue));
        }

        public static bool operator <=(typedef<T> left, typedef<T> right)
        {
            T leftValue = left.m_value;
            T rightValue = right.m_value;

            return IsNumeric(leftValue) && IsNumeric(rightValue) &&
                (GetNumeric(leftValue) <= GetNumeric(rightValue));
        }

        public static bool operator >=(typedef<T> left, typedef<T> right)
        {
            T leftValue = left.m_value;
            T rightValue = right.m_value;

            return IsNumeric(leftValue) && IsNumeric(rightValue) &&
                (GetNumeric(leftValue) >= GetNumeric(rightValue));
        }

        /// <summary>
        /// Virtual so that derived wrappers can intercept reads and writes.
        /// </summary>
        public virtual T Value
        {
            get { return m_value; }
            set { m_value = value; }
        }
    };
}
