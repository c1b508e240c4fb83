/*
 * Provides a Word bookmark demo form. The Listing 7.2 button makes sure Word has an open document
 * and reads the current selection. It then asks for a name in a small modal dialog and adds a
 * bookmark over the selected range. The form keeps the Word application passed to its constructor,
 * plus the dialog in frm, which BenutzerEingabe creates and the dialog's button closes. The
 * Listing 7.4 button calls DatenEingeben_CS, and Schließen closes the form.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.Office.Interop.Word;

namespace Kap07_CS
{
	public partial class Kap07Bookmark : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button Schliessen;
		private System.Windows.Forms.Button Listing_VordefinierteTextmarken;
		private System.Windows.Forms.Button Listing7_2;
		private System.Windows.Forms.Button Listing7_4;
		/// <summary>
		/// Word instance supplied by the caller; every Word action on this form goes through it,
		/// and Dispose does not touch it.
		/// </summary>
		private Microsoft.Office.Interop.Word.Application wdApp;
		/// <summary>
		/// Holds the naming dialog while BenutzerEingabe runs, so that btnSchliessen_Click can end
		/// it.
		/// </summary>
		private System.Windows.Forms.Form frm;
		private System.ComponentModel.Container components = null;

		#region Konstruktion / Dekonstruktion

		public Kap07Bookmark(Microsoft.Office.Interop.Word.Application WdApp)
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
			this.Listing7_2 = new System.Windows.Forms.Button();
			this.Listing7_4 = new System.Windows.Forms.Button();
			this.Listing_VordefinierteTextmarken = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// Schliessen
			// 
			this.Schliessen.Location = new System.Drawing.Point(272, 16);
			this.Schliessen.Name = "Schliessen";
			this.Schliessen.Size = new System.Drawing.Size(128, 32);
			this.Schliessen.TabIndex = 3;
			this.Schliessen.Text = "Schließen";
			this.Schliessen.Click += new System.EventHandler(this.Schliessen_Click);
			// 
			// Listing7_2
			// 
			this.Listing7_2.Location = new System.Drawing.Point(40, 16);
			this.Listing7_2.Name = "Listing7_2";
			this.Listing7_2.Size = new System.Drawing.Size(192, 32);
			this.Listing7_2.TabIndex = 4;
			this.Listing7_2.Text = "Listing 7.2 Textmarke hinzufügen";
			this.Listing7_2.Click += new System.EventHandler(this.Listing7_2_Click);
			// 
			// Listing7_4
			// 
			this.Listing7_4.Location = new System.Drawing.Point(40, 72);
			this.Listing7_4.Name = "Listing7_4";
			this.Listing7_4.Size = new System.Drawing.Size(192, 32);
			this.Listing7_4.TabIndex = 5;
			this.Listing7_4.Text = "Listing 7.4 Daten in Textmarken eingeben";
			this.Listing7_4.Click += new System.EventHandler(this.Listing7_4_Click);
			// 
			// Listing_VordefinierteTextmarken
			// 
			this.Listing_VordefinierteTextmarken.Location = new System.Drawing.Point(40, 128);
			this.Listing_VordefinierteTextmarken.Name = "Listing_VordefinierteTextmarken";
			this.Listing_VordefinierteTextmarken.Size = new System.Drawing.Size(192, 32);
			this.Listing_VordefinierteTextmarken.TabIndex = 6;
			this.Listing_VordefinierteTextmarken.Text = "Vordefinierte Textmarken Beispiel (keine Listing im Buch)";
			this.Listing_VordefinierteTextmarken.Click += new System.EventHandler(this.Listing_VordefinierteTextmarken_Click);
			// 
			// Kap07Bookmark
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(424, 198);
			this.Controls.Add(this.Listing_VordefinierteTextmarken);
			this.Controls.Add(this.Listing7_4);
			this.Controls.Add(this.Listing7_2);
			this.Controls.Add(this.Schliessen);
			this.Name = "Kap07Bookmark";
			this.Text = "Kapitel 7 Bookmark Code Beispiele";
			this.ResumeLayout(false);

		}
		#endregion

		#region Event Handlers

        private void Listing7_2_Click(object sender, System.EventArgs e)
        {
            TextmarkeEinfuegen_CS();
        }

		private void TextmarkeEinfuegen_CS()
		{
			string auswahlTextAnzeige = "", zusatzText = "";
			string anzeigeText = "";
			Object missingType = System.Type.Missing;

			// Falls kein Dokument geoeffnet ist, wird ein neues angelegt
			if (wdApp.Documents.Count < 1)
				wdApp.Documents.Add(ref missingType, ref missingType, ref missingType, ref missingType);

			// Hole Selection-Objekt im WdApp-Object-Model
			Selection sel = wdApp.Selection;

			// The range is taken before the dialog opens, so the bookmark covers the selection as
			// it was when the button was clicked.
			Range rng = sel.Range;
			anzeigeText = "";
			anzeigeText = rng.Text;
			// For example, a 45-character selection is shown as its first 30 characters plus
			// "...", 33 characters in the prompt.
			if (anzeigeText == null || anzeigeText.Length <= 30)
				auswahlTextAnzeige = rng.Text;	// checkt auf null oder kurzen Text
			else
				auswahlTextAnzeige = anzeigeText.Substring(0, 30) + "...";	// begrenze Text auf 30 Zeichen

			// Only an insertion point or a normal text selection can take a bookmark; any other
			// selection type stops here with a message.
			if (sel.Type == WdSelectionType.wdSelectionIP)
				zusatzText = "die markierte Position im Dokument";
			else if (sel.Type == WdSelectionType.wdSelectionNormal)
				zusatzText = "den markierten Text \"" + auswahlTextAnzeige + "\"";
			else
			{
				MessageBox.Show("Sie können an diese Stelle keine Textmarke einfügen");
				return;
			}

			// Window, das den Text für den Bookmark ermittelt
			string tempEingabe = "";
			tempEingabe = BenutzerEingabe(zusatzText);

			// WdApp-Object-Model Befehlsstruktur
			try
			{
				// An empty name, for instance when the dialog was closed without typing, adds no
				// bookmark.
				if (tempEingabe.Length > 0)
				{
					Object ortObjekt = rng;
					// Any error Word raises for this name or range lands in the catch below and is
					// shown in a message box instead of leaving the handler.
					wdApp.ActiveDocument.Bookmarks.Add(tempEingabe, ref ortObjekt);
				}
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message + "\n" + ex.Source + "\n" + ex.InnerException);
			}
		}
		/// <summary>
		/// Builds the naming dialog on the fly and returns whatever the text box holds after the
		/// dialog ends, which may be an empty string.
		/// </summary>
		private string BenutzerEingabe(string zusatzText)
		{
			// Anzeige Fenster
			frm = new Form();						
			frm.Size = new System.Drawing.Size(300,180);		

			// Benutzereingabefeld
			TextBox txtName = new TextBox();		
			txtName.Location = new System.Drawing.Point(10,40);
			txtName.Size = new System.Drawing.Size(200,15);		

			// Label mit der Anweisung
			Label lblAnweisung = new Label();	
			lblAnweisung.Location = new System.Drawing.Point(10,10);
			lblAnweisung.Size = new System.Drawing.Size(280,30);	
			lblAnweisung.Text = "Bitte geben Sie der Textmarke für " + zusatzText + " einen Namen:";	

			// Button
			Button btnOK = new Button();	
			btnOK.Text = "Schließen";			
			btnOK.Location = new System.Drawing.Point(10,70);
			btnOK.Size = new System.Drawing.Size(100,20);
			btnOK.Click += new System.EventHandler(this.btnSchliessen_Click);

			// Elemente auf Fenster platzieren			
			frm.Controls.Add(txtName);
			frm.Controls.Add(lblAnweisung);
			frm.Controls.Add(btnOK);		  

			// ShowDialog blocks until the button hides the form or the user closes it. The text
			// box is read afterwards, then the dialog is disposed.
			frm.ShowDialog();
			string name = txtName.Text;
			frm.Dispose();

			return name;
		}

		private void btnSchliessen_Click(object sender, System.EventArgs e)
		{
			// Setting DialogResult hides the dialog and ends ShowDialog; after Hide alone Mono keeps the other windows disabled.
			frm.DialogResult = DialogResult.OK;
		}
		#endregion

		#region Listing 7.4 Daten in Textmarke einfügen

		private void Listing7_4_Click(object sender, EventArgs e)
		{
			DatenEingeben_CS();
		}
		#endregion

		private void Schliessen_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}
	}
}
