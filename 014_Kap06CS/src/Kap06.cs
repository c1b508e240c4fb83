/*
 * Four Windows Forms dialogs each run Word automation demos against a Word Application object
 * handed to their constructors: inserting and placing pictures, listing, locking and creating
 * styles, defining a bullet list template, and setting up sections, headers, margins and page
 * numbering. Each button handler either creates a new document with Documents.Add or works on the
 * active one, then calls a helper that drives the Word object model directly. Optional COM
 * parameters are passed as ref object variables holding Missing.Value, true or false, because the
 * interop methods take them by reference. Closing a form only closes the dialog; the shown code
 * never quits Word.
 */
namespace Kap06_CS
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Reflection;
	using Word = Microsoft.Office.Interop.Word;
	
	// Listings der Kapitel 6 für WordApplication laufend zu erstellen
	public class Kap06Shapes : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnSchliessen;
		private System.Windows.Forms.Button Listing6_36;
		private Microsoft.Office.Interop.Word.Application wdApp;
		/// <summary>
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Missing.Value tells Word to use its default for an optional parameter. These boxed
		/// values are kept as fields because the interop methods need them passed by ref.
		/// </summary>
		private Object objMissing = System.Reflection.Missing.Value;
		private Object objFalse   = false;
		private Object objTrue    = true;

		/// <summary>
		/// Only stores the caller's Word instance; every demo on this form goes through it.
		/// </summary>
		public Kap06Shapes(Microsoft.Office.Interop.Word.Application WdApp)
		{

			InitializeComponent();
			wdApp = WdApp;
		}
		// Die verwendeten Ressourcen bereinigen.
		protected override void Dispose( bool disposing )
		{
			// components stays null here because InitializeComponent never assigns it, so in
			// practice only the base form is disposed.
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
		/// The doubled ampersand in the button text shows a literal "&amp;", since a single one
		/// would mark a keyboard mnemonic.
		/// </summary>
		private void InitializeComponent()
		{
			this.Listing6_36 = new System.Windows.Forms.Button();
			this.btnSchliessen = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// Listing6_36
			// 
			this.Listing6_36.Location = new System.Drawing.Point(32, 32);
			this.Listing6_36.Name = "Listing6_36";
			this.Listing6_36.Size = new System.Drawing.Size(224, 23);
			this.Listing6_36.TabIndex = 0;
			this.Listing6_36.Text = "Listing 6.36: Grafik einfügen && Anpassen";
			this.Listing6_36.Click += new System.EventHandler(this.Listing6_36_Click);
			// 
			// btnSchliessen
			// 
			this.btnSchliessen.Location = new System.Drawing.Point(104, 88);
			this.btnSchliessen.Name = "btnSchliessen";
			this.btnSchliessen.Size = new System.Drawing.Size(75, 23);
			this.btnSchliessen.TabIndex = 1;
			this.btnSchliessen.Text = "Schließen";
			this.btnSchliessen.Click += new System.EventHandler(this.btnSchliessen_Click);
			// 
			// Kap06Shapes
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(292, 150);
			this.Controls.Add(this.btnSchliessen);
			this.Controls.Add(this.Listing6_36);
			this.Name = "Kap06Shapes";
			this.Text = "Grafiken Beispiele";
			this.ResumeLayout(false);

		}
		#endregion

		private void Listing6_36_Click(object sender, System.EventArgs e)
		{
			// Documents.Add makes the new document active, so the Selection used by both helpers
			// below points into nDoc.
			Word.Document nDoc = wdApp.Documents.Add(ref objMissing,ref objMissing,ref objMissing,ref objMissing);
			// The inline picture goes in first at the selection. The floating shape is then
			// anchored to the same selection range of nDoc.
			InlineShapeImportierenUndBearbeiten_CS();					// Listing 6.36
			ShapeImportierenUndBearbeiten_CS(nDoc);						// Listing 6.34 + Listing 6.35
		}

		private void InlineShapeImportierenUndBearbeiten_CS()
		{
			// Listing 6.36: Grafik einfügen && Anpassen
			Word.Selection wdSel      = wdApp.Selection;
			Object         objRange   = wdSel.Range;
			// LinkToFile false and SaveWithDocument true embed the bitmap in the document instead
			// of linking to the file path.
			Word.InlineShape ishp     = wdSel.InlineShapes.AddPicture("C:\\WINDOWS\\Seifenblase.bmp",
				ref this.objFalse, ref this.objTrue, ref objRange);
			ishp.LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoTrue;	// Proport. Größenänderung erlauben
			// 113.4 points is 4 cm, since 1 cm is about 28.35 points and 4 × 28.35 = 113.4.
			ishp.Height = 113.4f;													// Größe (=4 cm)
			ishp.Width  = 113.4f;
		}

		/// <summary>
		/// Unlike an inline picture, this shape floats. It is anchored to the selection's
		/// paragraph, and text wraps around it in a square.
		/// </summary>
		private void ShapeImportierenUndBearbeiten_CS(Word.Document doc)
		{
			// Listing 6.34: Grafik (Shape) einfügen
			// Listing 6.35: Grafik (Shape) positionieren.
			Word.Selection wdSel        = wdApp.Selection;
			Object objRange             = wdSel.Range;
			Word.Shape shp = doc.Shapes.AddPicture("C:\\WINDOWS\\Zapotek.bmp",
				ref objFalse,ref objTrue,ref objMissing,ref objMissing,ref objMissing,ref objMissing,ref objRange);
			shp.WrapFormat.Type  = Word.WdWrapType.wdWrapSquare;
			shp.LockAspectRatio  = Microsoft.Office.Core.MsoTriState.msoTrue;	// Proport. Größenänderung erlauben
			// Only the height is set here; with the aspect ratio locked, Word scales the width to
			// match.
			shp.Height           = 113.4f;								// Größe (=4 cm)
			// Left and Top are measured from the column's left edge and the anchor paragraph's
			// top, so 0 cm puts the picture at that paragraph's top-left corner.
			shp.RelativeHorizontalPosition = Word.WdRelativeHorizontalPosition.wdRelativeHorizontalPositionColumn;
			shp.RelativeVerticalPosition   = Word.WdRelativeVerticalPosition.wdRelativeVerticalPositionParagraph;
			shp.Left             = wdApp.CentimetersToPoints(0.0f);
			shp.Top              = wdApp.CentimetersToPoints(0.0f);
		}

		private void btnSchliessen_Click(object sender, System.EventArgs e)
		{
			// Close disposes the form; the main form makes a new one for each click.
			this.Close();
		}
	}
}
namespace Kap06_CS
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Reflection;
	using Word = Microsoft.Office.Interop.Word;
	
	/// <summary>
	/// Demos für Listings aus Kapitel 6 Seite 202 bis 43
	/// </summary>
	public partial class Kap06Style : System.Windows.Forms.Form
	{

		private System.Windows.Forms.Button Schliessen;
		private System.Windows.Forms.Button Listing6_22;
		private System.Windows.Forms.Button Listing6_27;
		private System.Windows.Forms.Button Listing6_24;
		private Microsoft.Office.Interop.Word.Application wdApp;
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Only keeps the Word instance. The demos read wdApp.ActiveDocument or add new documents
		/// through it.
		/// </summary>
		public Kap06Style(Microsoft.Office.Interop.Word.Application WdApp)
		{
			InitializeComponent();
			wdApp = WdApp;
		}

		// Die verwendeten Ressourcen bereinigen.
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
		private void InitializeComponent()
		{
			this.Schliessen = new System.Windows.Forms.Button();
			this.Listing6_22 = new System.Windows.Forms.Button();
			this.Listing6_27 = new System.Windows.Forms.Button();
			this.Listing6_24 = new System.Windows.Forms.Button();
			this.SuspendLayout();

			// Schliessen
			// 
			this.Schliessen.Location = new System.Drawing.Point(280, 24);
			this.Schliessen.Name     = "Schliessen";
			this.Schliessen.Size     = new System.Drawing.Size(128, 32);
			this.Schliessen.TabIndex = 2;
			this.Schliessen.Text     = "Schließen";
			this.Schliessen.Click   += new System.EventHandler(Schliessen_Click);

			// Listing6_22
			this.Listing6_22.Location = new System.Drawing.Point(32, 24);
			this.Listing6_22.Name     = "Listing6_22";
			this.Listing6_22.Size     = new System.Drawing.Size(208, 23);
			this.Listing6_22.TabIndex = 3;
			this.Listing6_22.Text     = "Listing 6.22 Formatvorlagen sperren"; 
			this.Listing6_22.Click   += new System.EventHandler(this.Listing6_22_Click);

			// Listing6_27
			this.Listing6_27.Location = new System.Drawing.Point(32, 120);
			this.Listing6_27.Name     = "Listing6_27";
			this.Listing6_27.Size     = new System.Drawing.Size(208, 32);
			this.Listing6_27.TabIndex = 4;
			this.Listing6_27.Text     = "Listing 6.27 Formatvorlagen erstellen";
			this.Listing6_27.Click   += new System.EventHandler(this.Listing6_27_Click);

			// Listing6_24
			this.Listing6_24.Location = new System.Drawing.Point(32, 64);
			this.Listing6_24.Name     = "Listing6_24";
			this.Listing6_24.Size     = new System.Drawing.Size(208, 40);
			this.Listing6_24.TabIndex = 5;
			this.Listing6_24.Text     = "Listing 6.24 Alle nicht Word-internen Formatvorlagen auflisten";
			this.Listing6_24.Click   += new System.EventHandler(this.Listing6_24_Click);

			// Kap06Style
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize        = new System.Drawing.Size(424, 174);
			this.Controls.Add(this.Listing6_24);
			this.Controls.Add(this.Listing6_27);
			this.Controls.Add(this.Listing6_22);
			this.Controls.Add(this.Schliessen);
			this.Name = "Kap06Style";
			this.Text = "Kapitel 6 Style Code Beispiele";
			this.ResumeLayout(false);
		}
		#endregion

		private void Schliessen_Click(object sender, System.EventArgs e)
		{
			this.Close();	// Form nicht mehr anzeigen
		}

		private void Listing6_22_Click(object sender, System.EventArgs e)
		{
			// The helper works on wdApp's open documents, so with none open the click does
			// nothing.
			if (wdApp.Documents.Count > 0) 
			{
				NurTextZulassen_CS();
			}
		}

		private void Listing6_24_Click(object sender, System.EventArgs e)
		{
			if (wdApp.Documents.Count > 0) 
			{
				// AlleNichtWordFVAuflisten_CS reads ActiveDocument, which needs at least one open
				// document; otherwise the click is ignored.
				AlleNichtWordFVAuflisten_CS();
			}
		}

		/// <summary>
		/// Lists the names of all non-built-in styles of the active document into a new document,
		/// one per line.
		/// </summary>
		private void AlleNichtWordFVAuflisten_CS()
		{
			// Listing: 6.23 + 6.24
			// alle NichtWord Formatvorlagen in einem neuen Dokument auflisten
			Object objMissing		= System.Reflection.Missing.Value;
			
			// Quell-Dokument mit den eigenen FV
			Word.Document DokQuelle = wdApp.ActiveDocument;
			
			// neues DokumentFenster aufmachen, passiert immer beim Hinzufügen
			Word.Document NewDoc = wdApp.Documents.Add(ref objMissing,ref objMissing,ref objMissing,ref objMissing);
			// InsertAfter extends rng over the inserted text, so every name is appended after the
			// previous one. If there are no custom styles, the new document stays empty.
			Word.Range rng = NewDoc.Content;
			                          
			// alle den eigenen Vorlagen in einem Word2-Dokument auflisten
			foreach (Word.Style sty in DokQuelle.Styles) 
			{
				// BuiltIn is false only for styles defined by the user or a template, so Word's
				// own styles are skipped.
				if (!sty.BuiltIn) 
			{
					rng.InsertAfter(sty.NameLocal + "\n");
				}
			}
		}

		/// <summary>
		/// The new document gets every existing style locked first. Two paragraph styles are then
		/// added, which are not locked. Protection with style locking enforced leaves the added
		/// styles as the usable ones.
		/// </summary>
		private void Listing6_27_Click(object sender, System.EventArgs e)
		{
			object objMissing = System.Reflection.Missing.Value;
			object objTrueValue = true;
			Word.Style sty1;
			object sty_paragraph = Word.WdStyleType.wdStyleTypeParagraph;
			Word.Document newdoc = wdApp.Documents.Add(ref objMissing,ref objMissing,ref objMissing,ref objMissing);

			// zuerst alle Formatvorlagen im neuen Dokument sperren
			// danach wird mit Style.Add(..)  eine neue Formatvorlage hinzugefügt
			foreach (Word.Style st in newdoc.Styles) 
			{
				// Only styles present at this moment are locked. The styles added afterwards keep
				// Locked false.
				st.Locked = true;
			}

			// 2) neue Formatvorlagen erstellen, Name "Bericht Fliesstext", FVArt ist Absatz
			sty1 = newdoc.Styles.Add("Bericht FliessText", ref sty_paragraph);
			// 3) Eigenschaften des Fliesstext festlegen
			NeueAbsatzFormatvorlage_CS(sty1,"", 12.0f, 0, 0, Word.WdParagraphAlignment.wdAlignParagraphLeft,
				1.5f, 1.5f, 12.0f, 0, "", sty1.NameLocal,false);

			// mit der neuen normalen Formatvorlage eine abgeleitete Formatvorlage "Bericht Überschrift 1" erstellen
			sty1 = null;	// wichtig, damit die richtigen Eigenschaften beim Setzen angesprochen sind
			sty1 = newdoc.Styles.Add("Bericht Überschrift 1", ref sty_paragraph);
			// The first call passed the new style's own NameLocal in this argument position, while
			// this call passes the first style's name as a literal. That literal must match the
			// name used when adding it.
			NeueAbsatzFormatvorlage_CS(sty1,"Verdana", 16.0f, -1, 0, Word.WdParagraphAlignment.wdAlignParagraphCenter,
				6.0f, 12.0f, 16.0f, -1, "",	"Bericht FliessText",false);

			// Dokument schützen, neue Formate + Layout sind gesperrt, kein Kennwortschutz,schreiben
			// der Eintrag PassformsFein = true ist hier unerheblich
			newdoc.Protect(Word.WdProtectionType.wdNoProtection, ref objTrueValue, ref objMissing ,
				ref objMissing, ref objTrueValue);

			// Runs only after the styles and protection are in place.
			BerichtSchreiben_CS(newdoc);	// nur letzten Teil vom Listing übernommen

			// Opens the Styles and Formatting task pane, so the styles left usable can be seen
			// beside the document.
			wdApp.TaskPanes[Word.WdTaskPanes.wdTaskPaneFormatting       ].Visible = true
				;
		}
	}
}
namespace Kap06_CS
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Reflection;
	using Word = Microsoft.Office.Interop.Word;
	
	/// <summary>
	/// Listings der Kapitel 6 für WordApplication laufend zu erstellen
	/// </summary>
	public class Kap06List : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button Schliessen;
		private System.Windows.Forms.Button Listing6_31;
		private Microsoft.Office.Interop.Word.Application wdApp;
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Only stores the Word instance for the list demo.
		/// </summary>
		public Kap06List(Microsoft.Office.Interop.Word.Application WdApp)
		{
			InitializeComponent();
			wdApp = WdApp;
		}
		// Die verwendeten Ressourcen bereinigen.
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
		private void InitializeComponent()
		{
			this.Schliessen = new System.Windows.Forms.Button();
			this.Listing6_31 = new System.Windows.Forms.Button();
			this.SuspendLayout();
			//
			// Schliessen
			//
			this.Schliessen.Location = new System.Drawing.Point(272, 16);
			this.Schliessen.Name = "Schliessen";
			this.Schliessen.Size = new System.Drawing.Size(128, 32);
			this.Schliessen.TabIndex = 3;
			this.Schliessen.Text = "Schließen";
			this.Schliessen.Click += new System.EventHandler(Schliessen_Click);
			//
			// Listing6_31
			//
			this.Listing6_31.Location = new System.Drawing.Point(40, 16);
			this.Listing6_31.Name = "Listing6_31";
			this.Listing6_31.Size = new System.Drawing.Size(192, 32);
			this.Listing6_31.TabIndex = 4;
			this.Listing6_31.Text = "Listing 6.31 Eine Listvorlage definieren";
			this.Listing6_31.Click += new System.EventHandler(this.Listing6_31_Click);
			// 
			// Kap06List
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(424, 94);
			this.Controls.Add(this.Listing6_31);
			this.Controls.Add(this.Schliessen);
			this.Name = "Kap06List";
			this.Text = "Kapitel 6 List Code Beispiele";
			this.ResumeLayout(false);

		}
		#endregion

		private void Listing6_31_Click(object sender, System.EventArgs e)
		{
			// The demo reads ActiveDocument, so it runs only when a document is open.
			if (wdApp.Documents.Count > 0)
			{
				AufzählungslisteErstellen_CS();
			}
		}

		private void AufzählungslisteErstellen_CS()
		{
			Word.Document DokQuelle	     = wdApp.ActiveDocument;				// Quelle Vorlagen
			string strListTemplateName      = "Pfeil-Aufzählung";					// neue/bestehende Vorlage

			// Returns the document's list template with this exact name, creating it if none
			// exists.
			Word.ListTemplate ltNr          = ListTemplateIndex(strListTemplateName,DokQuelle);	
			// ListTemplateIndex creates new templates as outline-numbered; this turns that off so
			// the template is a single-level bullet list.
			ltNr.OutlineNumbered     = false;
			Word.ListLevel listLevel        = ltNr.ListLevels[1];					// Vorlage Levels 1 adress.
			// Only level 1 is configured: no numbering, format character "Ü" in the Wingdings
			// font, number position 0, and tab and text position 0.7 cm (about 19.8 points). It
			// starts at 1, is bold (-1 is Word's True), and is linked to style "Meine Aufzählung".
			ListLevelFormatierungFestlegen(listLevel ,Word.WdListLevelAlignment.wdListLevelAlignLeft ,
			Word.WdListNumberStyle.wdListNumberStyleNone ,	"Ü"                     ,
			0.0f                                    , 
			wdApp.CentimetersToPoints(0.7f)    ,
			wdApp.CentimetersToPoints(0.7f)    ,
			Word.WdTrailingCharacter.wdTrailingTab      , 
			0                            ,
            1                            ,
		    "Wingdings"                  , 
			-1                           ,
			"Meine Aufzählung"         
			);
		}

		private Word.ListTemplate ListTemplateIndex(string ListTemplateName, Word.Document Source)
		{
			// hole die Listvorlage des aktuellen Dokuments oder
			// falls nicht vorhanden Erstelle eine neue
			Word.ListTemplate lt = null;
			
			
			// The comparison with == is an exact, case-sensitive match, and the first matching
			// template wins.
			foreach (Word.ListTemplate ltstelle in Source.ListTemplates)
			{
				if (ltstelle.Name == ListTemplateName)
				{
					lt = ltstelle;
					break;   // die Schleife bricht nach der Anweisung ab
				}
			}
			// erzeuge eine neue Listvorlage
			if (lt == null)
			{
				Object wahr       = true;
				Object listName   = ListTemplateName;
				// The first argument of ListTemplates.Add is OutlineNumbered and the second the
				// template's Name, so a later lookup by the same name finds this template.
				lt = Source.ListTemplates.Add(ref wahr,ref listName);
			}
			return lt;
		}

		private void ListLevelFormatierungFestlegen(Word.ListLevel LL                         ,
													Word.WdListLevelAlignment LL_Ausrichtung  ,
													Word.WdListNumberStyle LL_NummerArt       ,
													string LL_NummerFormat                    ,
													float LL_NummerPos                        ,
													float LL_TabPos                           ,
													float LL_TextPos                          ,
													Word.WdTrailingCharacter LL_FolgeZeichen  ,
													int LL_Restart                            ,
													int LL_BeginnenBei                        ,
													string LL_Schrift                         ,
                                                    int  LL_IstFett                           ,
													string LL_Formatvorlage                   )
		{
			// Properties are set in the order shown. If one throws, the ones after it are skipped
			// and earlier ones stay applied. The error is only shown in a message box, not
			// rethrown.
			try
			{
			    LL.Alignment			  = LL_Ausrichtung;						// Nummerausrichtung
			    LL.Font.Name			  = LL_Schrift;							// NummerSchrift
				LL.Font.Bold              = LL_IstFett;							// NummerSchriftFett
			    LL.NumberStyle			  = LL_NummerArt;						// Nummerart
			    LL.NumberFormat			  = LL_NummerFormat;					// NummerFormat
			    LL.NumberPosition		  = LL_NummerPos;						// NummerPosition
			    LL.ResetOnHigher          = LL_Restart;							// NummerNeuStart
			    LL.StartAt				  = LL_BeginnenBei;						// NummerBeginnet_bei
			    LL.TabPosition			  = LL_TabPos;							// Tab
			    LL.TextPosition			  = LL_TextPos;							// TextPosition
			    LL.TrailingCharacter	  = LL_FolgeZeichen;					// NummerNachgestelltes
			    // LinkedStyle is set last, so a failure here leaves all other level settings
			    // already applied.
			    LL.LinkedStyle			  = LL_Formatvorlage;					// Formatvorlage
			}
			catch (Exception e1)
			{
				MessageBox.Show(e1.Message);
			}
		}

		private void Schliessen_Click(object sender, System.EventArgs e)
		{
			this.Close();	// Form nicht mehr anzeigen
		}

	}
}
namespace Kap06_CS
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Reflection;
	using Word = Microsoft.Office.Interop.Word;
	
	/// <summary>
	/// Listings der Kapitel 6 Seite 202 bis 43
	/// </summary>
	public class Kap06Section : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnSchliessen;
		private System.Windows.Forms.Button Listing6_3;
		private System.Windows.Forms.Button Listing6_5;
		private System.Windows.Forms.Button Listing6_12;
		private Microsoft.Office.Interop.Word.Application wdApp;
		/// <summary>
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private Object objMissing = System.Reflection.Missing.Value;
		private Object objFalse   = false;
		private Object objTrue    = true;
		/// <summary>
		/// Only stores the Word instance used by the section and page-setup demos.
		/// </summary>
		public Kap06Section(Microsoft.Office.Interop.Word.Application WdApp)
		{
			InitializeComponent();
			wdApp = WdApp;
		}
		// Die verwendeten Ressourcen bereinigen.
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

		private void InitializeComponent()
		{
			this.Listing6_3 = new System.Windows.Forms.Button();
			this.btnSchliessen = new System.Windows.Forms.Button();
			this.Listing6_5 = new System.Windows.Forms.Button();
			this.Listing6_12 = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// Listing6_3
			// 
			this.Listing6_3.Location = new System.Drawing.Point(24, 16);
			this.Listing6_3.Name = "Listing6_3";
			this.Listing6_3.Size = new System.Drawing.Size(240, 23);
			this.Listing6_3.TabIndex = 0;
			this.Listing6_3.Text = "Listing 6.3: Kopfzeilen mit NextStoryRange";
			this.Listing6_3.Click += new System.EventHandler(this.Listing6_3_Click);
			// 
			// btnSchliessen
			// 
			this.btnSchliessen.Location = new System.Drawing.Point(352, 16);
			this.btnSchliessen.Name = "btnSchliessen";
			this.btnSchliessen.Size = new System.Drawing.Size(75, 23);
			this.btnSchliessen.TabIndex = 1;
			this.btnSchliessen.Text = "Schließen";
			this.btnSchliessen.Click += new System.EventHandler(this.btnSchliessen_Click);
			// 
			// Listing6_5
			// 
			this.Listing6_5.Location = new System.Drawing.Point(24, 64);
			this.Listing6_5.Name = "Listing6_5";
			this.Listing6_5.Size = new System.Drawing.Size(240, 23);
			this.Listing6_5.TabIndex = 2;
			this.Listing6_5.Text = "Listing 6.5: Satzspiegel für ein Kärtchen";
			this.Listing6_5.Click += new System.EventHandler(this.Listing6_5_Click);
			// 
			// Listing6_12
			// 
			this.Listing6_12.Location = new System.Drawing.Point(24, 112);
			this.Listing6_12.Name = "Listing6_12";
			this.Listing6_12.Size = new System.Drawing.Size(240, 23);
			this.Listing6_12.TabIndex = 3;
			this.Listing6_12.Text = "Listing 6.12: Seitenzahl neu starten";
			this.Listing6_12.Click += new System.EventHandler(this.Listing6_12_Click);
			// 
			// Kap06Section
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(448, 150);
			this.Controls.Add(this.Listing6_12);
			this.Controls.Add(this.Listing6_5);
			this.Controls.Add(this.btnSchliessen);
			this.Controls.Add(this.Listing6_3);
			this.Name = "Kap06Section";
			this.Text = "Seiten einrichten Beispiele";
			this.ResumeLayout(false);

		}
		#endregion

		private void Listing6_3_Click(object sender, System.EventArgs e)
		{
			Word.Document doc = wdApp.Documents.Add(ref objMissing,ref objMissing,ref objMissing,ref objMissing);
			Demo_NextStoryRanges_CS(doc);
		}

		private void Demo_NextStoryRanges_CS(Word.Document doc)
		{
			// Listing 6.3
			object wdSectionBreakNextPage = Word.WdBreakType.wdSectionBreakNextPage;
			// create a document with section breaks and headers
			doc.Content.InsertBreak(ref wdSectionBreakNextPage);
			// Two section breaks in an empty document give three sections, which is why
			// Sections[3] is valid below.
			doc.Content.InsertBreak(ref wdSectionBreakNextPage);
			Word.HeaderFooter headerFooter = doc.Sections[1].Headers[Word.WdHeaderFooterIndex.wdHeaderFooterPrimary];
			headerFooter.Range.Text = "Kopfzeile A";
			// Section 2 is not touched, so it keeps showing section 1's header text. Section 3 is
			// unlinked from its predecessor before getting its own text.
			headerFooter = doc.Sections[3].Headers[Word.WdHeaderFooterIndex.wdHeaderFooterPrimary];
			headerFooter.LinkToPrevious = false;
			headerFooter.Range.Text = "Kopfzeile B";
			// iterate through Header ranges
			Word.Range hdrRange = doc.Sections[1].Headers[Word.WdHeaderFooterIndex.wdHeaderFooterPrimary].Range;
			System.Windows.Forms.MessageBox.Show(hdrRange.Text);
			// NextStoryRange walks the chain of primary header stories and returns null after the
			// last, giving one message box per story.
			while (hdrRange.NextStoryRange != null)
			{
				hdrRange = hdrRange.NextStoryRange;
				System.Windows.Forms.MessageBox.Show(hdrRange.Text);
			}
		}

		private void Listing6_5_Click(object sender, System.EventArgs e)
		{
			Word.Document doc;

			// With zero or one document open, a fresh document is created; otherwise the active
			// one is reshaped.
			if (wdApp.Documents.Count > 1)
			{
				doc = wdApp.ActiveDocument;
			}
			else
			{
				doc = wdApp.Documents.Add(ref objMissing,ref objMissing,ref objMissing,ref objMissing);
			}
			Demo_KärtchenErstellen_CS(doc);
		}

		/// <summary>
		/// Sets up section 1 as A4 portrait with margins that leave a centred 15 cm × 15 cm text
		/// area.
		/// </summary>
		private void Demo_KärtchenErstellen_CS(Word.Document doc)
		{

			// Listing 6.5
			float topAndBottom,sidesAndMiddle;
			Word.PageSetup pageSetupPage = doc.Sections[1].PageSetup;
			pageSetupPage.PaperSize     = Word.WdPaperSize.wdPaperA4;
			pageSetupPage.Orientation   = Word.WdOrientation.wdOrientPortrait;
			// For A4 (29.7 × 21 cm): top and bottom = (29.7 − 15) / 2 = 7.35 cm, sides = (21 − 15)
			// / 2 = 3 cm.
			topAndBottom                = (wdApp.PointsToCentimeters(pageSetupPage.PageHeight) -15.0f)/2.0f;
			sidesAndMiddle              = (wdApp.PointsToCentimeters(pageSetupPage.PageWidth ) -15.0f)/2.0f;
			pageSetupPage.TopMargin     = wdApp.CentimetersToPoints(topAndBottom);
			pageSetupPage.BottomMargin  = wdApp.CentimetersToPoints(topAndBottom);
			pageSetupPage.LeftMargin    = wdApp.CentimetersToPoints(sidesAndMiddle);
			pageSetupPage.RightMargin   = wdApp.CentimetersToPoints(sidesAndMiddle);
			// The gutter is zeroed so the left margin alone fixes the horizontal position of the
			// text area.
			pageSetupPage.Gutter        = wdApp.CentimetersToPoints(0.0f);
			// Text boundaries make the computed 15 × 15 cm area visible, and Activate brings this
			// document to the front.
			doc.ActiveWindow.View.ShowTextBoundaries = true;
			doc.Activate();
		}

		private void Listing6_12_Click(object sender, System.EventArgs e)
		{
			Demo_Seitenzahl_NeuStarten_CS();
		}

		/// <summary>
		/// Creates a document with a PAGE field in the first section's header. A second section
		/// then restarts page numbering at 100, so the pages read 1 and then 100.
		/// </summary>
		private void Demo_Seitenzahl_NeuStarten_CS()
		{
			// Listing 6.12
			object wdSectionBreakNextPage = Word.WdBreakType.wdSectionBreakNextPage;
			// This local shadows the field of the same name and holds the same Missing.Value.
			object objMissing             = System.Reflection.Missing.Value;
			Word.Document doc             = wdApp.Documents.Add(ref objMissing,ref objMissing,ref objMissing,ref objMissing);

			doc.ActiveWindow.View.DisplayPageBoundaries = true;
			Word.WdHeaderFooterIndex wdHFI = Word.WdHeaderFooterIndex.wdHeaderFooterPrimary;

			Word.Range            rng  = doc.Sections[1].Headers[wdHFI].Range;

			object wdFieldPage = Word.WdFieldType.wdFieldPage;
			object preserveFormatting = false;

			// Add a PAGE field at the beginning of the header in the first section
			rng.Fields.Add(rng,ref wdFieldPage,ref objMissing,ref preserveFormatting);

			// The break is inserted after the header field exists, so section 2 comes into being
			// with the header already in place.
			doc.Content.InsertBreak(ref wdSectionBreakNextPage);
			Word.HeaderFooter headerFooter = doc.Sections[2].Headers[wdHFI];
			// RestartNumberingAtSection must be true for StartingNumber to apply; without it,
			// section 2 would continue from section 1's count.
			headerFooter.PageNumbers.RestartNumberingAtSection = true;
			headerFooter.PageNumbers.StartingNumber = 100;
		}

		private void btnSchliessen_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}
	}
}
