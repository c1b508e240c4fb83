namespace Kap06_CS
{
	using System;
	using System.Windows.Forms;
	using Word = Microsoft.Office.Interop.Word;

	/// <summary>
	/// Listings 6.22 und 6.27: Formatvorlagen sperren, erstellen und verwenden
	/// </summary>
	public partial class Kap06Style
	{
		private void NurTextZulassen_CS()
		{
			// Listing 6.22: Formatvorlagen sperren
			// alle Formatvorlagen des aktiven Dokuments sperren und die Formatierung auf
			// die (leere) Auswahl beschränken: danach lässt das Dokument nur noch Text zu
			object objMissing   = System.Reflection.Missing.Value;
			object objTrueValue = true;
			Word.Document doc   = wdApp.ActiveDocument;

			foreach (Word.Style st in doc.Styles)
			{
				st.Locked = true;
			}
			// kein Kennwort, Formatvorlagensperre (EnforceStyleLock) einschalten
			doc.Protect(Word.WdProtectionType.wdNoProtection, ref objTrueValue, ref objMissing,
				ref objMissing, ref objTrueValue);
		}

		private void NeueAbsatzFormatvorlage_CS(Word.Style FV                            ,
												string FV_Schrift                        ,
												float FV_Groesse                         ,
												int FV_Fett                              ,
												int FV_Kursiv                            ,
												Word.WdParagraphAlignment FV_Ausrichtung ,
												float FV_AbstandVor                      ,
												float FV_AbstandNach                     ,
												float FV_Zeilenabstand                   ,
												int FV_NichtTrennen                      ,
												string FV_BasisFV                        ,
												string FV_NaechsteFV                     ,
												bool FV_AutoAktualisieren                )
		{
			// Listing 6.27: Eigenschaften einer neuen Absatz-Formatvorlage festlegen
			// ein leerer Name ("") lässt Schrift bzw. Basis-Formatvorlage unverändert
			try
			{
				if (FV_BasisFV != "")
				{
					object objBasis = FV_BasisFV;
					FV.set_BaseStyle(ref objBasis);										// basiert auf
				}
				if (FV_Schrift != "")
				{
					FV.Font.Name                      = FV_Schrift;						// Schrift
				}
				FV.Font.Size                          = FV_Groesse;						// Schriftgrad
				FV.Font.Bold                          = FV_Fett;						// Fett (-1 = wahr)
				FV.Font.Italic                        = FV_Kursiv;						// Kursiv
				FV.ParagraphFormat.Alignment          = FV_Ausrichtung;					// Ausrichtung
				FV.ParagraphFormat.SpaceBefore        = FV_AbstandVor;					// Abstand vor
				FV.ParagraphFormat.SpaceAfter         = FV_AbstandNach;					// Abstand nach
				FV.ParagraphFormat.LineSpacingRule    = Word.WdLineSpacing.wdLineSpaceAtLeast;
				FV.ParagraphFormat.LineSpacing        = FV_Zeilenabstand;				// Zeilenabstand mindestens
				FV.ParagraphFormat.KeepWithNext       = FV_NichtTrennen;				// nicht vom nächsten trennen
				object objNaechste = FV_NaechsteFV;
				FV.set_NextParagraphStyle(ref objNaechste);								// Formatvorlage für nächsten Absatz
				FV.AutomaticallyUpdate                = FV_AutoAktualisieren;			// automatisch aktualisieren
			}
			catch (Exception e1)
			{
				MessageBox.Show(e1.Message);
			}
		}

		private void BerichtSchreiben_CS(Word.Document doc)
		{
			// Listing 6.27 (letzter Teil): einen kurzen Bericht mit den neuen Formatvorlagen schreiben
			object styUeberschrift = "Bericht Überschrift 1";
			object styFliesstext   = "Bericht FliessText";
			Word.Selection wdSel   = doc.ActiveWindow.Selection;

			wdSel.set_Style(ref styUeberschrift);
			wdSel.TypeText("Bericht Kapitel 6");
			wdSel.TypeParagraph();
			wdSel.set_Style(ref styFliesstext);
			wdSel.TypeText("Dieser Bericht verwendet nur die Formatvorlagen \"Bericht Überschrift 1\" "
				+ "und \"Bericht FliessText\"; alle anderen Formatvorlagen sind gesperrt.");
			wdSel.TypeParagraph();
			wdSel.TypeText("Neue Formate und Layout-Änderungen sind im geschützten Dokument nicht erlaubt.");
		}
	}
}
