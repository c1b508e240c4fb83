/*
 * Offers four Word samples that work on the active document, and each handler runs only while at
 * least one document is open. Two of them walk every story of the document: they start from each
 * entry of StoryRanges, follow NextStoryRange to the linked stories of the same kind and call a
 * shared helper for each range. The literal helper replaces text with field codes and hidden text
 * included and then updates fields. The pattern helper turns wildcards on and reports whether
 * anything matched, and its caller tallies those reports. Another sample writes a space into empty
 * headers and footers of every section.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Word = Microsoft.Office.Interop.Word;

namespace Kap05_CS
{
    /// <summary>
    /// Zusammenfassung für Kap05Find.
    /// </summary>
    public partial class Kap05Find : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Button btnFindSchliessen;
        private System.Windows.Forms.Button btnListing5_36;
        private System.Windows.Forms.Button btnListing5_38;
        private System.Windows.Forms.Button btnListing5_40;
        private System.Windows.Forms.Button btnListing5_42;
        /// <summary>
        /// This is the Word instance from the caller; the replace and header samples work on its
        /// ActiveDocument.
        /// </summary>
        private Word.Application wdApp;
        private System.ComponentModel.Container components = null;

        public Kap05Find(Word.Application WdApp)
        {
            //
            // Erforderlich für die Windows Form-Designerunterstützung.
            //
            InitializeComponent();

            wdApp = WdApp;
        }

        /// <summary>
        /// Die verwendeten Ressourcen bereinigen.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }


        private void InitializeComponent()
        {
            this.btnListing5_36 = new System.Windows.Forms.Button();
            this.btnListing5_38 = new System.Windows.Forms.Button();
            this.btnFindSchliessen = new System.Windows.Forms.Button();
            this.btnListing5_40 = new System.Windows.Forms.Button();
            this.btnListing5_42 = new System.Windows.Forms.Button();
            this.SuspendLayout();

            // 
            // btnListing5_36
            // 
            this.btnListing5_36.Location = new System.Drawing.Point(16, 16);
            this.btnListing5_36.Name = "btnListing5_36";
            this.btnListing5_36.Size = new System.Drawing.Size(296, 23);
            this.btnListing5_36.TabIndex = 0;
            this.btnListing5_36.Text = "Listing 5_36: Suche unterbrechen (Do...Loop)";
            this.btnListing5_36.Click += new System.EventHandler(this.btnListing5_36_Click);

            // 
            // btnListing5_38
            // 
            this.btnListing5_38.Location = new System.Drawing.Point(16, 64);
            this.btnListing5_38.Name = "btnListing5_38";
            this.btnListing5_38.Size = new System.Drawing.Size(296, 23);
            this.btnListing5_38.TabIndex = 1;
            this.btnListing5_38.Text = "Listing 5.38: Ganzes Dokument durchsuchen";
            this.btnListing5_38.Click += new System.EventHandler(this.btnListing5_38_Click);

            // 
            // btnFindSchliessen
            // 
            this.btnFindSchliessen.Location = new System.Drawing.Point(376, 16);
            this.btnFindSchliessen.Name = "btnFindSchliessen";
            this.btnFindSchliessen.Size = new System.Drawing.Size(75, 23);
            this.btnFindSchliessen.TabIndex = 2;
            this.btnFindSchliessen.Text = "Schließen";
            this.btnFindSchliessen.Click += new System.EventHandler(this.btnFindSchliessen_Click);

            // 
            // btnListing5_40
            // 
            this.btnListing5_40.Location = new System.Drawing.Point(16, 112);
            this.btnListing5_40.Name = "btnListing5_40";
            this.btnListing5_40.Size = new System.Drawing.Size(296, 23);
            this.btnListing5_40.TabIndex = 3;
            this.btnListing5_40.Text = "Listing 5.40: Kopf- und Fußzeilen aktivieren";
            this.btnListing5_40.Click += new System.EventHandler(this.btnListing5_40_Click);

            // 
            // btnListing5_42
            // 
            this.btnListing5_42.Location = new System.Drawing.Point(16, 152);
            this.btnListing5_42.Name = "btnListing5_42";
            this.btnListing5_42.Size = new System.Drawing.Size(296, 40);
            this.btnListing5_42.TabIndex = 4;
            this.btnListing5_42.Text = "Listing 5.42: Suchen/Ersetzen in AutoFormen von Kopf- und Fußteilen";
            this.btnListing5_42.Click += new System.EventHandler(this.btnListing5_42_Click);

            // 
            // Kap05Find
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(472, 266);
            this.Controls.Add(this.btnListing5_42);
            this.Controls.Add(this.btnListing5_40);
            this.Controls.Add(this.btnFindSchliessen);
            this.Controls.Add(this.btnListing5_38);
            this.Controls.Add(this.btnListing5_36);
            this.Name = "Kap05Find";
            this.Text = "Kapitel 5 Find";
            this.ResumeLayout(false);

        }

        /// <summary>
        /// schließt das Dialogfeld
        /// </summary>
        private void btnFindSchliessen_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }


        /// <summary>
        /// Finden und Ersetzen in der Spesenabrechnung
        /// </summary>
        private void btnListing5_36_Click(object sender, System.EventArgs e)
        {
            // ActiveDocument would throw when no document is open, so the sample is skipped
            // silently in that case.
            if (wdApp.Documents.Count > 0)
            {
                SpesenrechnungVervollstaendigen();
            }
        }


        /// <summary>
        /// diese Suche führt auch in der Fuss- und Kopfzeile
        /// / sowie Textfeldern nach dem gesuchten Text
        /// / Dieser wird dort aufgespürt und ersetzt
        /// </summary>
        private void btnListing5_38_Click(object sender, System.EventArgs e)
        {
            if (wdApp.Documents.Count > 0)
            {
                GanzesDokDurchsuchen_CS();
                System.Windows.Forms.MessageBox.Show("Fertig!");
            }
        }


        /// <summary>
        /// gesamtes Dokument durchsuchen
        /// </summary>
        private void GanzesDokDurchsuchen_CS()
        {
            Word.Document wdDoc = wdApp.ActiveDocument;
            string suchBegriff = @"C:\\Test\\";
            // The replacement is the directory four levels above the working directory plus a
            // trailing backslash. DirectoryInfo.Parent is null above the root, so a shallower
            // working directory throws here.
            string pfad = System.IO.Directory.GetCurrentDirectory();
            System.IO.DirectoryInfo dirInfo = new System.IO.DirectoryInfo(pfad);
            string ersatzBegriff = dirInfo.Parent.Parent.Parent.Parent.FullName + 
                                   "\\";
            // Doubling every backslash gives the replacement the same form as the search text; for
            // example, D:\Work\ becomes D:\\Work\\.
            ersatzBegriff = ersatzBegriff.Replace("\\", "\\\\");

            // jeden Hauptbereich durchlaufen
            foreach (Word.Range rng in wdDoc.StoryRanges)
            {
                // jeden Bereich ersetzen
                AlleInstanzenErsetzen_CS(rng, suchBegriff, ersatzBegriff);

                // verkettete Bereiche durchlaufen
                Word.Range r = rng;
                // StoryRanges yields only the first story of each kind. Further stories of that
                // kind, such as the headers of later sections, are reached through this chain
                // until NextStoryRange returns null.
                while (r.NextStoryRange != null)
                {
                    r = r.NextStoryRange;
                    AlleInstanzenErsetzen_CS(r, suchBegriff, ersatzBegriff);
                }
            }
        }


        /// <summary>
        /// alle vorhandenen Instanzen des SuchBegriffes Ersetzen
        /// </summary>
        private void AlleInstanzenErsetzen_CS(Word.Range rng, 
            string suchBegriff, string ersatzBegriff)
        {
            // Vorbereitung der Ersetzungssuche
            rng.TextRetrievalMode.IncludeFieldCodes = true;
            // Together with the line above, this lets the search see text inside field codes and
            // hidden text.
            rng.TextRetrievalMode.IncludeHiddenText = true;
            // Clearing formatting on both sides keeps formatting criteria left over from an
            // earlier search out of this one.
            rng.Find.ClearFormatting();
            rng.Find.Replacement.ClearFormatting();

            // Variablenübergabe
            object bTrue = true;
            // Find.Execute takes every argument by reference as object, so each value is first
            // boxed into a local.
            object bFalse = false;
            object sBegriff = suchBegriff;
            object rBegriff = ersatzBegriff;
            object findWrap = Word.WdFindWrap.wdFindContinue;
            object rplAll = Word.WdReplace.wdReplaceAll;

            // The arguments are, in order: the text; MatchCase, MatchWholeWord, MatchWildcards,
            // MatchSoundsLike and MatchAllWordForms, all false; Forward true; wrap continue;
            // Format false; the replacement text; replace all; and the last four match options
            // false.
            rng.Find.Execute(ref sBegriff, ref bFalse, 
                ref bFalse, ref bFalse, 
                ref bFalse, ref bFalse, ref bTrue, 
                ref findWrap, ref bFalse, ref rBegriff, 
                ref rplAll, ref bFalse, ref bFalse, 
                ref bFalse, ref bFalse);
            // Fields are updated afterwards so that field results reflect any paths changed inside
            // field codes.
            rng.Fields.Update();
        }


        /// <summary>
        /// alle Kopf- und Fußzeilen für Inhalte prüfen
        /// </summary>
        private void btnListing5_40_Click(object sender, System.EventArgs e)
        {
            if (wdApp.Documents.Count > 0)
            {
                AlleKopfUndFusszeilenFuerInhaltTesten_CS();
            }
        }

        
        private void AlleKopfUndFusszeilenFuerInhaltTesten_CS()
        {
            Word.Document wdDoc = wdApp.ActiveDocument;

            foreach (Word.Section wdSec in wdDoc.Sections)
            {
                foreach (Word.HeaderFooter headFoot in wdSec.Headers)
                {
                    // An empty header or footer holds only its paragraph mark, so a length of one
                    // or less counts as empty and gets a single space.
                    if (headFoot.Range.Text.Length > 1 == false)
                    {
                        headFoot.Range.Text = " ";
                    }
                }
                foreach (Word.HeaderFooter footFoot in wdSec.Footers)
                {
                    if (footFoot.Range.Text.Length > 1 == false)
                    {
                        footFoot.Range.Text = " ";
                    }
                }
            }
        }


        /// <summary>
        /// Inhalt ersetzen
        /// </summary>
        private void btnListing5_42_Click(object sender, System.EventArgs e)
        {
            if (wdApp.Documents.Count > 0)
            {
                EntwurfDurchFinalErsetzen_CS();
            }
        }


        private void EntwurfDurchFinalErsetzen_CS()
        {
            Word.Document wdDoc = wdApp.ActiveDocument;
            // This is a Word wildcard pattern: the literal words, then three digit groups
            // separated by dots, with braces giving each group a count range, such as one to two
            // digits or two to four digits.
            string suchBegriff = "Entwurfsversion vom [0-9]{1;2}.[0-9]{1;2}.[0-9]{2;4}";
            // The long date format follows the culture of the calling thread.
            string ersatzBegriff = "Finalversion vom " + DateTime.Now.ToLongDateString();
            // i counts the ranges or shapes in which at least one match was replaced, not single
            // replacements; three matches in one story add 1.
            int i = 0;

            foreach (Word.Range rng in wdDoc.StoryRanges)
            {
                // Ersetzung in der Kopfzeile des ersten Abschnitts vorbereiten
                if (rng.StoryType == Word.WdStoryType.wdPrimaryHeaderStory)
                {
                    // Shapes in a header keep their text in their own text frames, so when the
                    // primary header story comes up, the shapes of section 1's primary header are
                    // searched separately (Sections is 1-based).
                    Word.HeaderFooter headOnFirstPage = wdDoc.Sections[1].Headers
                        [Word.WdHeaderFooterIndex.wdHeaderFooterPrimary];

                    foreach (Word.Shape shp in headOnFirstPage.Shapes)
                    {
                        // HasText is an int; any nonzero value means the frame holds text, and
                        // shapes without text are skipped.
                        if (shp.TextFrame.HasText != 0)
                        {
                            Word.Range shpRng = shp.TextFrame.TextRange;
                            if (AlleInstanzenErsetzenMitMustervergleich_CS(shpRng, 
                                                        suchBegriff, ersatzBegriff))
                            {
                                i++;
                            }
                        }
                    }
                }

                // Ersetzung vornehmen
                if (AlleInstanzenErsetzenMitMustervergleich_CS(rng, 
                    suchBegriff, ersatzBegriff))
                {
                    i++;
                }

                Word.Range r = rng;
                while (r.NextStoryRange != null)
                {
                    r = r.NextStoryRange;
                    if (AlleInstanzenErsetzenMitMustervergleich_CS(r, 
                        suchBegriff, ersatzBegriff))
                    {
                        i++;
                    }
                }
            }
            System.Windows.Forms.MessageBox.Show(string.Format(
                "Der Suchbegriff wurde {0} Male ersetzt.", i.ToString()));
        }


        /// <summary>
        /// Funktion, die alle Instanzen ersetzt und zurückgibt, ob welche gefunden wurden
        /// </summary>
        private bool AlleInstanzenErsetzenMitMustervergleich_CS(Word.Range rng, 
                        string suchBegriff, string ersatzBegriff)
        {
            // Vorbereitung der Ersetzungssuche
            rng.Find.ClearFormatting();
            rng.Find.Replacement.ClearFormatting();

            // Variablenübergabe
            object bTrue = true;
            object bFalse = false;
            object sBegriff = suchBegriff;
            object rBegriff = ersatzBegriff;
            object findWrap = Word.WdFindWrap.wdFindContinue;
            object rplAll = Word.WdReplace.wdReplaceAll;

            // The arguments follow the same layout as the literal helper, except that the fourth
            // one, MatchWildcards, is true so the pattern is interpreted; after the replace-all,
            // Found tells whether at least one match was seen.
            rng.Find.Execute(ref sBegriff, ref bFalse, ref bFalse, ref bTrue, ref bFalse,
                ref bFalse, ref bTrue, ref findWrap, ref bFalse, ref rBegriff, 
                ref rplAll, ref bFalse, ref bFalse, ref bFalse, ref bFalse);

            // das Ergebnis der Suche zurückgeben
            return rng.Find.Found;
        }
    }
}
