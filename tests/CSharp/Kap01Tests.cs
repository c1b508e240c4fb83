using System;
using System.Threading;
using System.Windows.Forms;
using Kap01;
using Xunit;

namespace Enterprise.Tests
{
  /// <summary>012_Kap01: Listing 1.3 attaches to a running Word with Marshal.GetActiveObject, which Mono does not
  /// implement (NotImplementedException, not the COMException the code catches): the job ends there.</summary>
  public class Kap01Tests
  {
    [Fact]
    public void Listing1_3EndsAtGetActiveObjectBeforeAnyWordIsReached()
    {
      using (var mb = new MessageBoxes())
      using (var form = new Form1())
      {
        form.Show();
        Assert.Throws<NotImplementedException>(() => ((Button)form.Controls["Listing1_3"]).PerformClick());
        Assert.Empty(mb.Texts);
      }
    }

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
