/*
 * Loads an XML document of field overrides, either from a TS.dct.ovr file in the accounting
 * miscellaneous folder or from a supplied string, and applies it to DataRows. BuildHashes runs
 * once, at construction, and indexes each FieldOverride element by table name and by a combined
 * table and field key. HasOverrides then checks the table index, and ProcessRow copies the
 * matching element's other attributes onto the row's columns. When the file is absent, _document
 * stays null and both methods do nothing.
 */
using System;
using System.Xml;
using System.IO;
using System.Data;
using System.Collections;
using Sage.Configuration;
using Sage.Data.CRE.Transactional;

namespace Sage.Data.CRE
{
    /// <summary>
    /// This class allows read only field definition overrides specified in the TS.DCT.ovr file.
    /// </summary>    
    public class FieldDefinitionOverrides
    {
        const string FieldName = "FIELD_NAME";
        const string TableName = "TABLE_NAME";
        private XmlDocument _document = null;
        /// <summary>
        /// Acts as a set of table names that have at least one override; the stored value is always
        /// true, so only key presence matters.
        /// </summary>
        private Hashtable _tableInDatabase = new Hashtable();
        private Hashtable _tableFieldToXmlNode = new Hashtable();

        public FieldDefinitionOverrides()
        {
            if (File.Exists(Path.Combine(Paths.AccountingPaths.MiscellaneousFolder, "TS.dct.ovr")))
            {
                _document = new XmlDocument();
                // With no resolver, the loader does not fetch external DTDs or entities named in
                // the document.
                _document.XmlResolver = null;
                _document.Load(Path.Combine(Paths.AccountingPaths.MiscellaneousFolder, "TS.dct.ovr"));

                BuildHashes();
            }
        }

        public FieldDefinitionOverrides(string data)
        {
            _document = new XmlDocument();
            _document.XmlResolver = null;
            _document.LoadXml(data);
            BuildHashes();
        }

        public bool HasOverrides(string tableName)
        {
            if (_document == null)
                return false;

            bool ret = false;
            try
            {
                // A missing key gives null here; a null tableName throws inside the Hashtable, and
                // the catch turns that into false.
                object o = _tableInDatabase[tableName];
                if (o != null)
                    ret = true;
            }
            catch { }
            return ret;
        }

        public void ProcessRow(string tableName, DataRow row)
        {
            try
            {
                if (_document == null)
                    return;

                string fieldName = row[FieldName].ToString();
                XmlNode node = _tableFieldToXmlNode[TableFieldKey(tableName, fieldName)] as XmlNode;
                if (node != null)
                {
                    foreach (XmlAttribute att in node.Attributes)
                    {
                        // Every other attribute name is taken as a column name, so LENGTH="10"
                        // sets row["LENGTH"] to "10".
                        if (att.Name != TableName && att.Name != FieldName)
                        {
                            try
                            {
                                // An unknown column or failed conversion is ignored here, so the
                                // remaining attributes still apply.
                                row[att.Name] = att.Value;
                            }
                            catch { }
                        }
                    }
                }
            }
            catch { }
        }

        private void BuildHashes()
        {
            XmlNodeList nodes = _document.SelectNodes("//FieldOverride");
            foreach (XmlNode node in nodes)
            {
                string tableName = node.Attributes[TableName].Value;
                string fieldName = node.Attributes[FieldName].Value;

                if (!_tableInDatabase.Contains(tableName))
                    _tableInDatabase.Add(tableName, true);
                // Hashtable.Add throws on a duplicate key, so two overrides for the same table and
                // field abort construction.
                _tableFieldToXmlNode.Add(TableFieldKey(tableName, fieldName), node);
            }
        }

        private string TableFieldKey(string tableName, string fieldName)
        {
            // For table ORDERS and field QTY, this gives the key "ORDERS||!!||QTY".
            return String.Format("{0}||!!||{1}", tableName, fieldName);
        }
    }
}
