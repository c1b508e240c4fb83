/*
 * Runs a small Windows Forms window whose buttons attach to or start Microsoft Word over COM
 * interop, and later release or quit it. Both start handlers look for a running WinWord process,
 * attach to the registered Word.Application object, and drop a dead reference with
 * ToterVerweisVerwerfen. Only if no live reference remains do they start Word. Variant 1 launches
 * winword.exe and polls for it for up to ten seconds; variant 2 creates the application object
 * directly. The wdApp field carries the reference between clicks, and the release and quit
 * handlers clear it and force garbage collection.
 */
using System;
using System.Windows.Forms;

using Word = Microsoft.Office.Interop.Word;

namespace Kap10_CS
{
  public class Kap10_Formular : System.Windows.Forms.Form
  {
    /// <summary>
    /// Vordergrund-Anwendung Word.
    /// </summary>
    private Word.Application wdApp;

    /// <summary>
    /// Hintergrund-Prozess Word.
    /// </summary>
    private System.Diagnostics.Process pcs;

    private Button btnWordStart_1;
    private Button btnWordStart_2;
    private Button btnWordFreigeben;
    private Button btnSchließen;
    private Button button1;

    /// <summary>
    /// Missing.Value is passed by ref for every optional COM parameter left unset; both values are
    /// boxed in object fields because interop parameters are declared as ref object.
    /// </summary>
    private object missing = System.Reflection.Missing.Value;
    private object objTrue = true;

    private System.ComponentModel.IContainer components = null;

    public Kap10_Formular()
    {
      InitializeComponent();
    }

    /// <summary>
    /// Der Haupteinstiegspunkt für die Anwendung.
    /// </summary>
    [STAThread]
    static void Main()
    {
      Application.Run(new Kap10_Formular());
    }

    private void btnWordStart_1_Click(object sender, EventArgs e)
    {
      bool blnBeschaffbar;
      blnBeschaffbar = GetWordInstance_1();
      if (blnBeschaffbar)
      {
        try
        {
          // The flag is reused here as a version test: "16.0" splits to 16, which is not below 15,
          // so a blank document is added. For "14.0" no document is added.
          blnBeschaffbar = System.Convert.ToInt32(wdApp.Version.Split('.')[0]) < 15;
          if (!blnBeschaffbar)
          {
            wdApp.Documents.Add(ref missing, ref missing, ref missing, ref missing);
          }
          // ActiveWindow needs an open document; if none exists the call throws and the message is
          // shown.
          wdApp.ActiveWindow.WindowState = Word.WdWindowState.wdWindowStateMaximize;
        }
        catch (Exception ex)
        {
          MessageBox.Show(ex.Message);
        }
      }
    }

    private void btnWordStart_2_Click(object sender, EventArgs e)
    {
      if (GetWordInstance_2())
      {
        try
        {
          wdApp.Visible = true;
          // The fourth argument of Documents.Add is Visible, so the new document is shown.
          wdApp.Documents.Add(ref missing, ref missing, ref missing, ref objTrue);
        }
        catch (Exception ex)
        {
          MessageBox.Show(ex.Message);
        }
      }
    }

    private bool GetWordInstance_1()
    {
      bool blnBeschaffbar = false;
      System.Diagnostics.Process[] prcWinWord;
      System.Windows.Forms.Timer timStartZeit;

      try
      {
        prcWinWord = System.Diagnostics.Process.GetProcessesByName("WinWord");
        if (prcWinWord.Length > 0)
        {
          pcs = prcWinWord[0];
          // If WinWord runs but no object is registered yet, this throws; the outer catch shows
          // the message and the finally still reports any reference held.
          wdApp = (Word.Application)System.Runtime.InteropServices.Marshal.GetActiveObject("Word.Application");
        }
        ToterVerweisVerwerfen();
        // If wdApp is still set from an earlier click and Word still runs, no new process is
        // started and that reference is reused.
        if (wdApp == null)
        {
          System.Diagnostics.Process.Start("winword.exe");
          timStartZeit = new System.Windows.Forms.Timer();
          timStartZeit.Start();
          int intStartTicks = Environment.TickCount;
          // Busy-polls the registered object for up to 10000 ms measured with TickCount; each
          // failed attempt is swallowed so the loop keeps trying.
          while (wdApp == null && Environment.TickCount - intStartTicks < 10000)
          {
            try
            {
              wdApp = (Word.Application)System.Runtime.InteropServices.Marshal.GetActiveObject("Word.Application");
            }
            catch { }
          }
          timStartZeit.Stop();
          timStartZeit = null;
        }
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message);
      }
      finally
      {
        // This runs even after an exception, so the method reports success whenever a reference
        // is held, including a live one kept from an earlier call.
        if (!(wdApp == null)) blnBeschaffbar = true;
      }
      return blnBeschaffbar;
    }

    /// <summary>
    /// Reading Caption is a probe: if the user has closed Word, the old reference is dead, throws and is dropped.
    /// </summary>
    private void ToterVerweisVerwerfen()
    {
      try
      {
        string strTestPing = wdApp.Caption;
      }
      catch
      {
        wdApp = null;
      }
    }

