/*
 * Runs a small Windows Forms window whose buttons drive Excel, Word and Microsoft Graph through
 * COM interop, plus a button that exits. One button builds and saves an Excel workbook and embeds
 * that file in the active Word document. Another opens a Word file, copies its first table into a
 * Graph chart's datasheet and styles the chart. The third fills the active document with
 * text-effect shapes. The Word paths get their application from GetWordApp, and the fields missing
 * and oTrue are shared boxed arguments because the interop methods take optional parameters as ref
 * object.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Drawing.Imaging;
using Office=Microsoft.Office.Core;
using Excel=Microsoft.Office.Interop.Excel;
using Word=Microsoft.Office.Interop.Word;
using Graph=Microsoft.Office.Interop.Graph;
namespace Kap12
{
	public class Form12 : System.Windows.Forms.Form
	{
        private System.Windows.Forms.Button Schliessen;
        private System.Windows.Forms.Button Listing12_4;
        private System.Windows.Forms.Button Listing12_9;
        private System.Windows.Forms.Button Listing12_11;

        /// <summary>
        /// Passed by ref wherever an interop call should leave an optional argument at its default;
        /// ref parameters need a variable, not a literal.
        /// </summary>
        private object missing = Type.Missing;
        /// <summary>
        /// Boxed once so it can be passed by ref as the Visible argument of Documents.Add.
        /// </summary>
        private object oTrue = true;
        private System.ComponentModel.Container components = null;

		public Form12()
		{
			InitializeComponent();
		}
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
		private void InitializeComponent()
		{
            this.Schliessen = new System.Windows.Forms.Button();
            this.Listing12_4 = new System.Windows.Forms.Button();
            this.Listing12_9 = new System.Windows.Forms.Button();
            this.Listing12_11 = new System.Windows.Forms.Button();
            this.SuspendLayout();
            //
            // Schliessen
            //
            this.Schliessen.Location = new System.Drawing.Point(272, 24);
            this.Schliessen.Name = "Schliessen";
            this.Schliessen.Size = new System.Drawing.Size(128, 32);
            this.Schliessen.TabIndex = 1;
            this.Schliessen.Text = "Schließen";
            this.Schliessen.Click += new System.EventHandler(this.Schliessen_Click);
            //
            // Listing12_4
            //
            this.Listing12_4.Location = new System.Drawing.Point(16, 24);
            this.Listing12_4.Name = "Listing12_4";
            this.Listing12_4.Size = new System.Drawing.Size(216, 32);
            this.Listing12_4.TabIndex = 2;
            this.Listing12_4.Text = "Listing 12.4 Excel-Tabellenobjekt erstellen";
            this.Listing12_4.Click += new System.EventHandler(this.Listing12_4_Click);
            //
            // Listing12_9
            //
            this.Listing12_9.Location = new System.Drawing.Point(16, 72);
            this.Listing12_9.Name = "Listing12_9";
            this.Listing12_9.Size = new System.Drawing.Size(216, 32);
            this.Listing12_9.TabIndex = 3;
            this.Listing12_9.Text = "Listing 12.9 MSGraph-Diagramm erstellen";
            this.Listing12_9.Click += new System.EventHandler(this.Listing12_9_Click);
            //
            // Listing12_11
            //
            this.Listing12_11.Location = new System.Drawing.Point(16, 120);
            this.Listing12_11.Name = "Listing12_11";
            this.Listing12_11.Size = new System.Drawing.Size(216, 32);
            this.Listing12_11.TabIndex = 4;
            this.Listing12_11.Text = "Listing 12.11 WordArt";
            this.Listing12_11.Click += new System.EventHandler(this.Listing12_11_Click);
            //
            // Form12
            //
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(408, 166);
            this.Controls.Add(this.Listing12_11);
            this.Controls.Add(this.Listing12_9);
            this.Controls.Add(this.Listing12_4);
            this.Controls.Add(this.Schliessen);
            this.Name = "Form12";
            this.Text = "Kapitel 12 Code Beispiele";
            this.ResumeLayout(false);

        }
        /// <summary>
        /// Office COM objects and Windows Forms both need the UI thread to be in a single-threaded
        /// apartment.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.Run(new Form12());
        }
        /// <summary>
        /// Returns a Word instance that has at least one document, so callers can use
        /// ActiveDocument straight away.
        /// </summary>
        private Word.Application GetWordApp()
        {
            Word.Application app = null;
            // A running WinWord process means an instance is registered, so GetActiveObject
            // attaches to it instead of starting a second Word.
            Process[] processes = Process.GetProcessesByName("WinWord");
            if (processes.Length > 0)
            {
                app = (Word.Application)Marshal.GetActiveObject("Word.Application");
            }
            else
            {
                app = new Word.ApplicationClass();
            }
            // A freshly started Word has no documents, and ActiveDocument would then throw; adding
            // one visible blank document covers that case.
            if (app.Documents.Count < 1)
            {
                app.Documents.Add(ref missing, ref missing, ref missing, ref oTrue);
            }
            return app;
        }
        private void Listing12_4_Click(object sender, System.EventArgs e)
        {
            ExcelTabellenObjektErstellen_CS();
        }
        /// <summary>
        /// Builds a one-sheet workbook with headers and column formats, saves it to sPfad while
        /// closing Excel, then embeds the saved file in the active Word document and opens it
        /// there. The Excel part has to finish first, because the embed step reads the file that
        /// Close has just written.
        /// </summary>
        private void ExcelTabellenObjektErstellen_CS()
        {
            // Outside the try, so that the catch can end an Excel that is still running.
            Excel.Application oExcel = null;
            try
            {
                object oMissing = System.Reflection.Missing.Value;

                string sPfad = @"C:\Test\Kap12\Bsp12_01_Test.xlsx";

                // Um sicherzustellen, dass ein Prozess von Excel in der
                // Prozessverwaltung entfernt wird, benutzen wir
                // die Excel-Klasse (Excel, Workbook, Worksheet)

                Excel.Workbook oBook;
                Excel.Worksheet oSheet;
                // Always a new Excel instance, not an attached one, so Quit below ends only what
                // this method started.
                oExcel = new Excel.ApplicationClass();

                // Warnmeldungen von Excel unterdrücken
                oExcel.DisplayAlerts = false;

                //------------------------------------------------
                //        Arbeitsmappe bzw.Tabellenblätter
                //------------------------------------------------
                // Neue Arbeitsmappe hinzufügen (wird beim Start standardmäßig erstellt)
                oBook = oExcel.Workbooks.Add(Type.Missing);

                // Tabellenblatt (Worksheet) in iner Arbeitsmappe referenzieren
                oSheet = (Excel.Worksheet)oBook.Sheets[1];

                // Tabellenblatt (Worksheet) umbenennen
                oSheet.Name = "Testdaten";

                //------------------------------------------------
                //                Spaltenformat
                //------------------------------------------------
                //Setzen des horizontalen Ausrichtungs-Attributs
                oSheet.get_Range("C1", Type.Missing).EntireColumn.
                    HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter;
                oSheet.get_Range("D1", Type.Missing).EntireColumn.
                    HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
                oSheet.get_Range("E1", Type.Missing).EntireColumn.
                    HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;

                // Setzen des Zahlenformat-Attributs
                oSheet.get_Range("D1").EntireColumn.NumberFormat = "#,##0.00";
                // Column D gets two decimals with thousands grouping, column E the same with a
                // euro sign; with English separators, 1234.5 shows as 1,234.50 and 1,234.50 €.
                oSheet.get_Range("E1").EntireColumn.NumberFormat = "#,##0.00 €";

                //-----------------------------------------------
                //       Zelle A2 aktiv setzen mit Inhalt
                //-----------------------------------------------
                // Spaltenüberschriften eintragen
                oSheet.get_Range("A1", Type.Missing).Value2 = "Artikel-Nr";
                oSheet.get_Range("B1", Type.Missing).Value2 = "Beschreibung";
                oSheet.get_Range("C1", Type.Missing).Value2 = "Anz";
                oSheet.get_Range("D1", Type.Missing).Value2 = "Preis";
                oSheet.get_Range("E1", Type.Missing).Value2 = "Total";

                // Überschriften sollen Fett erscheinen
                oSheet.UsedRange.Font.Bold = true;

                // Beispieldaten schreiben
                oSheet.get_Range("A2", Type.Missing).Value2 = "Start";

                // Zelle 'A2' aktivieren
                oSheet.get_Range("A2", Type.Missing).Select();

                //------------------------------------------------
                //            Tabellenblätter löschen
                //------------------------------------------------
                // löscht alle vorhanden Tabellenblätter ausser dem ersten
                int i = oBook.Sheets.Count;

                // Counts down from the last sheet to index 2, because deleting by index shifts the
                // later sheets forward and counting up would skip some. With three sheets, i goes
                // 3, then 2, and sheet 1 remains; with one sheet the loop does not run.
                for (; i > 1; i--)
                {
                    Excel.Worksheet item =
                        (Excel.Worksheet)oBook.Worksheets[i];
                    // With DisplayAlerts left on, Delete would stop and ask for confirmation.
                    item.Delete();
                    item = null;
                }

                 //-------------------------------------------
                 // Arbeitsmappe schliessen und Excel beenden
                 //-------------------------------------------
                 oBook.Close(true, sPfad, Type.Missing);
                 // Close(true, sPfad) has just saved the workbook under sPfad; after Quit the COM
                 // reference is released so the Excel process can end.
                 oExcel.Quit();

                 // Objekt freigeben siehe Referenz
                 oSheet = null;
                 oBook = null;
                 if (Marshal.IsComObject(oExcel)) Marshal.ReleaseComObject(oExcel);
                 // Nulling oExcel also keeps the catch block from calling Quit on an Excel that
                 // has already quit.
                 oExcel = null;

                 //-------------------------------------------
                 // Das OLE-Objekt, welches die XLSX-Datei
                 // enthält, in Word einfügen
                 //-------------------------------------------
                 Word.Application oWord = GetWordApp();
                 Word.Range WordRange =
                     oWord.ActiveDocument.Content;
                 // Appends a line break to the end of the document, then collapses the range to
                 // its end, so the object goes after the existing content instead of replacing it.
                 WordRange.InsertAfter("\n");
                 object oCollapseEnd = Word.
                     WdCollapseDirection.wdCollapseEnd;
                 WordRange.Collapse(ref oCollapseEnd);
                 object cFileName = sPfad;
                 object cLinkToFile = false;
                 // ClassType stays missing because Word takes the type from the file, and
                 // LinkToFile false embeds a copy of the file instead of a link.
                 object cRange = WordRange;
                 Word.InlineShape oOleObject =
                     WordRange.InlineShapes.AddOLEObject(
                     ref oMissing, ref cFileName, ref cLinkToFile,
                     ref oMissing, ref oMissing, ref oMissing, ref oMissing, ref cRange);
                 object cVerb = Word.WdOLEVerb.wdOLEVerbPrimary;
                 WordRange = null;
                 // The primary verb opens the embedded workbook for editing inside Word.
                 oOleObject.OLEFormat.DoVerb(ref cVerb);

                 oWord.Visible = true;
                 oWord.Activate();
                 // Releases only this method's reference; Word itself stays open and visible for
                 // the user.
                 if (Marshal.IsComObject(oWord)) Marshal.ReleaseComObject(oWord);
                 oWord = null;
             }
             catch (Exception ex)
             {
                 MessageBox.Show("Fehlermeldung: " +
                     ex.Message + " in " + ex.Source);
                 // Excel, das vor dem Fehler nicht mehr beendet wurde, nicht versteckt weiterlaufen lassen
                 if (oExcel != null) oExcel.Quit();
             }
        }
        private void Listing12_9_Click(object sender, System.EventArgs e)
        {
            DiagrammEinfuegen_CS();
        }
        /// <summary>
        /// Opens the Word file at docFile, adds an MSGraph chart below its first table, copies the
        /// table into the chart's datasheet and formats the chart. The document must hold at least
        /// one table. If Word had no document, GetWordApp adds a blank one first and the file opens
        /// as a further document.
        /// </summary>
        private void DiagrammEinfuegen_CS()
        {
            try
            {
                Word.Application wrdApp = GetWordApp();

                if (wrdApp != null)
                {
                    wrdApp.Visible = true;
                    object docFile = @"C:\Test\Kap12\Bsp12_03.docm";
                    Word.Document doc = wrdApp.Documents.Open(
                            ref docFile, ref missing, ref missing,
                        ref missing, ref missing, ref missing, ref missing,
                        ref missing, ref missing, ref missing,
                        ref missing, ref missing, ref missing,
                        ref missing, ref missing, ref missing);

                    // Takes the range of the whole first table; the first collapse puts the
                    // insertion point just after the table, the line break gives the chart its own
                    // paragraph, and the second collapse moves past that break.
                    Word.Table tab = doc.Tables[1];
                    Word.Range range = tab.Range;
                    object collapseDirection =
                        Word.WdCollapseDirection.wdCollapseEnd;
                    range.Collapse(ref collapseDirection);
                    range.InsertAfter("\n");
                    range.Collapse(ref collapseDirection);

                    //Diagramm in Word einfügen
                    object classType = "MSGraph.Chart.8";
                    // No file name: the object is created new from the class type, and linkToFile
                    // false keeps it embedded.
                    object filename = System.Reflection.Missing.Value;
                    object linkToFile = false;
                    object chartRange = range;

                    Word.OLEFormat olf =
                        doc.InlineShapes.AddOLEObject(
                        ref classType, ref filename, ref linkToFile,
                        ref missing, ref missing, ref missing, ref missing,
                        ref chartRange).OLEFormat;

                    // A missing verb runs the object's default verb, which activates the chart so
                    // its Object can be read as a Graph.Chart below.
                    object verb = missing;

                    olf.DoVerb(ref verb);

                    Graph.Chart objChart = (Graph.Chart)olf.Object;
                    Graph.Application objGraphApp = objChart.Application;
                    Graph.DataSheet objDataSheet = objGraphApp.DataSheet;
                    // Clears the sample data a new chart starts with, so only the table's values
                    // remain.
                    objDataSheet.Cells.Clear();

                    int nPos = 0;

                    // Row 1 of the table becomes datasheet row 1; nPos counts the cells, so a
                    // four-cell header row fills cells [1,1] to [1,4].
                    foreach (Word.Cell zelle in tab.Rows[1].Cells)
                    {
                        nPos += 1;
                        Graph.Range Bereich =
                            (Graph.Range)objDataSheet.Cells[1, nPos];
                        Bereich.set_Value(missing, TrimZelle(zelle.Range.Text));
                    }

                    // Rows 2 onwards map one to one by row and column index, and each text passes
                    // through TrimZelle to drop Word's end-of-cell mark.
                    for (int nZeile = 2; nZeile <= tab.Rows.Count; nZeile++)
                    {
                        for(int nSpalte = 1;nSpalte <= tab.Columns.Count;nSpalte++)
                        {
                            Graph.Range Bereich = (Graph.Range)
                                objDataSheet.Cells[nZeile, nSpalte];
                            Bereich.set_Value(missing,
                                TrimZelle(tab.Rows[nZeile].
                                Cells[nSpalte].Range.Text));
                        }
                    }

                    DiagrammFormatieren(objChart, objDataSheet);

                    // Quit ends the Graph session opened by DoVerb; the chart stays embedded in
                    // the document.
                    objGraphApp.Quit();
                    objDataSheet = null;
                    objGraphApp = null;
                    objChart = null;

                    if (Marshal.IsComObject(wrdApp)) Marshal.ReleaseComObject(wrdApp);
                    wrdApp = null;
                }
                else
                {
                    MessageBox.Show(
                        "Die " +
                        "Word-Anwendung konnte nicht gestartet werden.");
                }
            }
            catch(Exception ex)
            {
                MessageBox.Show("Fehlermeldung: " + ex.Message +
                    " in " + ex.Source);
            }
        }
        /// <summary>
        /// Plots by rows so each datasheet row forms a series, draws lines at a width of 450
        /// points, and styles series 1 to 3 by index, so the chart needs at least three series for
        /// these calls.
        /// </summary>
        private void DiagrammFormatieren(
            Graph.Chart grphDiagramm,Graph.DataSheet grphDatenblatt)
        {
            grphDiagramm.Application.PlotBy =
                Graph.XlRowCol.xlRows;
            grphDiagramm.ChartType = Graph.XlChartType.xlLine;
            grphDiagramm.Width = 450;

            Microsoft.Office.Interop.Graph.Series objSerie;

            objSerie =
                (Microsoft.Office.Interop.Graph.Series)
                grphDiagramm.SeriesCollection(1);
            DatenserieFormatieren(objSerie,
                Graph.XlMarkerStyle.xlMarkerStyleCircle,
                5, Color.MediumPurple);

            objSerie =
                (Microsoft.Office.Interop.Graph.Series)
                grphDiagramm.SeriesCollection(2);
            DatenserieFormatieren(objSerie,
                Graph.XlMarkerStyle.xlMarkerStyleDiamond,
                5, Color.Aqua);

            objSerie =
                (Microsoft.Office.Interop.Graph.Series)
                grphDiagramm.SeriesCollection(3);
            DatenserieFormatieren(objSerie, 
                Graph.XlMarkerStyle.xlMarkerStyleSquare,
                5, Color.Green);
        }//DiagrammFormatieren
        /// <summary>
        /// Applies one colour to the series line and to both marker colours, so markers and line
        /// match.
        /// </summary>
        private void DatenserieFormatieren(
            Graph.Series DatenSerie, Graph.XlMarkerStyle xlDatenPunktStil,
            int xlDatenPunktGrösse, Color colorDatenPunktFarbe)
        {
            DatenSerie.MarkerStyle = xlDatenPunktStil;
            DatenSerie.MarkerSize = xlDatenPunktGrösse;
            // Office takes a colour as an OLE colour: red in the low byte, then green, then blue.
            DatenSerie.Border.Color = ColorTranslator.ToOle(colorDatenPunktFarbe);
            DatenSerie.MarkerBackgroundColor = ColorTranslator.ToOle(colorDatenPunktFarbe);
            DatenSerie.MarkerForegroundColor = ColorTranslator.ToOle(colorDatenPunktFarbe);
        }//DatenserieFormatieren()
        /// <summary>
        /// A Word cell's Range.Text ends with a carriage return and a bell character, the
        /// end-of-cell mark, and cutting the last two characters leaves the cell text. A cell
        /// reading "12" comes in as four characters and returns "12"; a string shorter than two
        /// characters makes Substring throw.
        /// </summary>
        private string TrimZelle(string s)
        {
            return s.Substring(0, s.Length - 2);
        }//TrimZelle()
        private void Listing12_11_Click(object sender, System.EventArgs e)
        {
            AlleWordArtTextEffectsAuflisten_CS();
        }
        /// <summary>
        /// Fills the active document with WordArt: first 30 shapes, one per preset text effect,
        /// each anchored to its own paragraph; then it pads the document to 40 paragraphs and
        /// anchors 40 more shapes that share one effect but each take a different preset shape.
        /// Each anchor paragraph must exist before its AddTextEffect call, which is why the loops
        /// add line breaks as they go.
        /// </summary>
        private void AlleWordArtTextEffectsAuflisten_CS()
        {
            Office.MsoTriState oFalse = Office.MsoTriState.msoFalse;

            Word.Application oWord = GetWordApp();

            Word.Document oWordDoc = oWord.ActiveDocument;
            Word.Range oWordCursor = oWordDoc.Content;
            // Applies to the whole content, so every paragraph is at least 50 points high.
            oWordCursor.ParagraphFormat.LineSpacingRule =
                Word.WdLineSpacing.wdLineSpaceAtLeast;
            oWordCursor.ParagraphFormat.LineSpacing = 50;

            // Paragraph i + 1 must exist on each pass: the line break inserted after it at the end
            // of the pass creates the next paragraph, so a document starting with one paragraph
            // grows by one each time.
            for (int i = 0; i <= 29; i++)
            {
                oWordCursor = oWordDoc.Paragraphs[i + 1].Range;

                object oAnchor = oWordCursor;

                // The counter itself is cast to the enum, so the passes use the enum values 0 to
                // 29 in turn, and the caption "Effect" + i tells the shapes apart.
                Office.MsoPresetTextEffect oPresetTextEffect =
                    (Office.MsoPresetTextEffect)i;

                oWordDoc.Shapes.AddTextEffect(oPresetTextEffect,
                    "Effect" + i.ToString(),
                    "Arial", 20, oFalse, oFalse, 0.0F, 0.0F,
                    ref oAnchor);
                oWordCursor.InsertAfter("\n");
            }

            // Pads to 40 paragraphs for the second loop: with 31 paragraphs, 9 line breaks are
            // added. Math.Max keeps the count at zero when there are already 40 or more, since new
            // string rejects a negative count.
            int nFehlende = Math.Max(0, 40 - oWordDoc.Paragraphs.Count);
            string nLeerzeile = new string('\n', nFehlende);

            // oWordCursor still holds the range of paragraph 30 from the first loop, so the
            // padding is inserted there.
            oWordCursor.InsertAfter(nLeerzeile);
            for (int i = 1; i <= 40; i++)
            {
                oWordCursor = oWordDoc.Paragraphs[i].Range;
                object oAnchor = oWordCursor;
                Office.MsoPresetTextEffect oPresetTextEffect =
                    Office.MsoPresetTextEffect.msoTextEffect7;
                // The left value 200, against 0 in the first loop, sets these shapes apart
                // horizontally from the first set.
                Word.Shape oShape = oWordDoc.Shapes.AddTextEffect(
                    oPresetTextEffect, "Shape Effect" + i.ToString(),
                    "Arial", 20, oFalse, oFalse, 200, 0.0F, ref oAnchor);

                // PresetShape takes the counter as enum value, so the 40 shapes use the values 1
                // to 40.
                oShape.TextEffect.PresetShape =
                    (Office.MsoPresetTextEffectShape)i;
            }
            // Word is shown only after all shapes have been added.
            oWord.Visible = true;
        }
        private void Schliessen_Click(object sender, System.EventArgs e)
        {
            // Ends the message loop, so Application.Run in Main returns.
            Application.Exit();
        }
    }
}
