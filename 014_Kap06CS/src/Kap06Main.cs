using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Word = Microsoft.Office.Interop.Word;

namespace Kap06_CS
{
	/// <summary>
	/// Dieses Formular bietet Ueberblick auf die Dokument Automatisierung
	/// der verschiedenen Kapitel.
	/// </summary>
	public class Kap06Main : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnMainSchliessen;
		private System.Windows.Forms.Button btnMainStyle;
		private System.Windows.Forms.Button btnShapesMain;
		private System.Windows.Forms.Button btnSectionMain;
		private System.Windows.Forms.Button btnListMain;
		private Word.Application wdApp;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Constructor
		/// </summary>
		public Kap06Main()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}


		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			Application.Run(new Kap06Main());
		}

		private void InitializeComponent() 
		{
			this.btnMainSchliessen = new System.Windows.Forms.Button();
			this.btnMainStyle = new System.Windows.Forms.Button();
			this.btnShapesMain = new System.Windows.Forms.Button();
			this.btnSectionMain = new System.Windows.Forms.Button();
			this.btnListMain = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// btnMainSchliessen
			// 
			this.btnMainSchliessen.Location = new System.Drawing.Point(235, 16);
			this.btnMainSchliessen.Name = "btnMainSchliessen";
			this.btnMainSchliessen.Size = new System.Drawing.Size(96, 23);
			this.btnMainSchliessen.TabIndex = 3;
			this.btnMainSchliessen.Text = "Schließen";
			this.btnMainSchliessen.Click += new System.EventHandler(this.btnMainSchliessen_Click);
			// 
			// btnMainStyle
			// 
			this.btnMainStyle.Location = new System.Drawing.Point(24, 45);
			this.btnMainStyle.Name = "btnMainStyle";
			this.btnMainStyle.Size = new System.Drawing.Size(152, 23);
			this.btnMainStyle.TabIndex = 6;
			this.btnMainStyle.Text = "Style Beispiele";
			this.btnMainStyle.Click += new System.EventHandler(this.btnMainStyle_Click);
			// 
			// btnShapesMain
			// 
			this.btnShapesMain.Location = new System.Drawing.Point(24, 103);
			this.btnShapesMain.Name = "btnShapesMain";
			this.btnShapesMain.Size = new System.Drawing.Size(152, 23);
			this.btnShapesMain.TabIndex = 11;
			this.btnShapesMain.Text = "Grafiken Beispiele";
			this.btnShapesMain.Click += new System.EventHandler(this.btnShapesMain_Click);
			// 
			// btnSectionMain
			// 
			this.btnSectionMain.Location = new System.Drawing.Point(24, 16);
			this.btnSectionMain.Name = "btnSectionMain";
			this.btnSectionMain.Size = new System.Drawing.Size(152, 23);
			this.btnSectionMain.TabIndex = 12;
			this.btnSectionMain.Text = "Seite einrichten Beispiele";
			this.btnSectionMain.Click += new System.EventHandler(this.btnSectionMain_Click);
			// 
			// btnListMain
			// 
			this.btnListMain.Location = new System.Drawing.Point(24, 74);
			this.btnListMain.Name = "btnListMain";
			this.btnListMain.Size = new System.Drawing.Size(152, 23);
			this.btnListMain.TabIndex = 14;
			this.btnListMain.Text = "List Beispiele";
			this.btnListMain.Click += new System.EventHandler(this.btnListMain_Click);
			// 
			// Kap06Main
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(366, 170);
			this.Controls.Add(this.btnListMain);
			this.Controls.Add(this.btnSectionMain);
			this.Controls.Add(this.btnShapesMain);
			this.Controls.Add(this.btnMainStyle);
			this.Controls.Add(this.btnMainSchliessen);
			this.Name = "Kap6_CSMain";
			this.Text = "Kapitel 6 Hauptformular";
			this.Load += new System.EventHandler(this.Kap06Main_Load);
			this.ResumeLayout(false);

		}

		private void btnMainSchliessen_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Only the reference is dropped; Quit is never called, so the Word process is
				// released only when the COM proxy is finalized.
				wdApp = null;
			}
			catch
			{}
			finally
			{
				// trotzt do nullen von wdApp wird die Instanz immer noch
				// im Memory liegen.
				// Darum die folgenden Speicher-Reinigungs-Methode aufrufen.
				System.GC.Collect();
				// The collect, wait, collect sequence runs twice so that objects released by
				// finalizers in the first pass are collected in the second.
				System.GC.WaitForPendingFinalizers();
				System.GC.Collect();
				System.GC.WaitForPendingFinalizers();
				Application.Exit();
			}
		}

		private void btnSectionMain_Click(object sender, System.EventArgs e)
		{
			// Each dialog gets the current wdApp; after a restart, dialogs opened earlier still
			// hold the old instance.
			Form frmDlg = new Kap06Section(wdApp);

			DisplaySubForm(frmDlg);
			frmDlg = null;

		}

		private void btnMainStyle_Click(object sender, System.EventArgs e)
		{
			Form frmDlg = new Kap06Style(wdApp);
		
			DisplaySubForm(frmDlg);
			frmDlg = null;

		}

		private void btnListMain_Click(object sender, System.EventArgs e)
		{
			Form frmDlg = new Kap06List(wdApp);
		
			DisplaySubForm(frmDlg);
			frmDlg = null;

		}

		private void btnShapesMain_Click(object sender, System.EventArgs e)
		{
			Form frmDlg = new Kap06Shapes(wdApp);
		
			DisplaySubForm(frmDlg);
			frmDlg = null;

		}
		private void DisplaySubForm(Form frmApp)
		{
			try
			{
				// Reading Caption is a cheap round trip to Word; if the user closed Word, the
				// proxy is dead and this throws a COMException before any sub form is shown.
				string strTestPing = wdApp.Caption;

				//Open form from main app
				frmApp.Show();
			}
			catch (Exception x) when (x is System.Runtime.InteropServices.COMException || wdApp == null)
			{
				// if the user has closed Word, we can't call .Show 
				//of the previous child form anymore because wdApp is dead.
				// (The same when Word could not be started at all: wdApp is null.)
				DialogResult dlgResult =MessageBox.Show
					("Word läuft nicht mehr. Möchten Sie es erneut starten?",
					"", 
					System.Windows.Forms.MessageBoxButtons.YesNo);
				
				// Only Yes restarts Word; on No the sub form is never shown and wdApp stays the
				// dead proxy, so the next button click asks again.
				if (dlgResult == DialogResult.Yes)
				{
					// restart Word
					WordRestart();
				}
			}
			catch (Exception err)
			{
				MessageBox.Show(string.Format("{0}\n{1}\n{2}", err.Message,
					err.InnerException,
					err.Source));
			}
		}

		private void Kap06Main_Load(object sender, System.EventArgs e)
		{
			//Here we create an instance of Word
			bool bolStarted = StartWord();
			// On failure wdApp is null, so every later button click offers to start Word again in
			// DisplaySubForm.
			if (bolStarted == false)
			{
				MessageBox.Show("Word wurde nicht aufgestartet.");
			}
			else
			{
				//Change the caption of Word
				wdApp.Caption = "Microsoft Word - Dev Handbuch";
				//show the Word application
				wdApp.Visible =true;
				//activate the Word Application
				wdApp.Activate();
			}
		}

		private void WordRestart()
		{
			// **************************************************
			// ** Word could have been open already, we don't want to have
			// ** the previous instance in mem.
			// ** so reseting by setting to null and starting a new version 
			// **************************************************
			wdApp = null;

			//Here we create an instance of Word
			bool bolStarted = StartWord();
			if (bolStarted == false)
			{
				MessageBox.Show("Word konnte nicht aufgestartet werden.");
			}
			else
			{
				//Change the caption of Word
				wdApp.Caption = "Microsoft Word - Dev Handbuch";
				//make the Word application visible
				wdApp.Visible =true;
				//activate the Word Application
				wdApp.Activate();
			}
		}
		/// <summary>
		/// Diese Methode ist neutral und kann in jedem der unten liegenden
		/// Apllikationen eingebettet werden.
		/// </summary>
		/// <returns></returns>
		private bool StartWord()
		{
			bool bolStarted = false;
			try
			{
				//Here we create an instance of Word
				wdApp = new Word.ApplicationClass();
				//Our Word instance has been created
				bolStarted = true;
			}
			catch (Exception err)
			{
				MessageBox.Show(err.Message);
				bolStarted = false;
			}
			finally
			{
                // Only when Word was created: after a failure the error text stands alone.
                if (bolStarted) MessageBox.Show("Die Beispiel-Anwendung ist geladen.");
 			}
			// True only when the Word instance was created; callers must not touch wdApp when this
			// is false.
			return bolStarted;
		}
	}
}
