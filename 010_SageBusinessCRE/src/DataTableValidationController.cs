/*
 * Holds two switches, one for column-changing and one for row-changing validation events, and both
 * start as true. The class only stores the flags; deciding what each flag turns off is left to
 * whatever code reads them.
 */
using System.ComponentModel;

namespace Sage.Business.CRE
{
	public sealed class DataTableValidationController
	{
		private bool _enableColumnChangingValidation = true;
		private bool _enableRowChangingValidation = true;

		public DataTableValidationController()
		{
		}

		[Description("Enable/Disable column validation events")]
		public bool EnableColumnChangingValidation
		{
			get
			{
				return _enableColumnChangingValidation;
			}
			set
			{
				_enableColumnChangingValidation = value;
			}
		}

		[Description("Enable/Disable row validation events")]
		public bool EnableRowChangingValidation
		{
			get
			{
				return _enableRowChangingValidation;
			}
			set
			{
				_enableRowChangingValidation = value;
			}
		}
	}
}
