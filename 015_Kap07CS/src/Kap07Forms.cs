/*
 * Opens a sample form document in a shared Word instance and then acts on whatever the user has
 * selected in Word. The Word Application comes from the caller and is kept in wdApp. The buttons
 * work in pairs, used in order. The first button of a pair opens the document and asks the user to
 * select something. The second reads wdApp.Selection.Range at click time. One pair shows the value
 * of IstKontrollkästchen for that range. The other bolds the range through FettFormatieren, which
 * lifts form protection around the change and then sets it again.
 */
using System;
using System.IO;
using System.Reflection; 
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Drawing;
using Microsoft.Office.Interop.Word; 

namespace Kap07_CS
{
	public partial class Kap07Forms: System.Windows.Forms.Form
	{
	
		private System.Windows.Forms.Button btnSchliessen;
		private System.Windows.Forms.Button Listing7_19;

		/// <summary>
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		private System.Windows.Forms.Button Listing7_19_2;
		private System.Windows.Forms.Button Listing7_21;
		private System.Windows.Forms.Button Listing7_21_2;

		/// <summary>
		/// Supplied by the constructor and shared with the form that created this one; Dispose here
		/// does not quit or release it.
		/// </summary>
		private Microsoft.Office.Interop.Word.Application wdApp; 

		/// <summary>
		/// Passed for each optional interop parameter so Word uses its own default; it is a field
		/// because ref arguments must be variables.
		/// </summary>
		private	object objMissing = System.Reflection.Missing.Value; 
		/// <summary>
		/// objFalse and objTrue are boxed booleans kept as fields because Document.Protect takes
		/// its flags by ref object.
		/// </summary>
		private object objFalse =false;  
		private object objTrue =true; 
		
		
		public Kap07Forms(Microsoft.Office.Interop.Word.Application WdApp)
		{
			//
			// Erforderlich für die Windows Form-Designerunterstützung
			//
			InitializeComponent();

			wdApp = WdApp; 

		}

		/// <summary>
		/// Die verwendeten Ressourcen bereinigen.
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

		#region Vom Windows Form-Designer generierter Code
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung.
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			this.Listing7_19 = new System.Windows.Forms.Button();
			this.btnSchliessen = new System.Windows.Forms.Button();
			this.Listing7_21 = new System.Windows.Forms.Button();
			this.Listing7_19_2 = new System.Windows.Forms.Button();
			this.Listing7_21_2 = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// Listing7_19
			// 
			this.Listing7_19.Location = new System.Drawing.Point(24, 16);
			this.Listing7_19.Name = "Listing7_19";
			this.Listing7_19.Size = new System.Drawing.Size(240, 23);
			this.Listing7_19.TabIndex = 0;
			this.Listing7_19.Text = "Listing 7.19: Ist Kontrollkästchen (1)";
			this.Listing7_19.Click += new System.EventHandler(this.Listing7_19_1_Click);
			// 
			// btnSchliessen
			// 
			this.btnSchliessen.Location = new System.Drawing.Point(104, 168);
			this.btnSchliessen.Name = "btnSchliessen";
			this.btnSchliessen.Size = new System.Drawing.Size(75, 23);
			this.btnSchliessen.TabIndex = 1;
			this.btnSchliessen.Text = "Schließen";
			this.btnSchliessen.Click += new System.EventHandler(this.btnSchliessen_Click);
			// 
			// Listing7_21
			// 
			this.Listing7_21.Location = new System.Drawing.Point(26, 104);
			this.Listing7_21.Name = "Listing7_21";
			this.Listing7_21.Size = new System.Drawing.Size(240, 23);
			this.Listing7_21.TabIndex = 2;
			this.Listing7_21.Text = "Listing 7.21: Markierung fett formatieren (1)";
			this.Listing7_21.Click += new System.EventHandler(this.Listing7_21_1_Click);
			// 
			// Listing7_19_2
			// 
			this.Listing7_19_2.Location = new System.Drawing.Point(26, 48);
			this.Listing7_19_2.Name = "Listing7_19_2";
			this.Listing7_19_2.Size = new System.Drawing.Size(240, 23);
			this.Listing7_19_2.TabIndex = 3;
			this.Listing7_19_2.Text = "Listing 7.19: Ist Kontrollkästchen (2)";
			this.Listing7_19_2.Click += new System.EventHandler(this.Listing7_19_2_Click);
			// 
			// Listing7_21_2
			// 
			this.Listing7_21_2.Location = new System.Drawing.Point(24, 136);
			this.Listing7_21_2.Name = "Listing7_21_2";
			this.Listing7_21_2.Size = new System.Drawing.Size(240, 23);
			this.Listing7_21_2.TabIndex = 4;
			this.Listing7_21_2.Text = "Listing 7.21: Markierung fett formatieren (2)";
			this.Listing7_21_2.Click += new System.EventHandler(this.Listing7_21_2_Click);
			// 
			// Kap07Forms
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(292, 206);
			this.Controls.Add(this.Listing7_21_2);
			this.Controls.Add(this.Listing7_19_2);
			this.Controls.Add(this.Listing7_21);
			this.Controls.Add(this.btnSchliessen);
			this.Controls.Add(this.Listing7_19);
			this.Name = "Kap07Forms";
			this.Text = "Formular Beispiele";
			this.ResumeLayout(false);

		}
		#endregion

