/*
 * Carries one SQL parameter value with an optional name and a DbType inferred from the value's
 * runtime type each time the value is set; the Value getter maps null to DBNull and reformats date
 * values.
 */
using System;
using System.Data;

namespace Fensavex.Db
{
    public class Parameter
    {
        private object _Value;

        /// <summary>
        /// Boxed nullables arrive as their underlying type or as null, so the plain checks decide;
        /// null and unlisted types such as Guid or byte[] give DbType.Object.
        /// </summary>
        public static DbType GetDbType(object value)
        {
            if (value is byte || value is byte?)
            {
                return DbType.Byte;
            }
            if (value is short || value is short?)
            {
                return DbType.Int16;
            }
            if (value is int || value is int?)
            {
                return DbType.Int32;
            }
            if (value is long || value is long?)
            {
                return DbType.Int64;
            }
            if (value is float || value is float?)
            {
                return DbType.Single;
            }
            if (value is double || value is double?)
            {
                return DbType.Double;
            }
            if (value is decimal || value is decimal?)
            {
                return DbType.Decimal;
            }
            if (value is bool || value is bool?)
            {
                return DbType.Boolean;
            }
            if (value is DateTime || value is DateTime?)
            {
                return DbType.DateTime;
            }
            if (value is string)
            {
                return DbType.String;
            }
            return DbType.Object;
        }

        public Parameter(object value)
        {
            Value = value;
        }

        public Parameter(string name, object value)
        {
            Name = name;
            Value = value;
        }

        /// <summary>
        /// Setting Value recomputes this, so assign DbType after Value to override the inferred
        /// type.
        /// </summary>
        public DbType DbType
        {
            get;
            set;
        }

        public string Name
        {
            get;
            set;
        }

        public object Value
        {
            get
            {
                if (_Value == null)
                {
                    return DBNull.Value;
                }
                // DateTime parameters are returned as text in yyyy-MM-dd HH:mm:ss form, parsed
                // from the value's ToString, so a string value tagged DateTime by hand is
                // normalised the same way.
                if (DbType == DbType.DateTime && _Value != null)
                {
                    return DateTime.Parse(_Value.ToString()).ToString("yyyy-MM-dd HH:mm:ss");
                }
                return _Value;
            }
            set
            {
                _Value = value;
                DbType = GetDbType(value);
            }
        }

        /// <summary>
        /// The value exactly as stored, null included, without the DBNull or date conversion.
        /// </summary>
        public object RowValue
        {
            get
            {
                return _Value;
            }
        }

        /// <summary>
        /// Two parameters are equal when name, raw value and DbType all match; otherwise equality
        /// falls back to reference identity.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }
            Parameter param = obj as Parameter;
            if (param == null)
            {
                return false;
            }
            if (param.Name == Name && Equals(param.RowValue, RowValue) && param.DbType == DbType)
            {
                return true;
            }
            return base.Equals(obj);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
    }
}
