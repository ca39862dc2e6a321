/*
 * Shows SetForm2 modally after SetField2 fills it; DispWindow2 returns when the dialog closes.
 */
using System.Windows.Forms;

namespace RecednChecker
{
    public class SetMaster2
    {
        public void DispWindow2()
        {
            SetForm2 form = new SetForm2();
            form.SetField2();
            form.ShowDialog();
        }

    }
}
