// Stand-in for what an Excel installation leaves in the registry: the Excel.Application class key
// under HKEY_CLASSES_ROOT. The host calls Register in its setup (under Mono the registry is a folder
// of files; MONO_REGISTRY_PATH moves it).
using Microsoft.Win32;

namespace Microsoft.Office.Interop.Excel
{
    public static class Installation
    {
        public static void Register()
        {
            using (RegistryKey key = Registry.ClassesRoot.CreateSubKey("Excel.Application"))
            using (RegistryKey clsid = key.CreateSubKey("CLSID"))
            {
                key.SetValue("", "Excel.Application");
                clsid.SetValue("", typeof(Application).GUID.ToString("B").ToUpperInvariant());
            }
        }
    }
}
