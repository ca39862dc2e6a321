/*
 * Keeps the program's settings as string values in a registry key under HKEY_LOCAL_MACHINE,
 * optionally in a named subkey per profile. ReadEnvXml fills an EnvXml from the first key found in
 * a four-step fallback and returns null when none exists. WriteEnvXml creates the key if needed
 * and stores three of the four fields, and getSubkeys lists the profile subkeys.
 */
using System;
using Microsoft.Win32;
using System.Windows.Forms;

namespace BRAINSファイル更新CDコピー
{
    /// <summary>
    /// Plain holder for the registry values; a field is null when its value is missing from the
    /// key.
    /// </summary>
    public class EnvXml
    {
        public String DrsDir;
        public String LogDir;
        public String FileDir;
        public String LastCompleteOption;
    }

    #region 環境設定XMLクラス
    class Env
    {
        public static EnvXml ReadEnvXml(string subkey = "")
        {
            string gProductName = "BRAINSファイル更新";
            if (subkey != "") { subkey = "\\" + subkey; }
            // Tries the subkey in the native view, then the subkey under Wow6432Node, then the
            // base key in each view, so an unknown subkey silently falls back to the base
            // settings.
            RegistryKey regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\jaltebex\\" + gProductName + subkey);
            if (regKey == null) { 
                regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\Wow6432Node\\jaltebex\\" + gProductName + subkey, false);
            }
            if (regKey == null)
            {
                regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\jaltebex\\" + gProductName, false);
            }
            if (regKey == null)
            {
                regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\Wow6432Node\\jaltebex\\" + gProductName, false);
            }
            EnvXml returnObj = null;
            if (regKey != null)
            {
                returnObj = new EnvXml();
                // A value stored with a non-string registry type makes this cast throw, and
                // ReadEnvXml has no catch.
                returnObj.DrsDir = (string)regKey.GetValue("DrsDir");
                returnObj.LogDir = (string)regKey.GetValue("LogDir");
                returnObj.FileDir = (string)regKey.GetValue("FileDir");
                returnObj.LastCompleteOption = (string)regKey.GetValue("LastCompleteOption");
            }

            return returnObj;
        }
        public static void WriteEnvXml(EnvXml obj, string subkey = "")
        {
            string gProductName = "BRAINSファイル更新";
            if (subkey != "") { subkey = "\\" + subkey; }
            // CreateSubKey opens or creates the key, which needs write access to
            // HKEY_LOCAL_MACHINE. LastCompleteOption is not written, and a null field makes
            // SetValue throw.
            RegistryKey regKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\\jaltebex\\" + gProductName + subkey);
            if (regKey == null) { 
                regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\jaltebex\\" + gProductName, true);
            }
            regKey.SetValue("DrsDir", obj.DrsDir);
            regKey.SetValue("LogDir", obj.LogDir);
            regKey.SetValue("FileDir", obj.FileDir);
            Log.Write("[環境設定更新] " + regKey.ToString(), subkey);
        }

        public static string[] getSubkeys()
        {
            string[] res = null;
            try
            {
                int i = 0;
                string gProductName = "BRAINSファイル更新";
                RegistryKey regKey = Registry.LocalMachine.CreateSubKey("Software\\jaltebex\\" + gProductName);
                foreach (string strSub in regKey.GetSubKeyNames())
                {
                    // res stays null when the key has no subkeys or an exception occurs, so
                    // callers get null rather than an empty array; Array.Resize grows it by one
                    // slot per name.
                    Array.Resize(ref res, i + 1);
                    res[i] = strSub;
                    i++;
                }
            }
            catch
            {
            }
            return res;
        }
    }
    #endregion
}
