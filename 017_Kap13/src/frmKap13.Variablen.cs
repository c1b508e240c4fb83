using System;
using System.Windows.Forms;
using Word = Microsoft.Office.Interop.Word;

namespace Kap13
{
	public partial class frmKap13
	{
		/// <summary>
		/// Listing 13.13: Dokumentvariablen in einem neuen Dokument anlegen, anzeigen und löschen;
		/// die Variablen werden mit dem Dokument gespeichert.
		/// </summary>
		private void DokumentVariablen_Demo()
		{
			Word.Document wdDoc = WordDocumentAdd();

			string VarName = "DateinameLogoSW";
			string VarName2 = "AnzahlKopien";
			object VarWert = "Logo_SW.wmf";
			object VarWert2 = 1;

			wdDoc.Variables.Add(VarName, ref VarWert);
			wdDoc.Variables.Add(VarName2, ref VarWert2);

			for(int i=1; i <= wdDoc.Variables.Count; i++)
			{
				Word.Variable wdVar = wdDoc.Variables[i];
				MessageBox.Show(String.Format("Name\t{0}\nWert\t{1}", wdVar.Name, wdVar.Value));
			}

			wdDoc.Variables[VarName2].Delete();
			wdDoc.Saved = false;
			wdDoc = null;
			MessageBox.Show("Fertig!");
		}
	}
}
