/*
 * Hosts two Word automation samples on a small Windows form that drives a Word.Application handed
 * in by the caller. One button sets macro security for files Word opens by automation to forced
 * disable, then switches off two application-wide Word options. The other button reaches the
 * WordBasic object by late binding and shows five parts of a fixed file path. Both handlers bring
 * Word to the front only when their work succeeds, and show the exception message otherwise. Every
 * late-bound call goes through InvokeHelper, which resolves the member by reflection at run time.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Reflection;
using Word = Microsoft.Office.Interop.Word;
using Microsoft.Office.Core;

// - Beispiele für Visual C#-Code zu Kapitel 5
namespace Kap05_CS
{
	/// <summary>
	/// Zusammenfassung für Kap05Application.
	/// </summary>
	public class Kap05Application : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Button Schliessen;
        private System.Windows.Forms.Button Listing5_3;
        private System.Windows.Forms.Button Listing5_5;
        private Word.Application wdApp;
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// InvokeMember needs these flags to know whether a name is called as a method or read as a
        /// property.
        /// </summary>
        private BindingFlags InvMethod = BindingFlags.InvokeMethod;
        private BindingFlags GetProp = BindingFlags.GetProperty;

        public Kap05Application(Word.Application WdApp)
        {
            InitializeComponent();
            // The caller owns the Word instance, and no handler here quits Word.
            this.wdApp = WdApp;
        }

        /// <summary>
        /// Die verwendeten Ressourcen bereinigen.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.Schliessen = new System.Windows.Forms.Button();
            this.Listing5_3 = new System.Windows.Forms.Button();
            this.Listing5_5 = new System.Windows.Forms.Button();
            this.SuspendLayout();

            // 
            // Schliessen
            // 
            this.Schliessen.Location = new System.Drawing.Point(336, 24);
            this.Schliessen.Name = "Schliessen";
            this.Schliessen.Size = new System.Drawing.Size(128, 32);
            this.Schliessen.TabIndex = 1;
            this.Schliessen.Text = "Schließen";
            this.Schliessen.Click += new System.EventHandler(this.Schliessen_Click);

            // 
            // Listing5_3
            // 
            this.Listing5_3.Location = new System.Drawing.Point(44, 32);
            this.Listing5_3.Name = "Listing5_3";
            this.Listing5_3.Size = new System.Drawing.Size(236, 23);
            this.Listing5_3.TabIndex = 2;
            this.Listing5_3.Text = "Listing 5.3 Word Optionen";
            this.Listing5_3.Click += new System.EventHandler(this.Listing5_3_Click);

            // 
            // Listing5_5
            // 
            this.Listing5_5.Location = new System.Drawing.Point(44, 72);
            this.Listing5_5.Name = "Listing5_5";
            this.Listing5_5.Size = new System.Drawing.Size(236, 23);
            this.Listing5_5.TabIndex = 3;
            this.Listing5_5.Text = "Listing 5.5 WordBasic Beispiel";
            this.Listing5_5.Click += new System.EventHandler(this.Listing5_5_Click);

            // 
            // Kap05Application
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(480, 134);
            this.Controls.Add(this.Listing5_5);
            this.Controls.Add(this.Listing5_3);
            this.Controls.Add(this.Schliessen);
            this.Name = "Kap05Application";
            this.Text = "Kapitel 5 Anwendungs Code Beispiele";
            this.ResumeLayout(false);

        }

        /// <summary>
        /// schließt das Dialogfeld
        /// </summary>
        private void Schliessen_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }


        /// <summary>
        /// Delete in Word-Bereich ausschalten
        /// Sicherheitseinstellungen auf sehr hoch
        /// </summary>
		private void Listing5_3_Click(object sender, System.EventArgs e)
        {
            // This is set before the try block, so it stays in effect even when the option changes
            // below throw.
            wdApp.AutomationSecurity = MsoAutomationSecurity.msoAutomationSecurityForceDisable;
            try 
            {
                DeleteBlockAusschalten_CS();
                wdApp.Activate();
            }
            catch(Exception ex) 
            {
                MessageBox.Show(ex.Message);
            }
		}


        /// <summary>
        /// Both properties are Word application options, so switching them off affects Word as a
        /// whole rather than a single document.
        /// </summary>
        private void DeleteBlockAusschalten_CS()
        {
            // Delete-Funktion in der Textnavigation ausschalten
            wdApp.Options.WPDocNavKeys = false;

            // Delete-Funktion in der Online-Hilfe ausschalten
            wdApp.Options.WPHelp = false;

        }


        /// <summary>
        /// WordBasic
        /// Beispiel von Word.FileNameInfo
        /// Der Pfadname UNC ist für ein lokales Dokument nicht vorhanden
        /// </summary>
		private void Listing5_5_Click(object sender, System.EventArgs e)
        {
            try 
            {
                Pfadangaben(@"C:\test\test.ini");
                wdApp.Activate();
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.Message + "\n" + ex.Source);
            }
        }


        private void Pfadangaben(string pfadangabe)
        {
            // Application.WordBasic comes back as an untyped object, so it is read late-bound; a
            // bare null binds to the params array itself, which means no arguments are passed.
            object oWD = InvokeHelper("WordBasic", GetProp, null, wdApp, null);

            object FileName = pfadangabe;
            object pfadVolltext, dateinameMitEndung, dateinameOhneEndung, pfadName, pfadUnc;
            const int DATEI_PFAD_VOLL = 1;
            const int DATEI_NAME_ENDUNG = 3;
            const int DATEI_NAME_OHNE = 4;
            const int DATEI_PFAD_NAME = 5;
            const int DATEI_PFAD_UNC = 6;

            // Dateiname mit Pfadangaben
            pfadVolltext = InvokeHelper("FileNameInfo$", InvMethod | GetProp, null, oWD, 
                                        new object[]{FileName, DATEI_PFAD_VOLL});
            dateinameMitEndung = InvokeHelper("FileNameInfo$", InvMethod | GetProp, null, 
                                        oWD, new object[]{FileName, DATEI_NAME_ENDUNG});
            dateinameOhneEndung = InvokeHelper("FileNameInfo$", InvMethod | GetProp, null, 
                                        oWD, new object[]{FileName, DATEI_NAME_OHNE});
            pfadName = InvokeHelper("FileNameInfo$", InvMethod | GetProp, null, oWD, 
                                        new object[]{FileName, DATEI_PFAD_NAME});
            pfadUnc = InvokeHelper("FileNameInfo$", InvMethod | GetProp, null, oWD, 
                                        new object[]{FileName, DATEI_PFAD_UNC});

            // The five results are joined line by line in the order of the selectors 1, 3, 4, 5
            // and 6.
            MessageBox.Show(string.Format("Die volle Pfadangabe: {0}\nDer Dateiname mit Endung: {1}\nNur der Dateiname: {2}\nNur der Pfadname: {3}\nDer UNC Pfadangabe: {4}", pfadVolltext.ToString(), dateinameMitEndung.ToString(), dateinameOhneEndung.ToString(),
                                                                pfadName.ToString(), pfadUnc.ToString()));
            oWD = null;
        }


        private object InvokeHelper(string prop, BindingFlags flgs, Binder bndr, 
                            object oTrgt, params object[] args)
        {
            // The member is resolved at run time against the object's actual type, and any error
            // surfaces as an exception that the calling click handler catches.
            return oTrgt.GetType().InvokeMember(prop, flgs, bndr, oTrgt, args);
        }
	}
}
