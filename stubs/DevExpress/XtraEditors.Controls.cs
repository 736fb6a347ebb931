// Stand-in for DevExpress.XtraEditors.Controls (not the real DevExpress library).

namespace DevExpress.XtraEditors.Controls
{
    // A button of an editor. SpinEdit always shows its up/down arrows, so this is only kept.
    public class EditorButton
    {
        public EditorButton()
        {
        }
    }
}
