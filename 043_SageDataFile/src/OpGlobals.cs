/*
 * Event argument types reused across notifications. Internal Update methods change their values in
 * place, and Clone returns a shallow MemberwiseClone copy for handlers that need to keep one.
 */
using System;

namespace Sage.Data.File {

   public class ConditionValidationEventArgs : EventArgs, ICloneable {
      public OpConditions Condition    {get {return _cond;}}
      
      public bool         StartValidation {get {return _start;}}
      /// <summary>
      /// FinishValidation is always the inverse of StartValidation; a new instance reports a start.
      /// </summary>
      public bool         FinishValidation {get {return !_start;}}
      
      public bool         HasCondition {get {return _hasCond;}}


      internal void Update(OpConditions cond, bool start, bool hasCond) {
         _cond    = cond;
         _start   = start;
         _hasCond = hasCond;
      }

      public object Clone() {
         return this.MemberwiseClone ();
      }

      private OpConditions _cond;
      private bool _hasCond;
      private bool _start = true;
   }

   public class ProgressEventArgs : EventArgs, ICloneable {
      public string Description {get {return _desc;}}
      public int    MinValue    {get {return _min;}}
      public int    MaxValue    {get {return _max;}}
      public int    Value       {get {return _val;}}

      internal void Update(string desc, int min, int max, int val) {
         // A null description becomes empty, reversed bounds are swapped and the value is clamped
         // into them. For example, Update(null, 100, 0, 150) stores min 0, max 100 and value 100.
         _desc = ((desc == null) ? string.Empty : desc);

         if (min <= max) {
            _min = min;
            _max = max; 
         }
         else {
            _min = max;
            _max = min;
         }

         if ((val >= _min) && (val <= _max)) {
            _val = val;
         }
         else if (val < _min) {
            _val = _min;
         }
         else {
            _val = _max;
         }
      }

      public object Clone() {
         return this.MemberwiseClone ();
      }

      /// <summary>
      /// Defaults give a 0 to 100 range at value 0 before the first Update.
      /// </summary>
      private string _desc = string.Empty;
      private int    _min  = 0;
      private int    _max  = 100;
      private int    _val  = 0;
   }
}
