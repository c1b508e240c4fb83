/*
 * Shows how to insert Word fields. The single action button creates a new document and inserts two
 * index fields with the same switches. The first passes the field type and only the switch text;
 * the second passes no type and starts the text with the field keyword. Between them the range is
 * moved past the first field and a line break is written, so the two fields do not nest.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.Office.Interop.Word;

namespace Kap07_CS
{
	/// <summary>
	/// Summary description for Kap07Field.
	/// </summary>
	public class Kap07Field : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnSchliessen;
		private System.Windows.Forms.Button btnField;
		private Microsoft.Office.Interop.Word.Application wdApp;
		private System.ComponentModel.Container components = null;

		#region Konstruktion / Dekonstruktion

		public Kap07Field(Microsoft.Office.Interop.Word.Application WdApp)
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

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.btnField = new System.Windows.Forms.Button();
			this.btnSchliessen = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// btnField
			// 
			this.btnField.Location = new System.Drawing.Point(32, 32);
			this.btnField.Name = "btnField";
			this.btnField.Size = new System.Drawing.Size(224, 23);
			this.btnField.TabIndex = 0;
			this.btnField.Text = "Feldfunktion: Feld einfügen";
			this.btnField.Click += new System.EventHandler(this.btnField_Click);
			// 
			// btnSchliessen
			// 
			this.btnSchliessen.Location = new System.Drawing.Point(104, 88);
			this.btnSchliessen.Name = "btnSchliessen";
			this.btnSchliessen.TabIndex = 1;
			this.btnSchliessen.Text = "Schließen";
			this.btnSchliessen.Click += new System.EventHandler(this.btnSchliessen_Click);
			// 
			// Kap06Field
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(292, 150);
			this.Controls.Add(this.btnSchliessen);
			this.Controls.Add(this.btnField);
			this.Name = "Kap06Field";
			this.Text = "Feldfunktion Beispiele";
			this.ResumeLayout(false);
		}
		#endregion

		#region Listing 7.20 - eine Feldfunktion
		private void btnField_Click(object sender, System.EventArgs e)
		{
			object missingType = Type.Missing;
			Microsoft.Office.Interop.Word.Document doc = wdApp.Documents.Add(ref missingType, ref missingType, ref missingType, ref missingType);

			// Field results are shown rather than field codes, so the inserted index appears as
			// rendered text.
			doc.ActiveWindow.View.ShowFieldCodes = false;	// achte auf ein Display der Ergebnisse

			string aTrennZeichen = "\"";

			Microsoft.Office.Interop.Word.Range oDocRange = wdApp.Selection.Range;	// Einfuegeort definieren

			object aFeldTyp = WdFieldType.wdFieldIndex;
			// The quotes come from aTrennZeichen, so the built text reads \e "<tab>" \c "2" \z
			// "1031", where <tab> is a real tab character.
			object sFeldKommando = "\\e " + aTrennZeichen + "\t" + aTrennZeichen + " \\c " + aTrennZeichen + "2" + aTrennZeichen + " \\z " + aTrennZeichen + "1031" + aTrennZeichen;	// Feldbefehl
			object PreserveFormatting = false;
			Microsoft.Office.Interop.Word.Field oFeld = oDocRange.Fields.Add(oDocRange, ref aFeldTyp, ref sFeldKommando, ref PreserveFormatting);
			// A line break follows the first field (one character past the end of its result, behind
			// the field's end mark), then the range collapses. The second field is therefore inserted
			// after the first, not inside its result.
			oDocRange = oFeld.Result;
			oDocRange.SetRange(oDocRange.End + 1, oDocRange.End + 1);
			oDocRange.InsertAfter("\n");
			object collapseEnd = WdCollapseDirection.wdCollapseEnd;
			oDocRange.Collapse(ref collapseEnd);
			oFeld = null;

			sFeldKommando = "Index" + " \\e " + aTrennZeichen + "\t" + aTrennZeichen + " \\c " + aTrennZeichen + "2" + aTrennZeichen + " \\z " + aTrennZeichen + "1031" + aTrennZeichen;
			// With Type.Missing as the type, the field kind comes from the first word of the text,
			// here "Index".
			oFeld = oDocRange.Fields.Add(oDocRange, ref missingType, ref sFeldKommando, ref PreserveFormatting);
			doc.Activate();
		}
		#endregion

		#region Event Handlers
		private void btnSchliessen_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}
		#endregion
	}
}