    private bool GetWordInstance_2()
    {
      bool blnBeschaffbar = false;
      System.Diagnostics.Process[] prcWinWord;

      try
      {
        prcWinWord = System.Diagnostics.Process.GetProcessesByName("WinWord");
        if (prcWinWord.Length > 0)
        {
          pcs = prcWinWord[0];
          wdApp = (Word.Application)System.Runtime.InteropServices.Marshal.GetActiveObject("Word.Application");
        }
        ToterVerweisVerwerfen();
        if (wdApp == null)
        {
          // A new application object created this way starts hidden, which is why the caller sets
          // Visible before adding a document.
          wdApp = new Word.ApplicationClass();
        }
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message);
      }
      finally
      {
        if (!(wdApp == null)) blnBeschaffbar = true;
      }
      return blnBeschaffbar;
    }

    private void btnWordFreigeben_Click(object sender, EventArgs e)
    {
      try
      {
        wdApp = null;
      }
      catch { }
      finally
      {
        // Collecting twice with waits for finalizers lets the runtime wrapper of the dropped COM
        // reference be finalized, so Word is no longer held by this process.
        GC.Collect();
        GC.WaitForPendingFinalizers();
        GC.Collect();
        GC.WaitForPendingFinalizers();
      }
    }

    private void btnWordBeenden_Click(object sender, EventArgs e)
    {
      try
      {
        object objSpeichern = Word.WdSaveOptions.wdPromptToSaveChanges;
        // Word asks the user whether to save unsaved changes; if no reference is held, the call
        // throws and the error is ignored before the reference is cleared.
        wdApp.Quit(ref objSpeichern, ref missing, ref missing);
      }
      catch { }
      try
      {
        wdApp = null;
      }
      catch { }
      finally
      {
        GC.Collect();
        GC.WaitForPendingFinalizers();
        GC.Collect();
        GC.WaitForPendingFinalizers();
      }
    }

    private void btnSchließen_Click(object sender, EventArgs e)
    {
      Close();
    }

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing"></param>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
        components.Dispose();
      base.Dispose(disposing);
    }

    /// <summary>
    /// Lays out five buttons and wires them to the handlers; button1, labeled "Word beenden", runs
    /// btnWordBeenden_Click.
    /// </summary>
    private void InitializeComponent()
    {
      this.btnWordStart_1 = new System.Windows.Forms.Button();
      this.btnWordStart_2 = new System.Windows.Forms.Button();
      this.btnWordFreigeben = new System.Windows.Forms.Button();
      this.btnSchließen = new System.Windows.Forms.Button();
      this.button1 = new System.Windows.Forms.Button();
      this.SuspendLayout();
      // 
      // btnWordStart_1
      // 
      this.btnWordStart_1.Location = new System.Drawing.Point(12, 12);
      this.btnWordStart_1.Name = "btnWordStart_1";
      this.btnWordStart_1.Size = new System.Drawing.Size(124, 23);
      this.btnWordStart_1.TabIndex = 0;
      this.btnWordStart_1.Text = "Word starten (1)";
      this.btnWordStart_1.UseVisualStyleBackColor = true;
      this.btnWordStart_1.Click += new System.EventHandler(this.btnWordStart_1_Click);
      // 
      // btnWordStart_2
      // 
      this.btnWordStart_2.Location = new System.Drawing.Point(12, 54);
      this.btnWordStart_2.Name = "btnWordStart_2";
      this.btnWordStart_2.Size = new System.Drawing.Size(124, 23);
      this.btnWordStart_2.TabIndex = 1;
      this.btnWordStart_2.Text = "Word starten (2)";
      this.btnWordStart_2.UseVisualStyleBackColor = true;
      this.btnWordStart_2.Click += new System.EventHandler(this.btnWordStart_2_Click);
      // 
      // btnWordFreigeben
      // 
      this.btnWordFreigeben.Location = new System.Drawing.Point(12, 101);
      this.btnWordFreigeben.Name = "btnWordFreigeben";
      this.btnWordFreigeben.Size = new System.Drawing.Size(124, 23);
      this.btnWordFreigeben.TabIndex = 2;
      this.btnWordFreigeben.Text = "Word freigeben";
      this.btnWordFreigeben.UseVisualStyleBackColor = true;
      this.btnWordFreigeben.Click += new System.EventHandler(this.btnWordFreigeben_Click);
      // 
      // btnSchließen
      // 
      this.btnSchließen.Location = new System.Drawing.Point(178, 147);
      this.btnSchließen.Name = "btnSchließen";
      this.btnSchließen.Size = new System.Drawing.Size(102, 23);
      this.btnSchließen.TabIndex = 3;
      this.btnSchließen.Text = "Schließen";
      this.btnSchließen.UseVisualStyleBackColor = true;
      this.btnSchließen.Click += new System.EventHandler(this.btnSchließen_Click);
      // 
      // button1
      // 
      this.button1.Location = new System.Drawing.Point(12, 147);
      this.button1.Name = "button1";
      this.button1.Size = new System.Drawing.Size(124, 23);
      this.button1.TabIndex = 4;
      this.button1.Text = "Word beenden";
      this.button1.UseVisualStyleBackColor = true;
      this.button1.Click += new System.EventHandler(this.btnWordBeenden_Click);
      // 
      // Kap10_Formular
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.ClientSize = new System.Drawing.Size(292, 182);
      this.Controls.Add(this.button1);
      this.Controls.Add(this.btnSchließen);
      this.Controls.Add(this.btnWordFreigeben);
      this.Controls.Add(this.btnWordStart_2);
      this.Controls.Add(this.btnWordStart_1);
      this.Name = "Kap10_Formular";
      this.Text = "Kap10_Forumlar";
      this.ResumeLayout(false);
    }
  }
}
