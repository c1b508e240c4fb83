using System.Windows.Forms;
using Microsoft.Office.Interop.Word;

namespace Kap07_CS
{
	public partial class Kap07Table
	{
		#region Tabellen direkt formatieren

		/// <summary>
		/// Formats the table of the selection directly: borders, a shaded bold heading row and
		/// centred rows.
		/// </summary>
		private void DirektformatierungenInTabelle_CS()
		{
			Table myTable;

			if ((bool)wdApp.Selection.get_Information(WdInformation.wdWithInTable) == true)
			{
				myTable = wdApp.Selection.Tables[1];

				// Rahmenlinien: außen doppelt, innen einfach
				myTable.Borders.OutsideLineStyle = WdLineStyle.wdLineStyleDouble;
				myTable.Borders.InsideLineStyle = WdLineStyle.wdLineStyleSingle;

				// erste Zeile grau schattiert und fett
				myTable.Rows[1].Shading.BackgroundPatternColor = WdColor.wdColorGray25;
				myTable.Rows[1].Range.Font.Bold = -1;

				// Zeilen auf der Seite zentrieren
				myTable.Rows.Alignment = WdRowAlignment.wdAlignRowCenter;
			}
			else
			{
				MessageBox.Show("Die Markierung liegt ausserhalb einer Tabelle.");
			}
		}
		#endregion
	}
}
