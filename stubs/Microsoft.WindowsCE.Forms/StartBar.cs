// Stand-in for the Windows CE task bar (the handheld's start bar) that PelvaDor hides while its
// screens are active and shows again when they lose focus. There is no task bar here: the class
// only keeps its state so the program can run.
namespace Microsoft.WindowsCE.Forms
{
    public class StartBar
    {
        public bool Visible { get; private set; } = true;
        // who asked last to hide it ("MainLoad", "MainActivate", ...)
        public string HiddenBy { get; private set; } = "";

        public void HideStartBar(string demandeur)
        {
            Visible = false;
            HiddenBy = demandeur ?? "";
        }

        public void ShowStartBar()
        {
            Visible = true;
            HiddenBy = "";
        }
    }
}
