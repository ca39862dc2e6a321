// Stand-in for the maker's comment editor COM server (interop DRSINPCOLib), written from its caller: 018
// FormSelectKoumoku.cs hands CComment.InputComment a comment record's text ("{351}name,id=..,nc=..,sq=0,
// dc=..,") and takes back the text the user edited, which it parses for the values typed into the tags.
// Here the editor is a plain window: the text in a box to edit (txtComment), OK gives the edited text back,
// Cancel (or closing) the text as it came.
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace DRSINPCOLib
{
    [ComVisible(true)]
    public class CComment
    {
        public void InputComment(string comment, out string newComment)
        {
            newComment = comment;
            using (Form f = new Form())
            {
                f.Text = "コメント入力";
                f.Name = "FormInputComment";
                f.ClientSize = new Size(560, 110);
                f.FormBorderStyle = FormBorderStyle.FixedDialog;
                f.StartPosition = FormStartPosition.CenterScreen;
                TextBox txt = new TextBox { Name = "txtComment", Text = comment, Location = new Point(12, 12), Width = 536 };
                Button ok = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Location = new Point(372, 64) };
                Button cancel = new Button { Name = "btnCancel", Text = "キャンセル", DialogResult = DialogResult.Cancel, Location = new Point(460, 64) };
                f.Controls.AddRange(new Control[] { txt, ok, cancel });
                f.AcceptButton = ok;
                f.CancelButton = cancel;
                if (f.ShowDialog() == DialogResult.OK)
                    newComment = txt.Text;
            }
        }
    }
}
