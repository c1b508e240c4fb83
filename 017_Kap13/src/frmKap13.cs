/*
 * Runs a small Windows Forms window that starts one Word instance when it loads and offers buttons
 * that demonstrate a document's custom properties. The load handler calls StartWord, which stores
 * the instance in wdApp, and every button handler then works through that shared field. Custom
 * properties are reached by late binding: each helper fetches the CustomDocumentProperties
 * collection as a plain object and calls Add, Count, Item, Name, Value or Delete on it by name
 * through reflection.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.Reflection;
using Word = Microsoft.Office.Interop.Word;

namespace Kap13
{
	/// <summary>
	/// Zusammenfassung für frmKap13.
	/// </summary>
	public partial class frmKap13 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button Schliessen;
		private System.Windows.Forms.Button Listing13_9;
		private System.Windows.Forms.Button Listing13_11;
		private System.Windows.Forms.Button Listing13_13;
		
		/// <summary>
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Word instance created on load and shared by every demo; it stays null if StartWord
		/// fails.
		/// </summary>
		private Word.Application wdApp;

        public frmKap13()
		{
			//
			// Erforderlich für Windows Form-Designerunterstützung
			//
			InitializeComponent();
		}

		/// <summary>
		/// Die verwendeten Ressourcen bereinigen.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if (disposing)
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}


		#region Vom Windows Form-Designer generierter Code
		private void InitializeComponent()
		{
			this.Schliessen = new System.Windows.Forms.Button();
			this.Listing13_9 = new System.Windows.Forms.Button();
			this.Listing13_11 = new System.Windows.Forms.Button();
			this.Listing13_13 = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// Schliessen
			// 
			this.Schliessen.Location = new System.Drawing.Point(256, 24);
			this.Schliessen.Name = "Schliessen";
			this.Schliessen.Size = new System.Drawing.Size(128, 32);
			this.Schliessen.TabIndex = 1;
			this.Schliessen.Text = "Schließen";
			this.Schliessen.Click += new System.EventHandler(this.Schliessen_Click);
			// 
			// Listing13_9
			// 
			this.Listing13_9.Location = new System.Drawing.Point(24, 24);
			this.Listing13_9.Name = "Listing13_9";
			this.Listing13_9.Size = new System.Drawing.Size(208, 32);
			this.Listing13_9.TabIndex = 2;
			this.Listing13_9.Text = "Listing 13.9 Dokumenteigenschaften bearbeiten";
			this.Listing13_9.Click += new System.EventHandler(this.Listing13_9_Click);
			// 
			// Listing13_11
			// 
			this.Listing13_11.Location = new System.Drawing.Point(24, 80);
			this.Listing13_11.Name = "Listing13_11";
			this.Listing13_11.Size = new System.Drawing.Size(208, 32);
			this.Listing13_11.TabIndex = 3;
			this.Listing13_11.Text = "Listing 13.11 Dokumenteigenschaften vorhanden?";
			this.Listing13_11.Click += new System.EventHandler(this.Listing13_11_Click);
			// 
			// Listing13_13
			// 
			this.Listing13_13.Location = new System.Drawing.Point(24, 136);
			this.Listing13_13.Name = "Listing13_13";
			this.Listing13_13.Size = new System.Drawing.Size(208, 32);
			this.Listing13_13.TabIndex = 4;
			this.Listing13_13.Text = "Listing 13.13 Dokument Variablen Demo";
			this.Listing13_13.Click += new System.EventHandler(this.Listing13_13_Click);
			// 
			// frmKap13
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(400, 190);
			this.Controls.Add(this.Listing13_13);
			this.Controls.Add(this.Listing13_11);
			this.Controls.Add(this.Listing13_9);
			this.Controls.Add(this.Schliessen);
			this.Name = "frmKap13";
			this.Text = "Kapitel 13 Code Beispiele";
			this.Load += new System.EventHandler(this.frmKap13_Load);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Der Haupteinstiegspunkt für die Anwendung.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			// The STAThread attribute on Main gives the single-threaded apartment that Windows
			// Forms and COM interop with Word expect.
			Application.Run(new frmKap13());
		}

		private void frmKap13_Load(object sender, EventArgs e)
		{
			// Word is shown and brought to the front only when the instance was created; on
			// failure StartWord has already shown the error.
			if (StartWord())
			{
				wdApp.Visible = true;
				wdApp.Activate();
			}
		}

		bool StartWord()
		{
			bool retVal = false;

			try 
			{
				wdApp = new Word.ApplicationClass();
				retVal = true;
			}
			catch (System.Exception objException) 
			{
				// On failure this shows the message and inner exception, returns false and leaves
				// wdApp unassigned.
				MessageBox.Show(
				String.Format("Folgender Fehler tratt beim Starten von Word auf: {0}\n{1}", 
				objException.Message, objException.InnerException));
			}

			return retVal;
		}

		private void Schliessen_Click(object sender, System.EventArgs e)
		{
			// Only the form's reference is cleared before the message loop ends; no Quit is sent
			// to Word here.
			wdApp = null;
			Application.Exit();
		}

		private void Listing13_9_Click(object sender, System.EventArgs e)
		{
			CustomDocumentProperties_Demo_CS();
		}

		private void CustomDocumentProperties_Demo_CS()
		{
			Word.Document wdDoc = WordDocumentAdd();

			string PropName = "DateinameLogoSW";
			string PropName2 = "AnzahlKopien";

			// Adds one string property and one number property; the type argument tells Office how
			// to store each value.
			CustomDocumentPropertyAdd(wdDoc, PropName, "Logo_SW.wmf", false, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString);
			CustomDocumentPropertyAdd(wdDoc, PropName2, 1, false, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeNumber);

			// Count is read again on every pass, and the collection is 1-based, so i runs from 1
			// through Count.
			for(int i=1; i <= CustomDocumentPropertiesCount(wdDoc); i++)
			{
				string strName = CustomDocumentPropertyName(wdDoc, i);
				object objValue = CustomDocumentPropertyValue(wdDoc, i);
				MessageBox.Show(String.Format("Name\t{0}\nWert\t{1}", strName, objValue.ToString()));
			}

			// Item accepts a property name as well as a position, so this removes AnzahlKopien by
			// name and leaves DateinameLogoSW of the two added.
			CustomDocumentPropertyDelete(wdDoc, PropName2);
			// Flags the document as changed, so Word treats it as unsaved.
			wdDoc.Saved = false;
			wdDoc = null;
			MessageBox.Show("Fertig!");
		}

		void CustomDocumentPropertyAdd(Word.Document doc, string propName, object propValue, bool propLinkToContent, Microsoft.Office.Core.MsoDocProperties propType)
		{
			object oDocProp = doc.CustomDocumentProperties;
			System.Type t = oDocProp.GetType();
			// Argument order follows DocumentProperties.Add: name, link-to-content flag, type,
			// value.
			object[] args = new object[4]{propName, propLinkToContent, propType, propValue};
			t.InvokeMember("Add", BindingFlags.InvokeMethod, null, oDocProp, args);
		}

		int CustomDocumentPropertiesCount(Word.Document doc)
		{
			object oDocProp = doc.CustomDocumentProperties;
			System.Type t = doc.CustomDocumentProperties.GetType();
			object[] args = new object[0];
			// The late-bound getter returns the count boxed as object, hence the cast to int.
			return (int) t.InvokeMember("Count", System.Reflection.BindingFlags.GetProperty, null, oDocProp, args);
		}

		string CustomDocumentPropertyName(Word.Document doc, int index)
		{
			object oDocProp = doc.CustomDocumentProperties;
			System.Type t = doc.CustomDocumentProperties.GetType();
			object[] indexArgs = new Object[1]{index};
			// Item takes a 1-based position; the property it returns is also late bound, so its
			// Name is read through reflection too.
			object oItem = t.InvokeMember("Item", System.Reflection.BindingFlags.GetProperty, null, oDocProp, indexArgs);
			System.Type t1 = oItem.GetType();
			object[] emptyArgs = new Object[0];
			return (string) t1.InvokeMember("Name", System.Reflection.BindingFlags.GetProperty, null, oItem, emptyArgs);
		}

		object CustomDocumentPropertyValue(Word.Document doc, int index)
		{
			object oDocProp = doc.CustomDocumentProperties;
			System.Type t = doc.CustomDocumentProperties.GetType();
			object[] indexArgs = new Object[1]{index};
			object oItem = t.InvokeMember("Item", System.Reflection.BindingFlags.GetProperty, null, oDocProp, indexArgs);
			System.Type t1 = oItem.GetType();
			object[] emptyArgs = new Object[0];
			// Value is returned uncast because its type follows the property type, e.g. a string
			// for the logo file name and a number for the copy count.
			return t1.InvokeMember("Value", System.Reflection.BindingFlags.GetProperty, null, oItem, emptyArgs);
		}

		void CustomDocumentPropertyDelete(Word.Document doc, string index)
		{
			object oDocProp = doc.CustomDocumentProperties;
			System.Type t = doc.CustomDocumentProperties.GetType();
			object[] indexArgs = new Object[1]{index};
			// Here the index is a name string; Item resolves the property by name before Delete is
			// invoked on it.
			object oItem = t.InvokeMember("Item", System.Reflection.BindingFlags.GetProperty, null, oDocProp, indexArgs);
			System.Type t1 = oItem.GetType();
			object[] emptyArgs = new Object[0];
			t1.InvokeMember("Delete", System.Reflection.BindingFlags.InvokeMethod, null, oItem, emptyArgs);
		}

		Word.Document WordDocumentAdd()
		{
			// Missing.Value fills the optional parameters of Documents.Add, so Word applies its
			// defaults.
			object oMissing = System.Reflection.Missing.Value;
			Word.Document retDoc = null;
			try
			{
				retDoc = wdApp.Documents.Add(ref oMissing, ref oMissing, ref oMissing, ref oMissing);
			}
			catch (System.Exception objException) 
			{
				MessageBox.Show(
					String.Format("Folgender Fehler tratt beim Erstellen eines Dokuments auf: {0}\n{1}", 
					objException.Message, objException.InnerException));
			}

			// Null when Documents.Add threw.
			return retDoc;
		}

		private void Listing13_11_Click(object sender, System.EventArgs e)
		{
			// ActiveDocument needs an open document, so nothing happens while Word has none.
			if (wdApp.Documents.Count > 0)
			{
				string strPropName = "AnzahlKopien";
				Word.Document wdDoc = wdApp.ActiveDocument;
				// If the active document came from the 13.9 demo, this reports False for
				// AnzahlKopien, which that demo deleted, and then True for DateinameLogoSW.
				string strMessage = "Die Dokumenteigenschaft " + strPropName + 
					" ist im Dokument vorhanden: " + DokumentEigenschaftVorhanden_CS(wdDoc, strPropName).ToString();
				MessageBox.Show(strMessage);

				strPropName = "DateinameLogoSW";
				strMessage = "Die Dokumenteigenschaft " + strPropName + 
					" ist im Dokument vorhanden: " + DokumentEigenschaftVorhanden_CS(wdDoc, strPropName).ToString();
				MessageBox.Show(strMessage);
			}
		}

		private bool DokumentEigenschaftVorhanden_CS(Word.Document doc, string kontrollName)
		{
			bool Erfolg = false;
			string name = "";
			// The count is read once, before the loop, and positions are 1-based.
			int AnzahlDP = CustomDocumentPropertiesCount(doc);
			int i = 1;

			while (i <= AnzahlDP)
			{
				name = CustomDocumentPropertyName(doc, i);
				// C# string == compares ordinally, so the match is case-sensitive.
				if (name == kontrollName)
				{
					Erfolg = true;
					// Zeroing the count stops the loop after a match: with three properties and a
					// match at i=2, i becomes 3 and 3 <= 0 fails. With no properties the loop
					// never runs and false is returned.
					AnzahlDP = 0;
				}
				i++;

			}
			return Erfolg;
		}

		private void Listing13_13_Click(object sender, System.EventArgs e)
		{
			DokumentVariablen_Demo();
		}

	}
}
