/*
 * Shows Word Range handling on a form bound to a caller-supplied Word.Application. Two samples
 * open a test document that lies four directory levels above the working directory and then work
 * on it. One inserts text at both ends by collapsing the whole content range; the other evaluates
 * the second paragraph with Range.Calculate and then reveals a hidden formula box. The formula
 * button writes the typed text into the active document, evaluates it, deletes it again and hides
 * the box. A third sample widens a copy of the selection backwards over a number.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Word = Microsoft.Office.Interop.Word;

namespace Kap05_CS
{
    public class Kap05Range : System.Windows.Forms.Form
    {
        private Word.Application wdApp;
        private System.Windows.Forms.Button btnRangeSchliessen;
        private System.Windows.Forms.Button Listing5_25;
        private System.Windows.Forms.Button Listing5_27;
        private System.Windows.Forms.Button Listing5_31;
        /// <summary>
        /// The label, text box and button for formula input stay hidden until CalculateTest_CS
        /// shows them, and they are hidden again after each formula click.
        /// </summary>
        private System.Windows.Forms.Label lblFormel;
        private System.Windows.Forms.TextBox txtFormel;
        private System.Windows.Forms.Button btnFormel;
        private System.ComponentModel.Container components = null;

        public Kap05Range(Word.Application WdApp)
        {
            InitializeComponent();
            this.wdApp = WdApp;
        }

        /// <summary>
        /// Schließt das Formular Kap05Range
        /// </summary>
        private void btnRangeSchliessen_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// wird bei Beendigung der Anwendung die benutzerdefinierten
        /// Ressourcen freigeben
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
            this.Listing5_25 = new System.Windows.Forms.Button();
            this.Listing5_27 = new System.Windows.Forms.Button();
            this.btnRangeSchliessen = new System.Windows.Forms.Button();
            this.Listing5_31 = new System.Windows.Forms.Button();
            this.lblFormel = new System.Windows.Forms.Label();
            this.txtFormel = new System.Windows.Forms.TextBox();
            this.btnFormel = new System.Windows.Forms.Button();
            this.SuspendLayout();

            // 
            // Listing5_25
            // 
            this.Listing5_25.Location = new System.Drawing.Point(16, 16);
            this.Listing5_25.Name = "Listing5_25";
            this.Listing5_25.Size = new System.Drawing.Size(176, 23);
            this.Listing5_25.TabIndex = 0;
            this.Listing5_25.Text = "Listing 5.25 Bereich verkleinern";
            this.Listing5_25.Click += new System.EventHandler(this.Listing5_25_Click);

            // 
            // Listing5_27
            // 
            this.Listing5_27.Location = new System.Drawing.Point(16, 56);
            this.Listing5_27.Name = "Listing5_27";
            this.Listing5_27.Size = new System.Drawing.Size(176, 23);
            this.Listing5_27.TabIndex = 1;
            this.Listing5_27.Text = "Listing 5.27 Bereich erweitern";
            this.Listing5_27.Click += new System.EventHandler(this.Listing5_27_Click);

            // 
            // btnRangeSchliessen
            // 
            this.btnRangeSchliessen.Location = new System.Drawing.Point(288, 16);
            this.btnRangeSchliessen.Name = "btnRangeSchliessen";
            this.btnRangeSchliessen.Size = new System.Drawing.Size(75, 23);
            this.btnRangeSchliessen.TabIndex = 2;
            this.btnRangeSchliessen.Text = "Schließen";
            this.btnRangeSchliessen.Click += new System.EventHandler(this.btnRangeSchliessen_Click);

            // 
            // Listing5_31
            // 
            this.Listing5_31.Location = new System.Drawing.Point(16, 96);
            this.Listing5_31.Name = "Listing5_31";
            this.Listing5_31.Size = new System.Drawing.Size(200, 23);
            this.Listing5_31.TabIndex = 3;
            this.Listing5_31.Text = "Listing 5.31 im Bereich berechnen";
            this.Listing5_31.Click += new System.EventHandler(this.Listing5_31_Click);

            // 
            // lblFormel
            // 
            this.lblFormel.Location = new System.Drawing.Point(24, 144);
            this.lblFormel.Name = "lblFormel";
            this.lblFormel.Size = new System.Drawing.Size(100, 23);
            this.lblFormel.TabIndex = 4;
            this.lblFormel.Text = "Formel eingeben";
            this.lblFormel.Visible = false;

            // 
            // txtFormel
            // 
            this.txtFormel.Location = new System.Drawing.Point(24, 176);
            this.txtFormel.Name = "txtFormel";
            this.txtFormel.Size = new System.Drawing.Size(176, 20);
            this.txtFormel.TabIndex = 5;
            this.txtFormel.Visible = false;

            // 
            // btnFormel
            // 
            this.btnFormel.Location = new System.Drawing.Point(24, 208);
            this.btnFormel.Name = "btnFormel";
            this.btnFormel.Size = new System.Drawing.Size(176, 23);
            this.btnFormel.TabIndex = 6;
            this.btnFormel.Text = "Die Formel berechnen";
            this.btnFormel.Visible = false;
            this.btnFormel.Click += new System.EventHandler(this.btnFormel_Click);

            // 
            // Kap05Range
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(376, 266);
            this.Controls.Add(this.btnFormel);
            this.Controls.Add(this.txtFormel);
            this.Controls.Add(this.lblFormel);
            this.Controls.Add(this.Listing5_31);
            this.Controls.Add(this.btnRangeSchliessen);
            this.Controls.Add(this.Listing5_27);
            this.Controls.Add(this.Listing5_25);
            this.Name = "Kap05Range";
            this.Text = "Kapitel 5 Range";
            this.ResumeLayout(false);
            this.PerformLayout();

        }


        /// <summary>
        /// Verkleinert einen Bereich
        /// </summary>
        private void Listing5_25_Click(object sender, System.EventArgs e)
        {
            string path = System.IO.Directory.GetCurrentDirectory();
            System.IO.DirectoryInfo dirInfo = new System.IO.DirectoryInfo(path);
            // The path is four Parent steps up from the working directory; for example,
            // C:\a\b\c\d\e yields C:\a\Bsp05_01Range_Test.doc. A working directory fewer than four
            // levels deep makes Parent null and throws.
            string filePath = dirInfo.Parent.Parent.Parent.Parent.FullName + 
                              @"\Bsp05_01Range_Test.doc";
            Word.Document wdDoc = Kap05Document.
                WordDokumentOeffnen_CS(wdApp, filePath);

            // fetten Text an das Ende des Dokuments legen
            Word.Range wdRng = wdDoc.Content;
            object oCollapseEnd = Word.WdCollapseDirection.wdCollapseEnd;
            // Collapsing to the end turns the range into an insertion point; assigning Text then
            // makes it span exactly the new text, so Bold affects only that text.
            wdRng.Collapse(ref oCollapseEnd);
            wdRng.Text = "Fetter Text am Ende";
            wdRng.Bold = -1;

            // kursiven Text am Anfang des Dokuments einfügen
            wdRng = wdDoc.Content;
            // Content is read again above because the earlier range now covers only the bold text.
            object oCollapseStart = Word.WdCollapseDirection.wdCollapseStart;
            wdRng.Collapse(ref oCollapseStart);  
            wdRng.Text = "Kursiver Text am Anfang";
            wdRng.Italic = -1;
        }


        /// <summary>
        /// Erweitert einen Bereich
        /// </summary>
        private void Listing5_27_Click(object sender, System.EventArgs e)
        {
            if (wdApp.Documents.Count > 0)
            {
                ZahlPlusWaehrungssymbol_CS();
            }
        }


        private void ZahlPlusWaehrungssymbol_CS()
        {
            // Einfügemarke wird umgesetzt
            Word.Range rng = wdApp.Selection.Range;

            // Leerzeichen bis zum Zeichenanfang durchlaufen
            object oEtw = " ";
            // wdBackward moves the start backward over any run of spaces directly before the
            // range.
            object cnt = Word.WdConstants.wdBackward;
            // rng is a Range separate from the selection, so moving its start leaves the visible
            // selection where it is.
            rng.MoveStartWhile(ref oEtw, ref cnt);
            
            // (Dezimal)Ziffern übernehmen
            oEtw = "1234567890.,";
            cnt = Word.WdConstants.wdBackward;
            // This second pass extends the start back over digits, dots and commas; for example,
            // with the cursor after "Preis 1.234,50 " the range becomes "1.234,50 ".
            rng.MoveStartWhile(ref oEtw, ref cnt);

            System.Windows.Forms.MessageBox.Show(rng.Text);
        }


        /// <summary>
        /// Text im Bereich berechnen
        /// </summary>
        private void Listing5_31_Click(object sender, System.EventArgs e)
        {
            CalculateTest_CS();
        }


        private void CalculateTest_CS()
        {
            // ScreenUpdating is switched off inside the try and restored in finally, so even a
            // failed open or calculation leaves Word redrawing.
            try
            {
                // Bildschirm während der Verarbeitung nicht aktualisieren
                wdApp.ScreenUpdating = false;

                string path = System.IO.Directory.GetCurrentDirectory();
                System.IO.DirectoryInfo dirInfo = new System.IO.DirectoryInfo(path);
                string filePath = dirInfo.Parent.Parent.Parent.Parent.FullName + 
                                  @"\Bsp05_04Range_Test.doc";
                Word.Document wdDoc = Kap05Document.
                    WordDokumentOeffnen_CS(wdApp, filePath);

                // den zweiten Absatz markieren
                Word.Range wdRng = wdDoc.Content.Paragraphs[2].Range;

                // das Ergebnis berechnen und anzeigen
                object oCollapseEnd = Word.WdCollapseDirection.wdCollapseEnd;
                // Paragraphs is 1-based, and a document with fewer than two paragraphs throws
                // above; Calculate evaluates the paragraph text as an expression, and its result
                // is appended to the message.
                System.Windows.Forms.MessageBox.Show(wdRng.Text + " = " + 
                                                     wdRng.Calculate());
                wdRng.Collapse(ref oCollapseEnd);

                // Eingabe einer Formel
                lblFormel.Visible = true;
                // These controls are revealed only after the calculation succeeded.
                txtFormel.Visible = true;
                btnFormel.Visible = true;
            }
            finally
            {
                // Aktualisierung des Bildschirms fortsetzen
                wdApp.ScreenUpdating = true;
            }
        }


        /// <summary>
        /// Formel im eigenen Bereich berechnen
        /// </summary>
        private void btnFormel_Click(object sender, System.EventArgs e)
        {
            try
            {
                // Bildschirm während Verarbeitung nicht aktualisieren
                wdApp.ScreenUpdating = false;

                // This works on whichever document is active, which is the test document only if
                // it is still in front.
                Word.Document aktDoc = wdApp.ActiveDocument;

                // leeren Bereich nach dem ersten Absatz erstellen
                Word.Range rng = aktDoc.Content.Paragraphs[1].Range;
                object oCollapseEnd = Word.WdCollapseDirection.wdCollapseEnd;
                // Collapsing the first paragraph's range to its end puts the insertion point just
                // after that paragraph mark, which is the start of the second paragraph.
                rng.Collapse(ref oCollapseEnd);

                // Eingabe wird in den oben erstellten Textbereich übergeben
                // After the assignment the range covers exactly the inserted formula, so Calculate
                // and the later Delete affect only it.
                rng.Text = txtFormel.Text;
                System.Windows.Forms.MessageBox.Show("Das Ergebnis ist: " + 
                                                     rng.Calculate());

                // neuen Textbereich wieder löschen
                object missing = System.Reflection.Missing.Value;
                // Passing Missing for both unit and count deletes the whole range, so the document
                // ends up as it was before the formula.
                rng.Delete(ref missing, ref missing);
            }
            finally
            {
                // The controls are hidden in finally, so they disappear after every attempt,
                // whether it succeeded or not, and only Listing 5.31 shows them again.
                lblFormel.Visible = false;
                txtFormel.Visible = false; 
                btnFormel.Visible = false;

                // Aktualisierung des Bildschirms fortsetzen
                wdApp.ScreenUpdating = true;
            }
        }
    }
}