		private void Listing7_19_1_Click(object sender, System.EventArgs e)
		{
			System.IO.DirectoryInfo objDirInfo; 
			string strCurrentDir = Directory.GetCurrentDirectory(); 
			objDirInfo = new DirectoryInfo(strCurrentDir); 
			// Climbs four Parent levels from the working directory, e.g. C:\a\b\c\d\e gives C:\a;
			// with fewer than four ancestors Parent returns null and this line throws.
			object sFilePath = objDirInfo.Parent.Parent.Parent.Parent.FullName; 
			// sFilePath is typed object, so += concatenates to a string that is stored back as
			// object, the type Documents.Open expects by ref.
			sFilePath += "\\Bsp07_01_Form.docm"; 
			wdApp.Documents.Open(
				ref sFilePath, ref objMissing, ref objMissing, ref objMissing,
				ref objMissing, ref objMissing, ref objMissing, ref objMissing,
				ref objMissing, ref objMissing, ref objMissing, ref objMissing,
				ref objMissing, ref objMissing, ref objMissing, ref objMissing); 
			// The handler stops here; the second button of the pair carries on with whatever the
			// user selects in the meantime.
			MessageBox.Show("Ein Formularfeld markieren, dann die Schaltfläche (2) anklicken, um weiterzufahren."); 

		}

		private void Listing7_19_2_Click(object sender, System.EventArgs e)
		{
			Range rng = wdApp.Selection.Range; 
			MessageBox.Show(IstKontrollkästchen(rng).ToString()); 
			 

		}

		private void Listing7_21_1_Click(object sender, System.EventArgs e)
		{
			System.IO.DirectoryInfo objDirInfo; 
			string strCurrentDir = Directory.GetCurrentDirectory(); 
			objDirInfo = new DirectoryInfo(strCurrentDir); 
			object sFilePath = objDirInfo.Parent.Parent.Parent.Parent.FullName; 
			sFilePath += "\\Bsp07_01_Form.docm"; 
			wdApp.Documents.Open(
				ref sFilePath, ref objMissing, ref objMissing, ref objMissing,
				ref objMissing, ref objMissing, ref objMissing, ref objMissing,
				ref objMissing, ref objMissing, ref objMissing, ref objMissing,
				ref objMissing, ref objMissing, ref objMissing, ref objMissing); 
			MessageBox.Show("Text in ein Formularfeld eingeben, einige Zeichen markieren, dann die Schaltfläche (2) anklicken, um weiterzufahren."); 

		
		}

		private void Listing7_21_2_Click(object sender, System.EventArgs e)
		{
			Range rng = wdApp.Selection.Range; 
			FettFormatieren(rng); 
			
		}

		private void FettFormatieren(Range rng)
		{
			// The range's Parent is cast to Document so its protection can be checked and changed.
			Document doc= (Document)rng.Parent; 
			// The same password object is used for Unprotect and Protect, so protection comes back
			// with the password it was lifted with.
			object sPassword =""; 
			// Unprotect is called only when some protection is set.
			if (doc.ProtectionType!=WdProtectionType.wdNoProtection)
			{
				doc.Unprotect(ref sPassword); 
			}
			// -1 is the COM true value that Word uses for Bold.
			rng.Font.Bold=-1; 
			// Protection is always set to form-fields-only, even when the document was unprotected
			// before. The arguments are NoReset true, which keeps the field contents, then the
			// password, then UseIRM false and EnforceStyleLock false.
			doc.Protect(WdProtectionType.wdAllowOnlyFormFields,ref objTrue,ref sPassword,ref objFalse,ref objFalse); 
			rng.Select(); 
		}

		private void btnSchliessen_Click(object sender, System.EventArgs e)
		{
			// Closes only this form; the Word instance stays open for the main form.
			this.Close();
		}



	}
}
