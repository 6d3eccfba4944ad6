using System;
using System.Collections;

namespace Sage.Services
{
    /// <summary> An array list that only contains unique items based on the key value of the object </summary>
    public class UniqueArrayList : ArrayList
    {
        #region private members
        private ArrayList _uniqueProperties = new ArrayList();
        #endregion
        #region public methods
        public ArrayList UniqueProperties
        {
            get { return this._uniqueProperties; }
            set { this._uniqueProperties = value; }
        }

        /// <summary>
        /// Rejects any item whose configured properties all equal an existing item's; the check is
        /// linear, so n adds cost O(n²).
        /// </summary>
        public override int Add(object value)
        {
            foreach (Object thisValue in this)
                if (Compare(value, thisValue))
                    throw new System.ArgumentException("This object is not unique within this list.");
            return base.Add(value);
        }
        #endregion

        #region private methods
        /// <summary>
        /// With no unique properties every pair compares equal, so only the first Add succeeds. A
        /// null property value compares equal only to another null, and a missing
        /// property name throws.
        /// </summary>
        private bool Compare(Object one, Object two)
        {
            bool returnValue = true;
            foreach (String prop in this._uniqueProperties)
            {
                Object objone = one.GetType().GetProperty(prop).GetValue(one, null);
                Object objtwo = two.GetType().GetProperty(prop).GetValue(two, null);
                if (!Object.Equals(objone, objtwo))
                    returnValue = false;
            }
            return returnValue;
        }
        #endregion
    }
}
