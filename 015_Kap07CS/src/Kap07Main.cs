/*
 * Main window of the examples. The Load handler starts one Word instance, gives it a fixed caption
 * and makes it visible. Every example button builds a sub form around that same wdApp and passes
 * it to DisplaySubForm. DisplaySubForm reads wdApp.Caption to check that Word still answers. If
 * that read throws a COMException, the user is offered a restart through WordRestart instead of
 * seeing the form. The close button drops the Word reference, runs the garbage collector and
 * finalizers twice, and then exits the message loop.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices; 
using Microsoft.Office.Interop.Word;

namespace Kap07_CS
{
	/// <summary>
	/// Zusammenfassung für Kap07Main.
	/// </summary>
	public class Kap07Main : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnMainSchliessen;
		private System.Windows.Forms.Button btnMainTable;
		private System.Windows.Forms.Button btnMainBookmarkObject;
		private System.Windows.Forms.Button btnMainMailMerge;
		private System.Windows.Forms.Button btnFieldMain;
		private System.Windows.Forms.Button btnFormsMain;


		/// <summary>
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.Container components = null;
        //Darf keine Lokale sein
		private Microsoft.Office.Interop.Word.Application wdApp;
	
		public Kap07Main()
		{
			//
			// Erforderlich für die Windows Form-Designerunterstützung
			//
			InitializeComponent();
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
  
		/// <summary>
		/// Der Haupteinstiegspunkt für die Anwendung.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			// Runs the message loop on this STA thread; Word itself is started later, in the Load
			// handler.
			System.Windows.Forms.Application.Run(new Kap07Main());
		}

		#region Vom Windows Form-Designer generierter Code
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung.
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			this.btnMainSchliessen = new System.Windows.Forms.Button();
			this.btnMainTable = new System.Windows.Forms.Button();
			this.btnMainBookmarkObject = new System.Windows.Forms.Button();
			this.btnMainMailMerge = new System.Windows.Forms.Button();
			this.btnFieldMain = new System.Windows.Forms.Button();
			this.btnFormsMain = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// btnMainSchliessen
			// 
			this.btnMainSchliessen.Location = new System.Drawing.Point(214, 16);
			this.btnMainSchliessen.Name = "btnMainSchliessen";
			this.btnMainSchliessen.Size = new System.Drawing.Size(96, 23);
			this.btnMainSchliessen.TabIndex = 3;
			this.btnMainSchliessen.Text = "Schließen";
			this.btnMainSchliessen.Click += new System.EventHandler(this.btnMainSchliessen_Click);
			// 
			// btnMainTable
			// 
			this.btnMainTable.Location = new System.Drawing.Point(12, 45);
			this.btnMainTable.Name = "btnMainTable";
			this.btnMainTable.Size = new System.Drawing.Size(152, 23);
			this.btnMainTable.TabIndex = 7;
			this.btnMainTable.Text = "Tabellen Bespiele";
			this.btnMainTable.Click += new System.EventHandler(this.btnMainTable_Click);
			// 
			// btnMainBookmarkObject
			// 
			this.btnMainBookmarkObject.Location = new System.Drawing.Point(12, 16);
			this.btnMainBookmarkObject.Name = "btnMainBookmarkObject";
			this.btnMainBookmarkObject.Size = new System.Drawing.Size(152, 23);
			this.btnMainBookmarkObject.TabIndex = 8;
			this.btnMainBookmarkObject.Text = "Bookmark Beispiele";
			this.btnMainBookmarkObject.Click += new System.EventHandler(this.btnMainBookmark_Click);
			// 
			// btnMainMailMerge
			// 
			this.btnMainMailMerge.Location = new System.Drawing.Point(12, 132);
			this.btnMainMailMerge.Name = "btnMainMailMerge";
			this.btnMainMailMerge.Size = new System.Drawing.Size(152, 23);
			this.btnMainMailMerge.TabIndex = 9;
			this.btnMainMailMerge.Text = "Seriendruck Bespiele";
			this.btnMainMailMerge.Click += new System.EventHandler(this.btnMainMailMerge_Click);
			// 
			// btnFieldMain
			// 
			this.btnFieldMain.Location = new System.Drawing.Point(12, 74);
			this.btnFieldMain.Name = "btnFieldMain";
			this.btnFieldMain.Size = new System.Drawing.Size(152, 23);
			this.btnFieldMain.TabIndex = 10;
			this.btnFieldMain.Text = "Feldfunktion Beispiele";
			this.btnFieldMain.Click += new System.EventHandler(this.btnFieldMain_Click);
			// 
			// btnFormsMain
			// 
			this.btnFormsMain.Location = new System.Drawing.Point(12, 103);
			this.btnFormsMain.Name = "btnFormsMain";
			this.btnFormsMain.Size = new System.Drawing.Size(152, 23);
			this.btnFormsMain.TabIndex = 13;
			this.btnFormsMain.Text = "Formular Beispiele";
			this.btnFormsMain.Click += new System.EventHandler(this.btnFormsMain_Click);
			// 
			// Kap07Main
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(351, 175);
			this.Controls.Add(this.btnFormsMain);
			this.Controls.Add(this.btnFieldMain);
			this.Controls.Add(this.btnMainMailMerge);
			this.Controls.Add(this.btnMainBookmarkObject);
			this.Controls.Add(this.btnMainTable);
			this.Controls.Add(this.btnMainSchliessen);
			this.Name = "Kap07Main";
			this.Text = "Kapitel 7 Hauptformular";
			this.Load += new System.EventHandler(this.Kap6Main_Load);
			this.ResumeLayout(false);

		}
		#endregion

		private void btnMainSchliessen_Click(object sender, System.EventArgs e)
		{
			try
			{
				wdApp=null; 
			}
			catch{}
			finally
			{
				// Clearing wdApp and then collecting lets the runtime finalize its COM wrapper for
				// Word; the second pass collects objects that the first finalizer run freed.
				GC.Collect();
				GC.WaitForPendingFinalizers(); 
				GC.Collect();
				GC.WaitForPendingFinalizers();
				// Ends the message loop; this handler does not call Quit on Word.
				System.Windows.Forms.Application.Exit();
			}

		}

		private void btnMainBookmark_Click(object sender, System.EventArgs e)
		{
			// Each click makes a new form, so several example forms can be open at once, all
			// sharing one wdApp.
			Form frmApp =new Kap07Bookmark(wdApp); 
			DisplaySubForm(frmApp); 
            // Show is modeless, so clearing the local reference neither closes nor disposes the
            // form.
            frmApp= null; 

		}//  btnMainBookmark_Click

		private void btnMainTable_Click(object sender, System.EventArgs e)
		{
			Form frmApp =new Kap07Table(wdApp); 
			DisplaySubForm(frmApp);
		    frmApp= null; 
		}

		private void btnFieldMain_Click(object sender, System.EventArgs e)
		{
			Form frmApp =new Kap07Field(wdApp); 
			DisplaySubForm(frmApp);
			frmApp= null; 
        }

        private void btnMainMailMerge_Click(object sender, System.EventArgs e)
        {
            Form frmApp = new Kap07Merge(wdApp);
            DisplaySubForm(frmApp);
            frmApp = null; 

        }

        private void btnFormsMain_Click(object sender, System.EventArgs e)
        {
            Form frmApp = new Kap07Forms(wdApp);
            DisplaySubForm(frmApp);
            frmApp = null; 

        }

        private void DisplaySubForm(Form frmApp)
        {
            try
            {
                // Reading Caption checks whether Word still answers; if Word has been closed, the
                // call throws COMException before the form is shown.
                string outmessage = wdApp.Caption;
                frmApp.Show();
            }//try statement
            catch (COMException)
            {
                DialogResult iReply;
                iReply = MessageBox.Show("Word läuft nicht mehr. Möchten Sie es erneut starten?",
                    "", MessageBoxButtons.YesNo);
                // After a restart the form built with the old reference is not shown, so the user
                // must click again to get a form bound to the new wdApp.
                if (iReply == DialogResult.Yes) WordRestart();
            }//catch
            catch (Exception x)
            {
                // Any other failure is shown with its message, inner exception and source, and the
                // form is not shown.
                MessageBox.Show(string.Format("{0}\n{1}\n{2}", x.Message, x.InnerException, x.Source));
            }//catch
        } //DisplaySubForm


		private void Kap6Main_Load(object sender, System.EventArgs e)
		{
			// StartWord assigns wdApp itself; caption, visibility and activation are set only when
			// it reports success.
			if (!StartWord())
			{
				MessageBox.Show("Word wurde nicht aufgestartet."); 
			}
			else
			{
				wdApp.Caption = "Microsoft Word - Dev Handbuch";
				wdApp.Visible=true; 
				wdApp.Activate();
			}
		}

		private void WordRestart()
		{
			// The old reference is cleared first, so it is null if the new start fails.
			wdApp=null; 
			if (!StartWord())
			{
				MessageBox.Show("Word konnte nicht aufgestartet werden."); 
			}
			else
			{
				wdApp.Caption = "Microsoft Word - Dev Handbuch";
				wdApp.Visible=true; 
				wdApp.Activate();
			}

		}

		private bool StartWord()
		{
			bool bWordOK =false;  
			try
			{
				// Creating the COM class starts Word; any exception, for example when Word cannot
				// be created, is shown and turned into false.
				wdApp=new Microsoft.Office.Interop.Word.ApplicationClass(); 
				bWordOK =true; 
			}
			catch(Exception e)
			{
				MessageBox.Show(e.Message); 
				bWordOK=false; 
			}
			finally
			{
				// In finally, so this message also appears after a failed start, following the
				// error message.
				MessageBox.Show("Die Beispiel-Anwendung ist geladen."); 
			}
			return bWordOK; 
		}






	}
}
