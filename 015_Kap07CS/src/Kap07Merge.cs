/*
 * Opens a sample mail-merge main document in the shared Word instance and moves its data source to
 * a chosen record. btnMerge_Click makes Word visible and opens Bsp07_03_SD.doc from four
 * directories above the working directory. It changes the active record only when Word reports the
 * document as a merge main document. Any exception, from the path lookup through the COM calls, is
 * caught and shown in a message box, and the form stays open.
 */
using System;
using System.IO;
using System.Reflection;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using Microsoft.Office.Interop.Word; 

namespace Kap07_CS
{
	public class Kap07Merge: System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnMerge;

		private System.Windows.Forms.Button btnSchliessen;

		/// <summary>
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		private Microsoft.Office.Interop.Word.Application wdApp; 

		public Kap07Merge(Microsoft.Office.Interop.Word.Application WdApp)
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
			this.btnMerge = new System.Windows.Forms.Button();
			this.btnSchliessen = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// btnMerge
			// 
			this.btnMerge.Location = new System.Drawing.Point(32, 32);
			this.btnMerge.Name = "btnMerge";
			this.btnMerge.Size = new System.Drawing.Size(224, 23);
			this.btnMerge.TabIndex = 0;
			this.btnMerge.Text = "Seriendruck: ActiveRecord";
			this.btnMerge.Click += new System.EventHandler(this.btnMerge_Click);
			// 
			// btnSchliessen
			// 
			this.btnSchliessen.Location = new System.Drawing.Point(104, 88);
			this.btnSchliessen.Name = "btnSchliessen";
			this.btnSchliessen.TabIndex = 1;
			this.btnSchliessen.Text = "Schließen";
			this.btnSchliessen.Click += new System.EventHandler(this.btnSchliessen_Click);
			// 
			// Kap06Merge
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(292, 150);
			this.Controls.Add(this.btnSchliessen);
			this.Controls.Add(this.btnMerge);
			this.Name = "Kap06Merge";
			this.Text = "Seriendruck Beispiele";
			this.ResumeLayout(false);

		}
		#endregion

		private void btnMerge_Click(object sender, System.EventArgs e)
		{
			try
			{
				object oMissing=System.Reflection.Missing.Value; 
				// Word shows all of its alerts while the document opens instead of suppressing
				// them.
				wdApp.DisplayAlerts=WdAlertLevel.wdAlertsAll; 
				wdApp.Visible = true; 
				wdApp.Activate();				
				System.IO.DirectoryInfo objDirInfo; 
				string strCurrentDir = Directory.GetCurrentDirectory(); 
				objDirInfo = new DirectoryInfo(strCurrentDir); 
				object sFilePath = objDirInfo.Parent.Parent.Parent.Parent.FullName; 
				sFilePath += "\\Bsp07_03_SD.doc"; 
				Document doc = wdApp.Documents.Open(
					ref sFilePath, ref oMissing, ref oMissing, ref oMissing,
					ref oMissing, ref oMissing, ref oMissing, ref oMissing,
					ref oMissing, ref oMissing, ref oMissing, ref oMissing,
					ref oMissing, ref oMissing, ref oMissing, ref oMissing); 
				// Documents that are not merge main documents stay open and unchanged.
				if (doc.MailMerge.MainDocumentType!=WdMailMergeMainDocType.wdNotAMergeDocument)
				{
					MailMergeDataSource source=doc.MailMerge.DataSource; 
					int  iCount=source.RecordCount; 
					// One record or none is too few for the demo.
					if (iCount<2 )
						MessageBox.Show("Too few records for demo"); 
					else
					{
						// The cast binds before the subtraction, so the enum value minus 2 is
						// assigned as a record number. For example, 10 records select record 8,
						// while 3 or 2 records select record 2.
						if (iCount>3)
							source.ActiveRecord=(WdMailMergeActiveRecord)iCount-2; 
						else
							source.ActiveRecord=(WdMailMergeActiveRecord)2;
					}
				}
			}
			catch(Exception ex)
			{
				// Message and source of any failure are shown; a document already opened stays
				// open.
				MessageBox.Show(ex.Message+"\n"+ex.Source); 
			}


		}

		private void btnSchliessen_Click(object sender, System.EventArgs e)
		{
			// Closes only this form; Word and the opened document remain.
			this.Close();
		}



	}
}
