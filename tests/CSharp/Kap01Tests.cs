using System.Threading;
using System.Windows.Forms;
using Kap01;
using Xunit;

namespace Enterprise.Tests
{
  /// <summary>012_Kap01: the main form. Listing 1.3 attaches to a running Word with Marshal.GetActiveObject, which
  /// Mono does not implement; it is followed through the code, not run here.</summary>
  public class Kap01Tests
  {
    [Fact]
    public void SchliessenEndsTheProgramsMessageLoop()
    {
      var thread = new Thread(() =>
      {
        var form = new Form1();
        form.Shown += (s, e) => ((Button)form.Controls["Schliessen"]).PerformClick();
        Application.Run(form);
      });
      thread.SetApartmentState(ApartmentState.STA);
      thread.Start();
      Assert.True(thread.Join(20000));
    }
  }
}
