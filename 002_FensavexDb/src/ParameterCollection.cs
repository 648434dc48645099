/*
 * List of Parameter objects with lookup by name, feeding the parameter lists taken by Commander's
 * methods.
 */
using System.Collections.Generic;
using System.Linq;

namespace Fensavex.Db
{
    public class ParameterCollection : List<Parameter>
    {
        public ParameterCollection()
        { }

        public ParameterCollection(IEnumerable<Parameter> collection)
        {
            AddRange(collection);
        }

        public ParameterCollection(params Parameter[] collection)
        {
            AddRange(collection);
        }

        /// <summary>
        /// Works on the first parameter with the given name; reading returns the converted Value,
        /// so null comes back as DBNull, and writing a missing name appends a named parameter.
        /// </summary>
        public object this[string name]
        {
            get
            {
                Parameter p = this.Where(p1 => p1.Name == name).FirstOrDefault();
                if (p == null)
                {
                    throw new KeyNotFoundException("指定されたキーはディレクトリ内に存在しませんでした。");
                }
                return p.Value;
            }
            set
            {
                Parameter p = this.Where(p1 => p1.Name == name).FirstOrDefault();
                if (p == null)
                {
                    Append(name, value);
                }
                else
                {
                    p.Value = value;
                }
            }
        }

        /// <summary>
        /// Adds an unnamed parameter; a lookup with a null name finds the first of these.
        /// </summary>
        public void Append(object value)
        {
            Add(new Parameter(value));
        }

        public void Append(string name, object value)
        {
            Add(new Parameter(name, value));
        }
    }
}
