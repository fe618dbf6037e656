// Stand-in for Solid Edge's install data (SolidEdgeInstallData type library). Solid Edge is not
// installed here: this answers as an installed SE would, from settings - the environment
// variables SE_STANDIN_VERSION (default "219.00.00.105") and SE_STANDIN_LANGUAGE (LCID, default
// 1033 = en-US).
namespace SolidEdgeInstallData_VALRETIA
{
    using System;
    using System.Globalization;
    using System.Runtime.InteropServices;

    [ComImport, Guid("7F4E3F70-8A5B-11D3-A1B5-0800363DB402"), CoClass(typeof(SEInstallDataClass)), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface SEInstallData
    {
        string GetVersion();
        int GetMajorVersion();
        int GetLanguageID();
        int GetRuntimeLanguageID();
    }

    public class SEInstallDataClass : SEInstallData
    {
        internal static string Setting(string name, string fallback)
        {
            string value = Environment.GetEnvironmentVariable(name);
            return string.IsNullOrEmpty(value) ? fallback : value;
        }

        public string GetVersion() { return Setting("SE_STANDIN_VERSION", "219.00.00.105"); }

        public int GetMajorVersion() { return int.Parse(GetVersion().Split('.')[0], CultureInfo.InvariantCulture); }

        public int GetLanguageID() { return int.Parse(Setting("SE_STANDIN_LANGUAGE", "1033"), CultureInfo.InvariantCulture); }

        public int GetRuntimeLanguageID() { return GetLanguageID(); }
    }
}
