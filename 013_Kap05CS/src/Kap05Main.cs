/*
 * Starts a visible Word instance when the main form loads and hands that one instance to the
 * Application, Find and Range example forms, a new form for each button click. The reference lives
 * in wdApp from Load onward. If Word cannot be started, the error is shown and wdApp stays null,
 * so the example forms are then given null. Closing drops the reference and ends the message loop.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Word = Microsoft.Office.Interop.Word;

namespace Kap05_CS
{
    /// <summary>
    /// Hauptformular: startet Word und öffnet die Beispiele zu Kapitel 5.
    /// </summary>
    public class Kap05Main : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Button btnMainSchliessen;
        private System.Windows.Forms.Button btnApplicationMain;
        private System.Windows.Forms.Button btnFindMain;
        private System.Windows.Forms.Button btnRangeMain;
        private Word.Application wdApp;
        private System.ComponentModel.Container components = null;

        public Kap05Main()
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

        /// <summary>
        /// Der Haupteinstiegspunkt für die Anwendung.
        /// </summary>
        [STAThread]
        static void Main() 
        {
            Application.Run(new Kap05Main());
        }

        private void InitializeComponent() 
        {
            this.btnMainSchliessen = new System.Windows.Forms.Button();
            this.btnApplicationMain = new System.Windows.Forms.Button();
            this.btnFindMain = new System.Windows.Forms.Button();
            this.btnRangeMain = new System.Windows.Forms.Button();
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
            // btnApplicationMain
            // 
            this.btnApplicationMain.Location = new System.Drawing.Point(12, 16);
            this.btnApplicationMain.Name = "btnApplicationMain";
            this.btnApplicationMain.Size = new System.Drawing.Size(152, 23);
            this.btnApplicationMain.TabIndex = 0;
            this.btnApplicationMain.Text = "Application Beispiele";
            this.btnApplicationMain.Click += new System.EventHandler(this.btnApplicationMain_Click);
            // 
            // btnFindMain
            // 
            this.btnFindMain.Location = new System.Drawing.Point(12, 45);
            this.btnFindMain.Name = "btnFindMain";
            this.btnFindMain.Size = new System.Drawing.Size(152, 23);
            this.btnFindMain.TabIndex = 1;
            this.btnFindMain.Text = "Find Beispiele";
            this.btnFindMain.Click += new System.EventHandler(this.btnFindMain_Click);
            // 
            // btnRangeMain
            // 
            this.btnRangeMain.Location = new System.Drawing.Point(12, 74);
            this.btnRangeMain.Name = "btnRangeMain";
            this.btnRangeMain.Size = new System.Drawing.Size(152, 23);
            this.btnRangeMain.TabIndex = 2;
            this.btnRangeMain.Text = "Range Beispiele";
            this.btnRangeMain.Click += new System.EventHandler(this.btnRangeMain_Click);
            // 
            // Kap05Main
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(328, 114);
            this.Controls.Add(this.btnRangeMain);
            this.Controls.Add(this.btnFindMain);
            this.Controls.Add(this.btnApplicationMain);
            this.Controls.Add(this.btnMainSchliessen);
            this.Name = "Kap05Main";
            this.Text = "Kapitel 5 Hauptformular";
            this.Load += new System.EventHandler(this.Kap05Main_Load);
            this.ResumeLayout(false);
        }

        private void Kap05Main_Load(object sender, System.EventArgs e)
        {
            try
            {
                // Creates a new Word process through COM. An exception here leaves wdApp null, and
                // the message shows the COM error text.
                wdApp = new Word.ApplicationClass();
                wdApp.Caption = "Microsoft Word - Dev Handbuch";
                wdApp.Visible = true;
                wdApp.Activate();
            }
            catch (Exception err)
            {
                MessageBox.Show("Word wurde nicht aufgestartet.\n" + err.Message);
            }
        }

        private void btnMainSchliessen_Click(object sender, System.EventArgs e)
        {
            // Only clears the reference. Quit is not called, so the Word window opened in Load
            // stays open after the application exits.
            wdApp = null;
            Application.Exit();
        }

        private void btnApplicationMain_Click(object sender, System.EventArgs e)
        {
            // Each click opens another form instance, and every form works on the same shared Word
            // instance.
            new Kap05Application(wdApp).Show();
        }

        private void btnFindMain_Click(object sender, System.EventArgs e)
        {
            new Kap05Find(wdApp).Show();
        }

        private void btnRangeMain_Click(object sender, System.EventArgs e)
        {
            new Kap05Range(wdApp).Show();
        }
    }
}
