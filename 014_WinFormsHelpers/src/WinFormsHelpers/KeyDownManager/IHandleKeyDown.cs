/*
 * Declares a contract for objects that react to PreviewKeyDown event arguments.
 */
using System.Windows.Forms;

namespace WinFormsHelpers.KeyDownManager
{
    public interface IHandleKeyDown
    {
        void HandleKeyDown(object sender, PreviewKeyDownEventArgs key);
    }
}
