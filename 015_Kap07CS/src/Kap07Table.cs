/*
 * Offers four Word table demos behind buttons, all working on the Word instance given to the
 * constructor. One opens a sample document, escapes tabs and paragraph marks inside its first
 * table and converts the table to tab-separated text. It parses that text into a string array,
 * undoes the edits and shows the last cell. Another builds the same 3×3 sample data three ways in
 * a new document, with BereichNachTabelleFestlegen placing each table below the previous one. A
 * third reformats the table holding the selection, and the fourth calls
 * DirektformatierungenInTabelle_CS.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using Microsoft.Office.Interop.Word;

namespace Kap07_CS
{
	/// <summary>
	/// Summary description for Kap07Table.
	/// </summary>
	public partial class Kap07Table : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button Schliessen;
		private System.Windows.Forms.Button ListingTabelleFormatieren;
		private System.Windows.Forms.Button TabellenTextfluss;
		private System.Windows.Forms.Button TabelleInText;
		private System.Windows.Forms.Button Listing7_7;
		private Microsoft.Office.Interop.Word.Application wdApp;
		private System.ComponentModel.Container components = null;

		#region Konstruktion / Dekonstruktion

		public Kap07Table(Microsoft.Office.Interop.Word.Application WdApp)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			wdApp = WdApp;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Vom Windows Form Designer generierter Code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.Schliessen = new System.Windows.Forms.Button();
			this.Listing7_7 = new System.Windows.Forms.Button();
			this.ListingTabelleFormatieren = new System.Windows.Forms.Button();
			this.TabellenTextfluss = new System.Windows.Forms.Button();
			this.TabelleInText = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// Schliessen
			// 
			this.Schliessen.Location = new System.Drawing.Point(232, 24);
			this.Schliessen.Name = "Schliessen";
			this.Schliessen.Size = new System.Drawing.Size(128, 32);
			this.Schliessen.TabIndex = 2;
			this.Schliessen.Text = "Schließen";
			this.Schliessen.Click += new System.EventHandler(this.Schliessen_Click);
			// 
			// Listing7_7
			// 
			this.Listing7_7.Location = new System.Drawing.Point(24, 24);
			this.Listing7_7.Name = "Listing7_7";
			this.Listing7_7.Size = new System.Drawing.Size(176, 32);
			this.Listing7_7.TabIndex = 3;
			this.Listing7_7.Text = "Listing 7.7 Tabellen erstellen";
			this.Listing7_7.Click += new System.EventHandler(this.Listing7_7_Click);
			// 
			// ListingTabelleFormatieren
			// 
			this.ListingTabelleFormatieren.Location = new System.Drawing.Point(24, 72);
			this.ListingTabelleFormatieren.Name = "ListingTabelleFormatieren";
			this.ListingTabelleFormatieren.Size = new System.Drawing.Size(176, 42);
			this.ListingTabelleFormatieren.TabIndex = 4;
			this.ListingTabelleFormatieren.Text = "Tabellen direkt formatieren (ohne Listing im Buch)";
			this.ListingTabelleFormatieren.Click += new System.EventHandler(this.ListingTabelleFormatieren_Click);
			// 
			// TabellenTextfluss
			// 
			this.TabellenTextfluss.Location = new System.Drawing.Point(24, 120);
			this.TabellenTextfluss.Name = "TabellenTextfluss";
			this.TabellenTextfluss.Size = new System.Drawing.Size(176, 42);
			this.TabellenTextfluss.TabIndex = 5;
			this.TabellenTextfluss.Text = "Textflussformatierungen in Tabellen (ohne Listing im Buch)";
			this.TabellenTextfluss.Click += new System.EventHandler(this.TabellenTextfluss_Click);
			// 
			// TabelleInText
			// 
			this.TabelleInText.Location = new System.Drawing.Point(24, 168);
			this.TabelleInText.Name = "TabelleInText";
			this.TabelleInText.Size = new System.Drawing.Size(176, 41);
			this.TabelleInText.TabIndex = 6;
			this.TabelleInText.Text = "Tabelle In Text umwandeln (ohne Listing im Buch)";
			this.TabelleInText.Click += new System.EventHandler(this.TabelleInText_Click);
			// 
			// Kap07Table
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(376, 266);
			this.Controls.Add(this.TabelleInText);
			this.Controls.Add(this.TabellenTextfluss);
			this.Controls.Add(this.ListingTabelleFormatieren);
			this.Controls.Add(this.Listing7_7);
			this.Controls.Add(this.Schliessen);
			this.Name = "Kap07Table";
			this.Text = "Kapitel 7 Table Object Beispiele";
			this.ResumeLayout(false);

		}
		#endregion

		#region Event Handlers

		private void Schliessen_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void TabellenTextfluss_Click(object sender, System.EventArgs e)
		{
			TabellenTextflussformatierung_CS();
		}

		private void ListingTabelleFormatieren_Click(object sender, System.EventArgs e)
		{
			DirektformatierungenInTabelle_CS();
		}

		private void TabelleInText_Click(object sender, EventArgs e)
		{
			Object missingType = Type.Missing;
			string aFeldTrennZeichen = "\t", aZeilenTrenner = "\r", sAltesTrennzeichen = "   "; // 3 Spaces
			string sNeuesTrennzeichen = "|";
            
			string currDir;
			currDir = Directory.GetCurrentDirectory();
			DirectoryInfo pDirInfo = new DirectoryInfo(currDir);

			// oeffne das Beispieldokument mit der Tabelle
			object FileName = pDirInfo.Parent.Parent.Parent.Parent.FullName + @"\Bsp07_04_Table.docm";
			Microsoft.Office.Interop.Word.Document doc = wdApp.Documents.Open(ref FileName, ref missingType, ref missingType, 
                                                                ref missingType, ref missingType, ref missingType, 
                                                                ref missingType, ref missingType, ref missingType, 
                                                                ref missingType, ref missingType, ref missingType, 
                                                                ref missingType, ref missingType, ref missingType, 
                                                                ref missingType);

			Microsoft.Office.Interop.Word.Table tab = doc.Tables[1];

			// ersetze Daten
			string[,] Trennzeichen = new string[2,2];
			Trennzeichen[0,0] = aFeldTrennZeichen; 
			Trennzeichen[0,1] = sAltesTrennzeichen;
			Trennzeichen[1,0] = aZeilenTrenner; 
			Trennzeichen[1,1] = sNeuesTrennzeichen;
			Microsoft.Office.Interop.Word.Range rng = tab.Range;
			TrennZeichenErsetzen(ref rng, Trennzeichen);

			// konvertiere Tabelle in Text
			object temp = aFeldTrennZeichen;
			// ConvertToText replaces the table with text whose cells are joined by tabs; rng now
			// covers that text.
			rng = tab.ConvertToText(ref temp, ref missingType);
			
			// Tabelle in ein Array einlesen
			string sDaten = rng.Text;
			char[] cZeilenTrenner = aZeilenTrenner.ToCharArray();
			sDaten.TrimEnd(cZeilenTrenner);
			// When the text ends with the row separator, Split yields an empty last piece; for
			// example, "a\tb\rc\td\r" gives "a\tb", "c\td" and "".
			string[] aZeilen = sDaten.Split(cZeilenTrenner);
			char[] cFeldTrenner = aFeldTrennZeichen.ToCharArray();
			string[] aFelder = aZeilen[0].Split(cFeldTrenner);
			// Rows are sized as the piece count minus one and columns as the field count of the
			// first line; 4 pieces with 3 fields give a 3×3 array, and the loop below stops before
			// the last piece.
			string[,] daten = new string[aZeilen.GetUpperBound(0),aFelder.GetUpperBound(0)+1];
			for(int i=aZeilen.GetLowerBound(0) ; i < aZeilen.GetUpperBound(0) ;i++)
			{
				aFelder = aZeilen[i].Split(cFeldTrenner);
				for(int j=aFelder.GetLowerBound(0) ; j <= aFelder.GetUpperBound(0) ;j++)
				{
					string sAktuell = aFelder[j];
					// Reverses the escaping for each field: three spaces become a tab again and
					// "|" becomes a carriage return.
					sAktuell = sAktuell.Replace(sAltesTrennzeichen, aFeldTrennZeichen);
					sAktuell = sAktuell.Replace(sNeuesTrennzeichen, aZeilenTrenner);
					daten[i, j]=sAktuell;
				}
			}

			object undoAnzahl = 3;
			// The three undo steps match the three edits made above, two replace-all passes and
			// the conversion, so the opened document gets its table back.
			doc.Undo(ref undoAnzahl);

             // Both upper bounds select the last column of the last parsed row.
             MessageBox.Show(System.Convert.ToString(daten[daten.GetUpperBound(0), daten.GetUpperBound(1)]));
		}

		private void Listing7_7_Click(object sender, EventArgs e)
		{
			Document doc;
			Object missingType = Type.Missing;

			doc = wdApp.Documents.Add(ref missingType, ref missingType, ref missingType, ref missingType);

			TabellenEinfuegen_CS(doc);
		}
		#endregion

		#region Listing 7.7 Tabellen erstellen
		private void TabellenEinfuegen_CS(Document doc)
		{
			Range rng;
			int aTabelleZeilen = 3, aTabelleSpalten = 3;
			int i, j;
			string aFeldTrennZeichen = "\t";
			// Die folgende Datenstruktur nicht aendern
			string[,] daten = new string[aTabelleZeilen,aTabelleSpalten];
			Object missingType = Type.Missing;
			
			// Daten aufbauen
            DatenZuweisen(ref daten);

			Object tableBehavior = WdDefaultTableBehavior.wdWord8TableBehavior;
			Object autoFitBehavior = WdAutoFitBehavior.wdAutoFitWindow;
			rng = doc.Content;

			// Methode 1 - Tabelle aufbauen, Zelleninhalt zuweisen
			Table tblOne = doc.Tables.Add(rng, 1, aTabelleSpalten, ref tableBehavior, ref autoFitBehavior);
			Row currentRow = tblOne.Rows[1];
			for(i=daten.GetLowerBound(0) ; i <= daten.GetUpperBound(0) ; i++)
			{
				for(j=daten.GetLowerBound(1) ; j <= daten.GetUpperBound(1) ; j++)
				{
					currentRow.Cells[j+1].Range.Text = daten[i, j];
				}

				// A new row is appended unless the row just filled is the last one wanted. With 3
				// rows, rows 1 and 2 get a successor, and the loop ends at row 3 without adding
				// one.
				if (currentRow.Index != aTabelleZeilen)
				{
					currentRow = null;
					currentRow = tblOne.Rows.Add(ref missingType);
				}

				rng = null;
			}

			// Bereich nach erster Tabelle festlegen
			rng = BereichNachTabelleFestlegen(tblOne);
			tblOne = null;

			// Methode 2 - Tabelle aufbauen, Zelleninhalt zuweisen
			tblOne = doc.Tables.Add(rng, aTabelleZeilen, aTabelleSpalten, ref tableBehavior, ref missingType);
			for(i=daten.GetLowerBound(0) ; i <= daten.GetUpperBound(0) ; i++)
			{
				for(j=daten.GetLowerBound(1) ; j <= daten.GetUpperBound(1) ; j++)
				{
					// Word cell indexes start at 1 while the array starts at 0, hence +1 on both.
					tblOne.Cell(i+1, j+1).Range.Text = daten[i, j];
				}
			}

			// Bereich nach zweiter Tabelle festlegen
			rng = null;
			rng = BereichNachTabelleFestlegen(tblOne);
			tblOne = null;

			// Methode 3 - Tabelle aufbauen, Daten mit Tab trennen
			string strTabellenText = "";
			for ( i=daten.GetLowerBound(0) ; i <= daten.GetUpperBound(0) ; i++)
			{
				for ( j=daten.GetLowerBound(1) ; j <= daten.GetUpperBound(1) ; j++)
				{
					strTabellenText = strTabellenText + daten[i, j];
					if (j != daten.GetUpperBound(1))
						strTabellenText = String.Concat(strTabellenText, aFeldTrennZeichen);
				}
				// In the 3×3 array both upper bounds are 2, so rows 1 and 2 end with "\n" and the
				// last row gets none, leaving no empty row after conversion.
				if (i != daten.GetUpperBound(1))
					strTabellenText = strTabellenText + "\n";
			}

			rng.Text = strTabellenText;

			object temp = aFeldTrennZeichen;
			// Cells are split at the tab passed as separator; every other option is left at its
			// default.
			tblOne = rng.ConvertToTable(ref temp, ref missingType,
				ref missingType, ref missingType,
				ref missingType, ref missingType, ref missingType,
				ref missingType, ref missingType, ref missingType,
				ref missingType, ref missingType, ref missingType,
				ref missingType, ref missingType, ref missingType);
		}
		/// <summary>
		/// Fills every cell with its 1-based position; for example, daten[0,2] becomes "Zeile 1,
		/// Spalte 3".
		/// </summary>
		private void DatenZuweisen(ref string[,] daten)
		{
			for(int i=daten.GetLowerBound(0) ; i <= daten.GetUpperBound(0) ;i++)
			{
				for(int j=daten.GetLowerBound(1) ; j <= daten.GetUpperBound(1) ;j++)
				{
					daten[i, j]=String.Format("Zeile {0}, Spalte {1}", i+1, j+1);
				}
			}
		}
		/// <summary>
		/// Returns a collapsed range in a new paragraph right after the table, so the next table
		/// goes below it and not into it. The first collapse lands at the table end,
		/// InsertParagraphAfter extends the range over the new paragraph, and the second collapse
		/// moves to its end.
		/// </summary>
		private Range BereichNachTabelleFestlegen(Table tbl)
		{
			object colTemp = WdCollapseDirection.wdCollapseEnd;
			Range rng = tbl.Range;
			rng.Collapse(ref colTemp);
			rng.InsertParagraphAfter();
			rng.Collapse(ref colTemp);
			return rng;
		}
		#endregion

		#region Listing 7.9 Tabellen Textfluss Formatierung

		private void TabellenTextflussformatierung_CS()
		{
			Table myTable;
			Range rngHeadingRow;
			Object moveUnit;
			Object moveCount;
			Rows myRows;
			Cell myCell;

			// vergewissere dich, dass sich die eingefuegte Markierung in der Tabelle befindet
			if( (bool)wdApp.Selection.get_Information(WdInformation.wdWithInTable) == true )
			{
				// hole das erste Tabellenobjekt aus der Markierung
				myTable = wdApp.Selection.Tables[1];
				
				// Setze den Textfluss der Tabellenzeilen
				myTable.Rows.LeftIndent = wdApp.CentimetersToPoints((float)0);
				// The property takes an int here; 0 turns off row breaks across pages for every
				// row.
				myTable.Rows.AllowBreakAcrossPages = 0;

				// Ueberschriftenzeilen bestimmen
				rngHeadingRow = myTable.Rows[1].Range;
				moveUnit = WdUnits.wdRow;
				moveCount = 1;
				// Extends the first row's range by one row, so rows 1 and 2 become repeating
				// heading rows; -1 is the COM value for true.
				rngHeadingRow.MoveEnd(ref moveUnit, ref moveCount);
				myRows = rngHeadingRow.Rows;
				myRows.HeadingFormat = -1;

				// die vertikale Ausrichtung bestimmen
				foreach (Row myRow in myRows)
				{
					myRow.Cells.VerticalAlignment = WdCellVerticalAlignment.wdCellAlignVerticalCenter;
				}

				// bestimme Zellenabstand bezueglich der linken/rechten Zellenkante
				myTable.LeftPadding = wdApp.CentimetersToPoints((float)0);
				myTable.RightPadding = wdApp.CentimetersToPoints((float)0);

				// bestimme Abstand der 2. Spalte
				myCell = myTable.Columns[2].Cells[2];
				myCell.LeftPadding = wdApp.CentimetersToPoints((float)1);
				myCell.RightPadding = wdApp.CentimetersToPoints((float)0.5);

				// Textanpassung und Zeilenumbruch
				myCell = myTable.Cell(4, 1);
				myCell.FitText = true;
				myCell.WordWrap = false;
			}
			else
			{
				MessageBox.Show("Die Markierung liegt ausserhalb einer Tabelle.");
			}
		}
		#endregion

		/// <summary>
		/// Each row of aTrennZeichen is a [search, replace] pair, run as replace-all inside rng in
		/// array order, so earlier replacements can feed later ones. The search runs forward with
		/// case, whole-word and wildcard matching off. wdFindStop keeps it from wrapping past the
		/// range, and ClearFormatting, called once, keeps formatting from restricting the matches.
		/// </summary>
		private void TrennZeichenErsetzen(ref Range rng, string[,] aTrennZeichen)
		{
			object falschWert = false;
			object wahrWert = true;
			rng.Find.ClearFormatting();
			object ersetzeAlle = WdReplace.wdReplaceAll;
			object umbruch = WdFindWrap.wdFindStop;
			for (int i = aTrennZeichen.GetLowerBound(0); i <= aTrennZeichen.GetUpperBound(0); i++)
			{
				object suchText = aTrennZeichen[i, 0];
				object ersetzText = aTrennZeichen[i, 1];
				rng.Find.Execute(ref suchText, ref falschWert, ref falschWert, ref falschWert,
					ref falschWert, ref falschWert, ref wahrWert, ref umbruch, ref falschWert,
					ref ersetzText, ref ersetzeAlle, ref falschWert, ref falschWert,
					ref falschWert, ref falschWert);
			}
		}
	}
}
