// Stand-in for DevExpress.Skins (not the real DevExpress library).
// Skinning is not done: forms keep the plain WinForms look.

namespace DevExpress.Skins
{
    public static class SkinManager
    {
        public static void EnableFormSkinsIfNotVista()
        {
        }
    }
}
