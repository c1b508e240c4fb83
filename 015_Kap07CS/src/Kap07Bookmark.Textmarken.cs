using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Microsoft.Office.Interop.Word;

namespace Kap07_CS
{
	public partial class Kap07Bookmark
	{
		#region Listing 7.4 Daten in Textmarke einfügen

		/// <summary>
		/// Writes data into every bookmark of the active document. Assigning Range.Text replaces
		/// the bookmarked text and deletes the bookmark, so it is added again around the new text.
		/// </summary>
		private void DatenEingeben_CS()
		{
			if (wdApp.Documents.Count < 1 || wdApp.ActiveDocument.Bookmarks.Count < 1)
			{
				MessageBox.Show("Das aktive Dokument enthält keine Textmarken.");
				return;
			}
			Document doc = wdApp.ActiveDocument;

			// Namen zuerst sammeln, da Add die Auflistung verändert
			List<string> namen = new List<string>();
			foreach (Bookmark bm in doc.Bookmarks)
				namen.Add(bm.Name);

			foreach (string name in namen)
			{
				Range rng = doc.Bookmarks[name].Range;
				rng.Text = "Daten für " + name;
				// Textmarke um den neuen Text wieder herstellen
				object ortObjekt = rng;
				doc.Bookmarks.Add(name, ref ortObjekt);
			}
		}
		#endregion

		#region Vordefinierte Textmarken

		private void Listing_VordefinierteTextmarken_Click(object sender, EventArgs e)
		{
			VordefinierteTextmarken_CS();
		}

		/// <summary>
		/// Word keeps predefined bookmarks such as \Para (the paragraph of the selection) and
		/// \EndOfDoc; they are not in the Bookmarks collection but can be read by name.
		/// </summary>
		private void VordefinierteTextmarken_CS()
		{
			Object missingType = System.Type.Missing;
			if (wdApp.Documents.Count < 1)
				wdApp.Documents.Add(ref missingType, ref missingType, ref missingType, ref missingType);
			Document doc = wdApp.ActiveDocument;

			// Absatz der Markierung markieren
			Range rng = doc.Bookmarks["\\Para"].Range;
			rng.Select();

			MessageBox.Show("Absatz der Markierung (\\Para): " + rng.Text + "\n" +
				"Ende des Dokuments (\\EndOfDoc) bei Zeichen " + doc.Bookmarks["\\EndOfDoc"].Start);
		}
		#endregion
	}
}
