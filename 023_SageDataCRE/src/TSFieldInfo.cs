/*
 * Describes one table field by its table name, field name, number, type and description. The
 * values come from an IDataFieldSchema, looked up by field name or by field number, or from XML.
 * GetXml uses reflection to write every public property except Length as an attribute of a
 * FieldInfo element. SetXml reads those attributes back through the matching properties. CompareTo
 * orders instances by field number only.
 */
using System;
using System.Xml;
using System.Data;
using System.Reflection;
using Sage.Data.CRE.Transactional;

namespace Sage.Data.CRE
{
    public class TSFieldInfo : IComparable, ITSFieldInfo
    {
        private string _tableName = null;
        private string _fieldName = null;
        private string _fieldDescription = null;
        private int _num;
        private Type _type;

        public TSFieldInfo(IDataFieldSchema field, string tableName, string fieldName)
        {
            _tableName = tableName;
            _fieldName = fieldName;
            // The number must be resolved first, because the type and description are then looked
            // up by that number.
            _num = field.GetFieldNum(fieldName);
            _type = field.GetFieldType(_num);
            _fieldDescription = field.GetFieldDescription(_num);
        }

        public TSFieldInfo(IDataFieldSchema field, string tableName, int fieldNum)
        {
            _tableName = tableName;
            _num = fieldNum;
            _fieldName = field.GetFieldName(_num);
            _type = field.GetFieldType(_num);
            _fieldDescription = field.GetFieldDescription(_num);
        }

        /// <summary>
        /// Creates a TSFieldInfo from the supplied (un-escaped) XML
        /// </summary>
        public TSFieldInfo(string xml)
        {
            this.SetXml(xml);
        }

        public TSFieldInfo()
        {
        }

        #region ITSFieldInfo Members

        public  System.Type DataType
        {
            get
            {
                return _type;
            }
            set
            {
                _type = value;
            }
        }

        public  int Length
        {
            // Always reports zero, and the setter discards its value, so no length is kept.
            get { return 0; }
            set {  }
        }

        public  string Name
        {
            get
            {
                // Fully qualify the name so that it will insert into any table...
                if (_tableName == null || _tableName.Length <= 0)
                    return _fieldName;
                else
                    return _tableName + "." + _fieldName;
            }
            set
            {
                string fieldName = value;
                // A null value throws here. For "A.B.C", only "A" and "B" are kept. A name without
                // a dot leaves the current table name unchanged.
                if (fieldName.IndexOf(".") != -1)
                {
                    string[] ret = fieldName.Split('.');
                    _tableName = ret[0];
                    _fieldName = ret[1];
                }
                else
                {
                    _fieldName = value;
                }
            }
        }

        public  string Description
        {
            get
            {
                return _fieldDescription;
            }
            set
            {
                _fieldDescription = value;
            }
        }

        public  int FieldNumber
        {
            get
            {
                return _num;
            }
            set
            {
                _num = value;
            }
        }

        public  string GetXml()
        {
            XmlDocument doc = new XmlDocument();

            doc.LoadXml("<FieldInfo/>");

            PropertyInfo[] properties = GetType().GetProperties();
            foreach (PropertyInfo property in properties)
            {
                // Ignore Length because it always reports zero...
                if (property.Name == "Length")
                    continue;
                
                // Create an attribute node for each property
                XmlAttribute attribute = doc.CreateAttribute(property.Name);
                // A null property still gets an attribute, with an empty value, so the attribute
                // set is the same every time.
                object o = property.GetValue(this, null);
                if (o != null)
                    attribute.Value = o.ToString();
                doc.DocumentElement.Attributes.Append(attribute);
            }
            return doc.OuterXml;
        }

        public  void SetXml(string xml)
        {
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.LoadXml(xml);
            
            foreach (XmlAttribute att in doc.DocumentElement.Attributes)
            {
                // GetProperty matches names case-sensitively, and attributes with no matching
                // public property are skipped.
                PropertyInfo prop = GetType().GetProperty(att.Name);
                if (prop != null)
                {
                    if (prop.PropertyType == typeof(Type))
                    {
                        // DataType was written with Type.ToString(), a name without its assembly.
                        // Type.GetType resolves such a name only from the calling assembly or
                        // mscorlib; otherwise it returns null.
                        Type t = Type.GetType(att.Value.ToString());
                        prop.SetValue(this, t, null);
                    }
                    else
                    {
                        // Converts the attribute text, for example FieldNumber "5" becomes the int
                        // 5. A non-numeric value throws out of SetXml.
                        prop.SetValue(this, Convert.ChangeType(att.Value, prop.PropertyType), null);
                    }
                }
            }
        }
        #endregion       
 
        #region IComparable Members

        public int CompareTo(object obj)
        {
            if (obj is TSFieldInfo)
            {
                TSFieldInfo fi = (TSFieldInfo) obj;

                if (this.FieldNumber > fi.FieldNumber)
                {
                    return 1;
                }
                else if (this.FieldNumber < fi.FieldNumber)
                {
                    return -1;
                }
            }
            // Also reached for equal numbers, null, or objects of any other type, which all
            // compare as equal.
            return 0;
        }

        #endregion                      
    }
}
