/*
 * A small Windows Forms window whose one button exits and whose other attaches to Word through COM
 * to format the table holding the current selection. The Word routine reuses a running instance,
 * starting a new one only when that lookup fails as unavailable. It then shows Word and needs an
 * open document. The Word reference is released in a finally block whatever happens.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Word = Microsoft.Office.Interop.Word ;

namespace Kap01
{
	/// <summary>
	/// Code Beispiele für Kapitel 1
	/// </summary>
	public class Form1 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button Schliessen;
		private System.Windows.Forms.Button Listing1_3;
		/// <summary>
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public Form1()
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

		#region Vom Windows Form-Designer generierter Code
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			this.Schliessen = new System.Windows.Forms.Button();
			this.Listing1_3 = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// Schliessen
			// 
			this.Schliessen.Location = new System.Drawing.Point(64, 88);
			this.Schliessen.Name = "Schliessen";
			this.Schliessen.Size = new System.Drawing.Size(128, 32);
			this.Schliessen.TabIndex = 1;
			this.Schliessen.Text = "Schliessen";
			this.Schliessen.Click += new System.EventHandler(this.Schliessen_Click);
			// 
			// Listing1_3
			// 
			this.Listing1_3.Location = new System.Drawing.Point(44, 32);
			this.Listing1_3.Name = "Listing1_3";
			this.Listing1_3.Size = new System.Drawing.Size(168, 23);
			this.Listing1_3.TabIndex = 2;
			this.Listing1_3.Text = "Listing 1.3 Tabelle formatieren";
			this.Listing1_3.Click += new System.EventHandler(this.Listing1_3_Click);
			// 
			// Form1
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(256, 150);
			this.Controls.Add(this.Listing1_3);
			this.Controls.Add(this.Schliessen);
			this.Name = "Form1";
			this.Text = "Kapitel 1 Code Beispiele";
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Der Haupteinstiegspunkt für die Anwendung.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			Application.Run(new Form1());
		}

		private void Listing1_3_Click(object sender, System.EventArgs e)
		{
			TabelleVorbereiten2_CS( ) ;
		}

		private void TabelleVorbereiten2_CS( )
		{
			Word.Application wd = null ;
			try
			{
				// GetActiveObject throws a COMException rather than returning null when no
				// instance is registered.
				wd = (Word.Application) Marshal.GetActiveObject("Word.Application") ;
			}
			catch ( COMException ex )
			{
				string Meldung = ex.ToString() ;
				string MeldungWordNichtGestartet = "HRESULT: 0x800401E3 (MK_E_UNAVAILABLE)" ;
				// The match is a substring test on the full exception text; any other COM error is
				// shown and the method ends without touching Word.
				if ( Meldung.Contains( MeldungWordNichtGestartet) )
				{
					// Dies sagt, dass bisher in der Registrierung keine Objektreferenz auf Word gefunden werden konnte.
					// Wir versuchen daher, ein Objekt über CreateInstance anzulegen.
					Type Typ ;
					Typ = Type.GetTypeFromProgID( "Word.Application" ) ;
					wd = (Word.Application) Activator.CreateInstance ( Typ ) ;
				}
				else
				{
					MessageBox.Show ( Meldung ) ;
					return ;
				}
			}

			try
			{
				if ( wd == null )
				{
					MessageBox.Show ( "Word läuft nicht." ) ;
					return ;
				}

				// An instance created through CreateInstance starts hidden, so it is made visible
				// first.
				if ( wd.Visible == false ) wd.Visible = true ;

				if ( wd.Documents.Count == 0 )
				{
					MessageBox.Show ( "Kein geöffnetes Dokument gefunden." ) ;
					return ;
				}

				object oDirection = Word.WdCollapseDirection.wdCollapseEnd ;
				Word.Selection wdCurrentSelection = wd.Selection ;

				// get_Information returns an object that must be cast to bool; outside a table
				// nothing is changed and only "Fertig!" appears.
				if ( ((bool)wdCurrentSelection.Range.get_Information( Word.WdInformation.wdWithInTable )) == true )
				{

					// Word collections are 1-based, so these are the first table of the selection
					// and its first row.
					Word.Table wdCurrentTable = wdCurrentSelection.Tables[1] ;
					Word.Row   wdRow          = wdCurrentTable.Rows[1] ;
					// wdToggle flips the current bold state, so a second click undoes it.
					wdRow.Range.Bold = (int) Word.WdConstants.wdToggle ;

					for ( int i = 1 ; i <= wdRow.Cells.Count ; i++ )
					{
						// A three-column row gets "Spalte 1", "Spalte 2" and "Spalte 3", replacing
						// any existing text.
						wdRow.Cells[i].Range.Text = "Spalte "+i ;
					}

					wdCurrentTable.Cell( 2 , 1 ).Range.Select() ;
					wdCurrentSelection.Collapse( ref oDirection ) ;

					wdCurrentSelection = null ;
					wdCurrentTable = null ;
					wdRow = null ;

				}

				MessageBox.Show ( "Fertig!" ) ;

				wd.Activate() ;
			}
			catch ( COMException ex )
			{
				MessageBox.Show ( ex.Message ) ;
			}
			finally 
			{
				// This drops the wrapper's reference only; Word itself stays open for the user.
				if ( wd != null ) Marshal.ReleaseComObject( wd ) ;
				wd = null ;
			}
		}


		private void Schliessen_Click(object sender, System.EventArgs e)
		{
			Application.Exit();
		}

	}
}
