/*
 * Supplies two fixed display strings through read-only static properties that only code in the
 * same assembly can reach.
 */
namespace QUATALIA
{
    class ConstantClass
    {
        internal static string SiteNone
        {
            get
            {
                return "<Нет>";
            }
        }
        internal static string AppName
        {
            get
            {
                return "Конструктор Отчетов";
            }
        }
    }
}
