// Stand-in for Microsoft.DataTransformationServices.Design.Controls.MessageList (SSIS designer): the list of
// validation messages shown at the foot of an editor, a stock details ListView.
using System.Windows.Forms;

namespace Microsoft.DataTransformationServices.Design.Controls
{
    public class MessageList : ListView
    {
        public MessageList()
        {
            View = View.Details;
            Columns.Add("Message", -2);
        }
    }
}
