using System;
using System.Globalization;
using Word = Microsoft.Office.Interop.Word;

namespace Kap05_CS
{
    public partial class Kap05Find
    {
        /// <summary>
        /// Listing 5.36: Suche unterbrechen (Do...Loop)
        /// vervollständigt die Spesenabrechnung des aktiven Dokuments: jeder Betrag vor " EUR"
        /// wird addiert; in der Zeile "Summe" wird der Betrag durch die Summe ersetzt und die
        /// Suche abgebrochen, Beträge danach zählen nicht mehr mit.
        /// </summary>
        private void SpesenrechnungVervollstaendigen()
        {
            Word.Range rng = wdApp.ActiveDocument.Content;
            CultureInfo de = new CultureInfo("de-DE");
            decimal summe = 0;

            rng.Find.ClearFormatting();
            object sBegriff = " EUR";
            object bTrue = true;
            object bFalse = false;
            object findStop = Word.WdFindWrap.wdFindStop;
            object missing = System.Reflection.Missing.Value;
            object oCollapseStart = Word.WdCollapseDirection.wdCollapseStart;
            object ziffern = "1234567890.,";
            object cnt = Word.WdConstants.wdBackward;

            do
            {
                // nächste Währungsangabe suchen; rng wird zur Fundstelle
                if (!rng.Find.Execute(ref sBegriff, ref bTrue, ref bFalse, ref bFalse,
                    ref bFalse, ref bFalse, ref bTrue, ref findStop, ref bFalse,
                    ref missing, ref missing, ref bFalse, ref bFalse, ref bFalse, ref bFalse))
                {
                    break;
                }

                // den Betrag links der Fundstelle erfassen
                Word.Range betrag = rng.Duplicate;
                betrag.Collapse(ref oCollapseStart);
                betrag.MoveStartWhile(ref ziffern, ref cnt);

                if (rng.Paragraphs[1].Range.Text.StartsWith("Summe"))
                {
                    // Summe eintragen und die Suche unterbrechen
                    betrag.Text = summe.ToString("N2", de);
                    break;
                }
                if (betrag.Text != null && betrag.Text.Length > 0)
                {
                    summe += decimal.Parse(betrag.Text, NumberStyles.Number, de);
                }
            } while (true);
        }
    }
}
