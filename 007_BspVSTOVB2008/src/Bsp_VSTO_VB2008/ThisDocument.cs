using System;
using Word = Microsoft.Office.Interop.Word;
using Tools = Microsoft.Office.Tools;
using Microsoft.Office.Tools.Word;
using System.Data;
using Microsoft.VisualBasic;

namespace Bsp_VSTO_VB2008
{
    [Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0)]
    [System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
    public sealed class ThisDocument : Microsoft.Office.Tools.Word.Document, Microsoft.VisualStudio.Tools.Office.IOfficeEntryPoint
    {
        private Microsoft.Office.Tools.ActionsPane ap;
        private apSteuerelemente apControls;
        internal Word.TaskPane tp;
        Word.Template ThisTemplate;
        bool NormalTemplateSaved = false;
        KundenListe kundenDaten;

        [Microsoft.VisualStudio.Tools.Applications.Runtime.CachedAttribute()]
        public string CachedEmpfänger;
        [Microsoft.VisualStudio.Tools.Applications.Runtime.CachedAttribute()]
        public string CachedAdresse;
        [Microsoft.VisualStudio.Tools.Applications.Runtime.CachedAttribute()]
        public string CachedPLZ;
        [Microsoft.VisualStudio.Tools.Applications.Runtime.CachedAttribute()]
        public string CachedOrt;
        [Microsoft.VisualStudio.Tools.Applications.Runtime.CachedAttribute()]
        public string CachedLand;
        [Microsoft.VisualStudio.Tools.Applications.Runtime.CachedAttribute()]
        public string CachedBetreff;

        public ThisDocument(): base("ThisDocument", "ThisDocument")
        {
            this.Startup += new System.EventHandler(this.ThisDocument_Startup);
            this.Shutdown += new System.EventHandler(this.ThisDocument_Shutdown);
            this.BeforeSave += new Microsoft.Office.Tools.Word.SaveEventHandler(this.ThisDocument_BeforeSave);
        }

        internal Microsoft.Office.Tools.ActionsPane ActionsPane { get; set; }

        internal Microsoft.Office.Tools.Word.PlainTextContentControl ptCC_Empfänger { get; set; }

        internal Microsoft.Office.Tools.Word.PlainTextContentControl ptCC_Adresse { get; set; }

        internal Microsoft.Office.Tools.Word.PlainTextContentControl ptCC_PLZ { get; set; }

        internal Microsoft.Office.Tools.Word.PlainTextContentControl ptCC_Ort { get; set; }

        internal Microsoft.Office.Tools.Word.PlainTextContentControl ptCC_Region { get; set; }

        internal Microsoft.Office.Tools.Word.PlainTextContentControl ptCC_Land { get; set; }

        internal Microsoft.Office.Tools.Word.RichTextContentControl rtCC_Betreff { get; set; }

        internal Microsoft.Office.Tools.Word.PlainTextContentControl ptCC_Anrede { get; set; }

        internal Microsoft.Office.Tools.Word.Bookmark txtBriefStart { get; set; }

        internal Microsoft.Office.Interop.Word.Application ThisApplication { get; set; }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        protected override void Initialize()
        {
            base.Initialize();
            this.ThisApplication = this.GetHostItem<Microsoft.Office.Interop.Word.Application>(typeof(Microsoft.Office.Interop.Word.Application), "Application");
            Globals.ThisDocument = this;
            global::System.Windows.Forms.Application.EnableVisualStyles();
            this.InitializeCachedData();
            this.InitializeControls();
            this.InitializeComponents();
            this.InitializeData();
        }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        protected override void FinishInitialization()
        {
            this.OnStartup();
        }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        protected override void InitializeDataBindings()
        {
            this.BeginInitialization();
            this.BindToData();
            this.EndInitialization();
        }

        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
        private void InitializeCachedData()
        {
            if ((this.DataHost == null))
            {
                return;
            }
            if (this.DataHost.IsCacheInitialized)
            {
                this.DataHost.FillCachedData(this);
            }
        }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        private void InitializeData()
        {
        }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        private void BindToData()
        {
        }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        private void StartCaching(string MemberName)
        {
            this.DataHost.StartCaching(this, MemberName);
        }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        private void StopCaching(string MemberName)
        {
            this.DataHost.StopCaching(this, MemberName);
        }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        private bool IsCached(string MemberName)
        {
            return this.DataHost.IsCached(this, MemberName);
        }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        private void BeginInitialization()
        {
            this.BeginInit();
            this.ActionsPane.BeginInit();
            this.ptCC_Empfänger.BeginInit();
            this.ptCC_Adresse.BeginInit();
            this.ptCC_PLZ.BeginInit();
            this.ptCC_Ort.BeginInit();
            this.ptCC_Region.BeginInit();
            this.ptCC_Land.BeginInit();
            this.rtCC_Betreff.BeginInit();
            this.ptCC_Anrede.BeginInit();
            this.txtBriefStart.BeginInit();
        }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        private void EndInitialization()
        {
            this.txtBriefStart.EndInit();
            this.ptCC_Anrede.EndInit();
            this.rtCC_Betreff.EndInit();
            this.ptCC_Land.EndInit();
            this.ptCC_Region.EndInit();
            this.ptCC_Ort.EndInit();
            this.ptCC_PLZ.EndInit();
            this.ptCC_Adresse.EndInit();
            this.ptCC_Empfänger.EndInit();
            this.ActionsPane.EndInit();
            this.EndInit();
        }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        private void InitializeControls()
        {
            this.ActionsPane = new Microsoft.Office.Tools.ActionsPane(this.ItemProvider, this.HostContext, "ActionsPane", this, "ActionsPane");
            this.ptCC_Empfänger = new Microsoft.Office.Tools.Word.PlainTextContentControl(this.ItemProvider, this.HostContext, "1303698938", this, "ptCC_Empfänger");
            this.ptCC_Adresse = new Microsoft.Office.Tools.Word.PlainTextContentControl(this.ItemProvider, this.HostContext, "1334175496", this, "ptCC_Adresse");
            this.ptCC_PLZ = new Microsoft.Office.Tools.Word.PlainTextContentControl(this.ItemProvider, this.HostContext, "1334175503", this, "ptCC_PLZ");
            this.ptCC_Ort = new Microsoft.Office.Tools.Word.PlainTextContentControl(this.ItemProvider, this.HostContext, "1334175507", this, "ptCC_Ort");
            this.ptCC_Region = new Microsoft.Office.Tools.Word.PlainTextContentControl(this.ItemProvider, this.HostContext, "1334175510", this, "ptCC_Region");
            this.ptCC_Land = new Microsoft.Office.Tools.Word.PlainTextContentControl(this.ItemProvider, this.HostContext, "1334175514", this, "ptCC_Land");
            this.rtCC_Betreff = new Microsoft.Office.Tools.Word.RichTextContentControl(this.ItemProvider, this.HostContext, "1334175528", this, "rtCC_Betreff");
            this.ptCC_Anrede = new Microsoft.Office.Tools.Word.PlainTextContentControl(this.ItemProvider, this.HostContext, "1334175534", this, "ptCC_Anrede");
            this.txtBriefStart = new Microsoft.Office.Tools.Word.Bookmark(this.ItemProvider, this.HostContext, "txtBriefStart", this, "txtBriefStart");
        }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        private void InitializeComponents()
        {
            ((System.ComponentModel.ISupportInitialize)(this.ActionsPane)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ptCC_Empfänger)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ptCC_Adresse)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ptCC_PLZ)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ptCC_Ort)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ptCC_Region)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ptCC_Land)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.rtCC_Betreff)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ptCC_Anrede)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtBriefStart)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            // 
            // ActionsPane
            // 
            this.ActionsPane.AutoSize = false;
            this.ActionsPane.AutoValidate = global::System.Windows.Forms.AutoValidate.EnablePreventFocusChange;
            ((System.ComponentModel.ISupportInitialize)(this.ActionsPane)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ptCC_Empfänger)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ptCC_Adresse)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ptCC_PLZ)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ptCC_Ort)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ptCC_Region)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ptCC_Land)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.rtCC_Betreff)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ptCC_Anrede)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtBriefStart)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
        }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        private bool NeedsFill(string MemberName)
        {
            return this.DataHost.NeedsFill(this, MemberName);
        }

        [System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        protected override void OnShutdown()
        {
            ((System.IDisposable)(this.txtBriefStart)).Dispose();
            ((System.IDisposable)(this.ptCC_Anrede)).Dispose();
            ((System.IDisposable)(this.rtCC_Betreff)).Dispose();
            ((System.IDisposable)(this.ptCC_Land)).Dispose();
            ((System.IDisposable)(this.ptCC_Region)).Dispose();
            ((System.IDisposable)(this.ptCC_Ort)).Dispose();
            ((System.IDisposable)(this.ptCC_PLZ)).Dispose();
            ((System.IDisposable)(this.ptCC_Adresse)).Dispose();
            ((System.IDisposable)(this.ptCC_Empfänger)).Dispose();
            ((System.IDisposable)(this.ActionsPane)).Dispose();
            base.OnShutdown();
        }
        #region VSTO generierter Codeabschnitt

        private void ThisDocument_Startup(object sender, System.EventArgs e)
        {
            // Speicherzustand der globalen Vorlage vor dem Start merken
            bool normalGespeichert = this.ThisApplication.NormalTemplate.Saved;
            try
            {
                // KundenDaten aus den XML-Datei laden

                kundenDaten = new KundenListe();
                kundenDaten.ReadXml((((Word.Template)this.AttachedTemplate).Path + "\\KundenDaten.xml"));

                // aktuelles Dokument speichern
                this.ThisTemplate = (Word.Template)this.AttachedTemplate;
                ThisTemplate.Saved = true;
                this.Saved = true;

                // Ansicht umstellen und Aufgabenbereich anzeigen
                this.ActiveWindow.View.Type = Word.WdViewType.wdPrintView;
                AufgabenBereichEin();
            }
            catch (Exception ex)
            {
                // Abbruch des Starts, kein Aufgabenbereich

                System.Windows.Forms.MessageBox.Show(ex.Message);
            }

            // Zwischenspeicher für Text der Steuerelement am Anfang initalisieren
            
            this.InitializeDataCache();

            if (normalGespeichert)
                this.ThisApplication.NormalTemplate.Saved = true;
        }

        private void ThisDocument_Shutdown(object sender, System.EventArgs e)
        {
        }

        private void ThisDocument_BeforeSave(object sender,SaveEventArgs e)
        {
            object cache = this.CachedEmpfänger;
            this.CacheSteuerelementenDaten(ref cache, this.ptCC_Empfänger.InnerObject);
            this.CachedEmpfänger = (string)cache;
            cache = this.CachedAdresse;
            this.CacheSteuerelementenDaten(ref cache, this.ptCC_Adresse.InnerObject);
            this.CachedAdresse = (string)cache;
            cache = this.CachedPLZ;
            this.CacheSteuerelementenDaten(ref cache, this.ptCC_PLZ.InnerObject);
            this.CachedPLZ = (string)cache;
            cache = this.CachedOrt;
            this.CacheSteuerelementenDaten(ref cache, this.ptCC_Ort.InnerObject);
            this.CachedOrt = (string)cache;
            cache = this.CachedLand;
            this.CacheSteuerelementenDaten(ref cache, this.ptCC_Land.InnerObject);
            this.CachedLand = (string)cache;
            cache = this.CachedBetreff;
            this.CacheSteuerelementenDaten(ref cache, this.rtCC_Betreff.InnerObject);
            this.CachedBetreff = (string)cache;
        }
        #endregion

        // Aufgabenbereich für Vorlage und Dokument einrichten
        private void AufgabenBereichEin()
        {
            bool ursprGespeichert = true;
            Word.Template ThisNormalTemplate = this.ThisApplication.NormalTemplate;

            try
            {
                // ursprünglichen Speicherzustand der globalen Vorlage merken
                ursprGespeichert = ThisNormalTemplate.Saved;

                // Falls der Aufgabenbereich in der anzeigten Vorlage nicht vorhanden,
                // die Vorlage vorbereiten (Steuerelemente einfügen, Vorlage speichern)
                if (ap == null || tp == null)
                    this.AufgabenbereichInitialisieren();

                // Einrichten fehlgeschlagen (Meldung gezeigt): kein Aufgabenbereich
                if (tp == null)
                    return;

                // Aufgabenbereich anzeigen (ohne zu speichern)
                tp.Visible = true;

                // ersten Datensatz anzeigen
                if (tp.Visible)
                {
                    this.ThisApplication.CommandBars["Task Pane"].Controls[1].SetFocus();
                    System.Windows.Forms.SendKeys.Send("{Down}");
                }
            }
            catch (Exception ex)
            {
                // Fehler in der Vorlage oder im Dokument, kein Aufgabenbereich

                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
            finally
            {
                // original gespeicherten Zustand der globalen Vorlage zurücksetzen
                if (ursprGespeichert)
                    ThisNormalTemplate.Saved = true;

                // aktuelle Vorlage nicht speichern
                this.ThisTemplate.Saved = true;
            }
        }

        // Dokument für Aufgabenbereich einrichten und Aufgabenbereich hinzufügen
        internal bool AufgabenbereichInitialisieren()
        {
            // Erfolg - Variable
            bool erfolg = false;

            try
            {
                // Aufgabenbereich suchen bzw. anlegen
                ap = this.ActionsPane;
                apControls = new apSteuerelemente();
                ap.Controls.Add(apControls);

                // gesuchten Aufgabenbereich finden
                tp = ThisApplication.TaskPanes[Word.WdTaskPanes.wdTaskPaneDocumentActions];

                // Aufgabenbereich den Daten zuordnen
                this.AufgabenbereichDatenEinbinden(apControls);

                // Erfolg OK
                erfolg = true;
            }
            catch (Exception ex)
            {
                // Fehlermeldung zeigen
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }

            return erfolg;
        }

        // Datenbindungen für den Aufgabenbereich einrichten
        private void AufgabenbereichDatenEinbinden(System.Windows.Forms.Control apInnerControl)
        {
            DataTable dt;
            DataView dv;
            System.Windows.Forms.ComboBox cBo;

            // eine Ansicht erzeugen für den Kunden und dann die Tabelle Kunden auswählen
            dt = this.kundenDaten.Kunde;
            dv = new DataView(dt);
            

            try
            {
                // Sortierung einstellen
                dv.Sort = "Kontaktperson";

                // Datenbindungen herstellen
                // Combobox zuerst wegen mehreren Bindung mit .DisplayMember
                cBo = (System.Windows.Forms.ComboBox)apInnerControl.Controls["KontaktpersonComboBox"];
                cBo.DataSource = dv;
                cBo.DisplayMember = "Kontaktperson";

                // restliche Bindungen
                apInnerControl.Controls["KontaktpersonTextbox"].DataBindings.Add("Text", dv, "Kontaktperson");
                apInnerControl.Controls["FirmaTextbox"].DataBindings.Add("Text", dv, "Firma");
                apInnerControl.Controls["StraßeTextbox"].DataBindings.Add("Text", dv, "Straße");
                apInnerControl.Controls["PLZTextbox"].DataBindings.Add("Text", dv, "PLZ");
                apInnerControl.Controls["OrtTextbox"].DataBindings.Add("Text", dv, "Ort");
                apInnerControl.Controls["RegionTextbox"].DataBindings.Add("Text", dv, "Region");
                apInnerControl.Controls["LandTextbox"].DataBindings.Add("Text", dv, "Land");
            }
            catch (Exception ex)
            {
                // Fehlermeldung zeigen
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
        }

        // einfache String Variablen für die Zwischenspiecherung der Werte aus den Steuerlementen initialisieren

        private void InitializeDataCache()
        {
            if (CachedEmpfänger == null) CachedEmpfänger = "Empfänger nicht bekannt";
            if (CachedAdresse == null) CachedAdresse = "Adresse nicht bekannt";
            if (CachedPLZ == null) CachedPLZ = "PLZ nicht bekannt";
            if (CachedOrt == null) CachedOrt = "Ort nicht bekannt";
            if (CachedLand == null) CachedLand = "Land nicht bekannt";
            if (CachedBetreff == null) CachedBetreff = "Betreff nicht bekannt";
        }

        // Daten zu einzelnen Inhaltssteuerelementen wegsichern

        private string CacheSteuerelementenDaten(ref object CacheVariable, Word.ContentControl cc)
        {
            bool ok = false;

            // ist das Steuerelement vorhanden, wird der gesamte Textinhalt in die Cache-Variable gespeichert,
            // andernfalls wird ein fester Text eingesetzt

            if (cc != null)
            {
                try
                {
                    // es wird trotz Parameter ByRef auch ein Rückgabe von einer Funktion verwendet, da die Übergabe von Properties nicht funktioniert

                    CacheVariable = cc.Range.Text;
                    ok = true;
                }
                catch (Exception ex)
                {
                    // kein Cache-Eintrag, Fehlermeldung zeigen
                    System.Windows.Forms.MessageBox.Show(ex.Message);
                    CacheVariable = "Fehler beim Schreiben.";
                }
            }
            else
            {
                // kein Cache-Eintrag, Info als Eintrag
                CacheVariable = "Inhaltssteuerelement nicht vorhanden.";
            }

            return String.Format("{0}",ok);
        }
    }
}
