/*
 * Wraps late-bound COM automation objects so callers can read a visit date, or open or probe a
 * screen, by passing a string key. getRaiYmd initialises a helper object with the key, walks its
 * current-record collection down to one object, and hands that object's numeric visit value to
 * ChangeCvisitDate, which unpacks it into a date string. openWindow and checkSE both find a
 * working folder in the registry, make it the process's current drive and directory, and ask a
 * document object for a read-only instance by key. openWindow then selects a menu on that
 * instance, while checkSE only reports whether one came back. Every public method catches all
 * exceptions and falls back to an empty string, false or no action.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.Win32;
using System;
using System.Runtime.CompilerServices;
using System.Threading;

namespace telvevio {
    public class sewrapper {

        public sewrapper() {
        }

        /// <summary>
        /// Returns the date text from ChangeCvisitDate, or an empty string when any COM call or
        /// conversion throws, because the catch discards the error and result keeps its initial
        /// value.
        /// </summary>
        public string getRaiYmd(string monica) {
            object seHlp = null;
            object comeh = null;
            string result = "";
            try {
                seHlp = RuntimeHelpers.GetObjectValue(Interaction.CreateObject("SEHlp.SEHlp", ""));
                object[] arguments;
                bool[] copyBack;
                // InitSEHlp gets an empty first argument and the key by reference; only the second
                // slot is marked for copy-back, so only monica can be rewritten, and only in this
                // local copy.
                object lateGet = NewLateBinding.LateGet(seHlp, null, "InitSEHlp", arguments = new object[]
                {
                    "",
                    monica
                }, null, null, copyBack = new bool[]
                {
                    false,
                    true
                });
                if (copyBack[1]) {
                    monica = Conversions.ToString(RuntimeHelpers.GetObjectValue(arguments[1]));
                }
                RuntimeHelpers.GetObjectValue(lateGet);
                // Chains three calls: the collection, its current entry, then that entry's object;
                // a null at any link throws into the catch.
                comeh = RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(seHlp, null, "GetRaiinCollection", new object[0], null, null, null)), null, "GetCurrentRaiin", new object[0], null, null, null)), null, "GetComeh", new object[0], null, null, null));
                // GetInfo is called on comeh before CCvisit is read, and its return value is
                // discarded.
                RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(comeh, null, "GetInfo", new object[0], null, null, null));
                result = ChangeCvisitDate(Conversions.ToLong(NewLateBinding.LateGet(comeh, null, "CCvisit", new object[0], null, null, null)));
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            } finally {
                comeh = null;
                seHlp = null;
            }
            return result;
        }

        public void openWindow(string monica, int id) {
            try {
                // Falls back to C:\drs only when the registry key is absent; the key is read from
                // the machine hive, not the user's.
                string drsDir = "C:\\drs";
                RegistryKey registryKey = Registry.LocalMachine.OpenSubKey("Software\\jaltebex\\BRAINSファイル更新");
                if (registryKey != null) {
                    drsDir = Conversions.ToString(registryKey.GetValue("DrsDir"));
                }
                // Changes the drive and directory for the whole process, which lasts beyond this
                // call and affects relative paths elsewhere; the COM objects below are created
                // after the change.
                FileSystem.ChDrive(drsDir + "\\win3");
                FileSystem.ChDir(drsDir + "\\win3");
                RuntimeHelpers.GetObjectValue(Interaction.CreateObject("WScript.Shell", ""));
                object mnkDoc = RuntimeHelpers.GetObjectValue(Interaction.CreateObject("CSEMNK.CSEMnkDoc", ""));
                int menu;
                object[] arguments;
                bool[] copyBack;
                object lateGet = NewLateBinding.LateGet(mnkDoc, null, "GetReadOnlyCSE", arguments = new object[]
                {
                    monica
                }, null, null, copyBack = new bool[]
                {
                    true
                });
                if (copyBack[0]) {
                    monica = Conversions.ToString(RuntimeHelpers.GetObjectValue(arguments[0]));
                }
                object cse = RuntimeHelpers.GetObjectValue(lateGet);
                // 1001 is the default; 1002 is chosen only when id is not 540 and the key,
                // possibly rewritten by GetReadOnlyCSE, equals NB832_SE_1 exactly, compared
                // case-sensitively because text comparison is off.
                menu = 1001;
                if (id != 540 && Operators.CompareString(monica, "NB832_SE_1", false) == 0) {
                    menu = 1002;
                }

                // The final true tells the late binder to ignore SelectMenu's return value.
                NewLateBinding.LateCall(cse, null, "SelectMenu", arguments = new object[]
                {
                    menu,
                    id
                }, null, null, copyBack = new bool[]
                {
                    true,
                    true
                }, true);
                if (copyBack[0]) {
                    menu = Conversions.ToInteger(RuntimeHelpers.GetObjectValue(arguments[0]));
                }
                if (copyBack[1]) {
                    id = Conversions.ToInteger(RuntimeHelpers.GetObjectValue(arguments[1]));
                }
                Thread.Sleep(100);
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                // The message is written without a newline and the error is otherwise swallowed,
                // so callers see no failure.
                Console.Write(ex.Message);
                ProjectData.ClearProjectError();
            }
        }

        public bool checkSE(string monica) {
            bool result = false;
            try {
                string drsDir = "C:\\drs";
                RegistryKey registryKey = Registry.LocalMachine.OpenSubKey("Software\\jaltebex\\BRAINSファイル更新");
                if (registryKey != null) {
                    drsDir = Conversions.ToString(registryKey.GetValue("DrsDir"));
                }
                FileSystem.ChDrive(drsDir + "\\win3");
                FileSystem.ChDir(drsDir + "\\win3");
                RuntimeHelpers.GetObjectValue(Interaction.CreateObject("WScript.Shell", ""));
                object mnkDoc = RuntimeHelpers.GetObjectValue(Interaction.CreateObject("CSEMNK.CSEMnkDoc", ""));
                object[] arguments;
                bool[] copyBack;
                object cse = NewLateBinding.LateGet(mnkDoc, null, "GetReadOnlyCSE", arguments = new object[]
                {
                    monica
                }, null, null, copyBack = new bool[]
                {
                    true
                });
                if (copyBack[0]) {
                    monica = Conversions.ToString(RuntimeHelpers.GetObjectValue(arguments[0]));
                }
                // Success means only that GetReadOnlyCSE returned a non-null object; a throw
                // anywhere above leaves result false.
                if (RuntimeHelpers.GetObjectValue(cse) != null) {
                    result = true;
                }
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Console.Write(ex.Message);
                ProjectData.ClearProjectError();
            }

            return result;
        }

        /// <summary>
        /// Unpacks a packed visit value: the bits above the low byte count months from January
        /// 1985, and the low byte divided by 8 gives the day, 0 to 31. Zero means no date and
        /// returns an empty string.
        /// </summary>
        private string ChangeCvisitDate(long cvisit) {
            if (cvisit == 0L) {
                return "";
            }

            int year = 0;
            int month = 0;
            int day = 0;
            string text = "";
            try
            {
                // Example: 120952 / 256 = 472 months, 472 / 12 = 39 so year 2024, 472 % 12 = 4 so
                // month 5, and 120952 & 255 = 120, 120 / 8 = 15 so day 15.
                year = checked((int)Math.Ceiling((double)(cvisit / 256L / 12L + 1985L)));
                month = checked((int)Math.Ceiling((double)(cvisit / 256L % 12L + 1L)));
                day = checked((int)Math.Ceiling((double)((cvisit & 255L) / 8L)));
                // Packs the parts as 20240515, which the numeric format 0000/00/00 renders as
                // 2024/05/15; parsing throws when the day does not exist in that month, such as 31
                // April or day 0.
                double ymd = checked(year * 10000 + month * 100 + day);
                // The string is parsed, reformatted as yyyy/MM/dd, parsed again, then turned back
                // into text by the VB conversion rules, so the returned layout follows those
                // rules.
                text = Conversions.ToString(DateTime.Parse(DateTime.Parse(ymd.ToString("0000/00/00")).ToString("yyyy/MM/dd")));
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                // Error 13 is the VB type-mismatch code that a failed date parse reports; the day
                // is then clamped to the month's last day, the first of the month plus one month
                // minus one day, so 31 April 2024 becomes 30 April. Other errors return an empty
                // string.
                if (Information.Err().Number == 13)
                {
                    day = Conversions.ToInteger(Strings.Format(DateAndTime.DateAdd("d", -1.0, DateAndTime.DateAdd("m", 1.0, DateAndTime.DateSerial(year, month, 1))), "dd"));
                    double ymd = checked(year * 10000 + month * 100 + day);
                    text = Conversions.ToString(DateTime.Parse(DateTime.Parse(ymd.ToString("0000/00/00")).ToString("yyyy/MM/dd")));
                }
                ProjectData.ClearProjectError();
            }

            return text;
        }
    }
}
