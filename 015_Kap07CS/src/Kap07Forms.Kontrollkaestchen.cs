using Microsoft.Office.Interop.Word;

namespace Kap07_CS
{
	public partial class Kap07Forms
	{
		/// <summary>
		/// Listing 7.19: true when the range holds exactly one form field and it is a check box.
		/// </summary>
		private bool IstKontrollkästchen(Range rng)
		{
			if (rng.FormFields.Count == 1)
				return rng.FormFields[1].Type == WdFieldType.wdFieldFormCheckBox;
			return false;
		}
	}
}
