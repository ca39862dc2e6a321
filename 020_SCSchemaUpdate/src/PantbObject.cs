/*
 * Drives a COM component late-bound through its ProgID. Each wrapper method looks up its member by
 * name with reflection at call time and casts the result to short, int or string, so a missing
 * member or a wrong return type shows up only at run time. One component instance lives per
 * wrapper, and Dispose releases it. The static helpers work on comma-separated field text in which
 * each entry is a name, two more space-separated tokens, then the value. GetFieldValue reads one
 * value; the MakeStringForSetFields methods drop the two middle tokens to build text for
 * SetFields.
 */
using System;
using System.Linq;
using System.Text;
using System.Reflection;
using System.Runtime.InteropServices;

namespace SCSchemaUpdate
{
    public class PantbObject : IDisposable
    {
        private object pantb;
        private Type tPantb;

        /// <summary>
        /// GetTypeFromProgID returns null when the ProgID is not registered, and CreateInstance
        /// then throws, so construction fails instead of yielding a wrapper with no object.
        /// </summary>
        public PantbObject()
        {
            tPantb = Type.GetTypeFromProgID("pantb32.CPantbCtrl");
            pantb = Activator.CreateInstance(tPantb);
        }

        public short OpenDB(string tablename, string indexnames)
        {
            return (short)tPantb.InvokeMember("OpenDB", BindingFlags.InvokeMethod, null, pantb, new string[] { tablename, indexnames });
        }
        public short AttachIndex(string indexname)
        {
            return (short)tPantb.InvokeMember("AttachIndex", BindingFlags.InvokeMethod, null, pantb, new string[] { indexname });
        }
        public short Select(short mode)
        {
            // The mode is boxed in an object array so it reaches the component as a short, unlike
            // the string-only calls that pass a string array.
            return (short)tPantb.InvokeMember("Select", BindingFlags.InvokeMethod, null, pantb, new object[] { mode });
        }
        public short MoveTop()
        {
            return (short)tPantb.InvokeMember("MoveTop", BindingFlags.InvokeMethod, null, pantb, null);
        }
        public short MoveNext()
        {
            return (short)tPantb.InvokeMember("MoveNext", BindingFlags.InvokeMethod, null, pantb, null);
        }
        public string GetFields()
        {
            return (string)tPantb.InvokeMember("GetFields", BindingFlags.InvokeMethod, null, pantb, null);
        }
        public string GetFieldInfo()
        {
            return (string)tPantb.InvokeMember("GetFieldInfo", BindingFlags.InvokeMethod, null, pantb, null);
        }
        public short SetFields(string dataString)
        {
            return (short)tPantb.InvokeMember("SetFields", BindingFlags.InvokeMethod, null, pantb, new string[] { dataString });
        }
        public short StoreToDB(short mode)
        {
            return (short)tPantb.InvokeMember("StoreToDB", BindingFlags.InvokeMethod, null, pantb, new object[] { mode });
        }
        public short CloseDB()
        {
            return (short)tPantb.InvokeMember("CloseDB", BindingFlags.InvokeMethod, null, pantb, null);
        }
        public short DeleteObject()
        {
            return (short)tPantb.InvokeMember("DeleteObject", BindingFlags.InvokeMethod, null, pantb, null);
        }
        public short SetKeyValueAndKeyLength(string keyValue, short keyLength)
        {
            return (short)tPantb.InvokeMember("SetKeyValueAndKeyLength", BindingFlags.InvokeMethod, null, pantb, new object[] { keyValue, keyLength });
        }
        public short Zap()
        {
            return (short)tPantb.InvokeMember("Zap", BindingFlags.InvokeMethod, null, pantb, null);
        }

        public int GetRecordNumInTable()
        {
            return (int)tPantb.InvokeMember("GetRecordNumInTable", BindingFlags.InvokeMethod, null, pantb, null);
        }
        /// <summary>
        /// This member is a property, not a method, so it is set with SetProperty and nothing is
        /// returned.
        /// </summary>
        public void SetfReadDeletedRecord(bool value)
        {
            tPantb.InvokeMember("fReadDeletedRecord", BindingFlags.SetProperty, null, pantb, new object[] { value });
        }

        public short CreateTable2(string szDbfName, string szFieldData)
        {
            return (short)tPantb.InvokeMember("CreateTable2", BindingFlags.InvokeMethod, null, pantb, new string[] { szDbfName, szFieldData });
        }
        public short Add()
        {
            return (short)tPantb.InvokeMember("Add", BindingFlags.InvokeMethod, null, pantb, null);
        }
        public short CreateIndexEx(string szNdxName, string szFieldNames, string command)
        {
            return (short)tPantb.InvokeMember("CreateIndexEx", BindingFlags.InvokeMethod, null, pantb, new string[] { szNdxName, szFieldNames, command });
        }

        #region GetM16ReadBuf
        /// <summary>
        /// Returns the component's value as a plain int; this wrapper reads no memory through it.
        /// </summary>
        public int GetM16ReadBuf()
        {
            return (int)tPantb.InvokeMember("GetM16ReadBuf", BindingFlags.InvokeMethod, null, pantb, null);
        }
        public short SetM16ReadBuf(int in_ptr)
        {
            return (short)tPantb.InvokeMember("SetM16ReadBuf", BindingFlags.InvokeMethod, null, pantb, new object[] { in_ptr });
        }
        #endregion

        /// <summary>
        /// Releases this wrapper's hold on the component, so no further calls should go through it.
        /// </summary>
        public void Dispose()
        {
            Marshal.ReleaseComObject(pantb);
        }

        /// <summary>
        /// フィールドデータを取り出す
        /// パラメータのform　に同じ名前があると、先に出現するものが取得できるが、正しくはない
        /// </summary>
        /// <param name="fieldName">フィールド名</param>
        /// <param name="fields">GetFields()で取得したデータ</param>
        /// <returns>フィールドの値</returns>
        public static string GetFieldValue(string fieldName, ref string fields)
        {
            string[] fieldsArr = fields.Split(',');
            foreach (string field in fieldsArr)
            {
                // The name must be followed by a space, so a request for "AB" does not match an
                // entry for "ABC".
                if (field.StartsWith(fieldName) && field[fieldName.Length] == ' ')
                {
                    string ret = null;

                    // Tokens from index 3 onward form the value and are rejoined with single
                    // spaces; empty tokens from doubled spaces are rejoined too, so the value's
                    // own spacing survives. Example: "NAME C 10 foo bar" gives "foo bar".
                    string[] fieldArr = field.Split(' ');
                    for (int i = 3; i < fieldArr.Length; i++)
                    {
                        ret += fieldArr[i] + ' ';
                    }

                    // Drops the single trailing space that the loop added.
                    ret = ret.Substring(0, ret.Length - 1);

                    return ret;
                }
            }

            return null;
        }

        /// <summary>
        /// SetFieldsメソッドに渡すデータを作成する
        /// 
        /// </summary>
        /// <param name="fields">GerFields()で取得したデータ</param>
        /// <returns>SetFieldsメソッドに渡すデータ</returns>
        public static string MakeStringForSetFields_old(ref string fields)
        {
            // Works on a copy and cuts text out in place. Each pass removes from the first space
            // after curPos up to the third space, leaving "name value", so "A C 10 x,B N 3 5"
            // becomes "A x,B 5". The quote checks move curPos past a quoted value so that a comma
            // inside quotes does not end the entry. A trailing comma is trimmed once no space
            // remains.
            string retFields = fields;

            int curPos = 0;
            while (curPos != -1)
            {
                int chPos = retFields.IndexOf(" ", curPos);
                if (chPos == -1)
                {
                    if (retFields.EndsWith(","))
                    {
                        retFields = retFields.TrimEnd(',');
                    }
                    break;
                }

                int ch2Pos = retFields.IndexOf(" ", chPos + 1);
                int ch3Pos = retFields.IndexOf(" ", ch2Pos + 1);

                retFields = retFields.Substring(0, chPos) + retFields.Substring(ch3Pos);

                int qPos = retFields.IndexOf("\"", curPos + 1);
                curPos = retFields.IndexOf(",", curPos + 1);
                if (qPos != -1 && qPos < curPos)
                {
                    if (qPos + 1 == curPos && qPos != chPos + 1)
                    {
                        qPos = chPos + 1;
                    }
                    int qPos1 = retFields.IndexOf("\"", qPos + 1);
                    curPos = retFields.IndexOf(",", qPos1 + 1);
                }
            }
            return retFields;
        }

        /// <summary>
        /// Builds the same "name value" text as MakeStringForSetFields_old but appends pieces to a
        /// StringBuilder instead of rebuilding the string on every pass, and hands the result back
        /// through retFields. After the first entry, curPos sits on the comma that ended the
        /// previous entry, so it is stepped past that comma first.
        /// </summary>
        public static void MakeStringForSetFields(ref string fields, ref string retFields)
        {
            StringBuilder sb = new StringBuilder(fields.Length);

            int curPos = 0;
            while (curPos != -1)
            {
                if (curPos != 0)
                {
                    curPos++;
                }
                int chPos = fields.IndexOf(" ", curPos);
                if (chPos == -1)
                {
                    break;
                }

                int ch2Pos = fields.IndexOf(" ", chPos + 1);
                int ch3Pos = fields.IndexOf(" ", ch2Pos + 1);

                sb.Append(fields.Substring(curPos, chPos - curPos));

                // When a double quote comes before the next comma, the entry ends at the first
                // comma after the following quote. Example: for 'A C 5 "x,y",B N 3 1' the first
                // pass appends "A", finds the quote at 6 and a comma at 8, moves on to the quote
                // at 10 and the comma at 11, and appends ' "x,y",'. The second pass appends "B"
                // and " 1", giving 'A "x,y",B 1'.
                int qPos = fields.IndexOf("\"", curPos + 1);
                curPos = fields.IndexOf(",", curPos + 1);
                if (qPos != -1 && qPos < curPos)
                {
                    if (qPos + 1 == curPos && qPos != chPos + 1)
                    {
                        qPos = chPos + 1;
                    }
                    int qPos1 = fields.IndexOf("\"", qPos + 1);
                    curPos = fields.IndexOf(",", qPos1 + 1);
                }

                if (curPos != -1)
                {
                    // ch3Pos is the space just before the value, so that space stays as the
                    // separator between name and value.
                    sb.Append(fields.Substring(ch3Pos, curPos - ch3Pos));
                    sb.Append(",");
                }
                else
                {
                    // For the last entry, the rest of the string is its value and no comma is
                    // added.
                    sb.Append(fields.Substring(ch3Pos));
                }
            }
            retFields = sb.ToString();
        }

        /// <summary>
        /// After the plain conversion, right-aligns the value of each entry whose second token is
        /// "I". The first character of the third token picks the width: "2" gives 5, "3" gives 8,
        /// and anything else gives 0, which leaves the value unchanged. string.Format pads on the
        /// left with spaces and never shortens a longer value.
        /// </summary>
        public static string MakeStringForSetFields_Template(ref string fields)
        {
            string retFields = null;

            MakeStringForSetFields(ref fields, ref retFields);
            
            for (int fPos = fields.IndexOf("I "); fPos != -1; fPos = fields.IndexOf("I ", fPos + 1))
            {
                int commaPos = fields.LastIndexOf(",", fPos);
                // Skips an "I " that is not directly after the first space following the previous
                // comma. For the first entry the comma position is -1, so the search starts at 0.
                if (fields.IndexOf(" ", commaPos + 1) != fPos - 1) continue;
                string fieldName = fields.Substring(commaPos + 1, fPos - 1 - commaPos - 1);
                string fieldInfo = fields.Substring(fPos + 2, 1);
                int fieldLen = 0;
                if (fieldInfo == "2")
                {
                    fieldLen = 5;
                }
                else if (fieldInfo == "3")
                {
                    fieldLen = 8;
                }

                // Names missing from the converted text are skipped. Example: fields "N I 2 7"
                // become "N 7"; the name is found at 0 and the value "7" starts at 2. Padded to
                // width 5, it gives "N     7".
                int fldScoringPos = retFields.IndexOf(fieldName + " ");
                if (fldScoringPos == -1) continue;
                int valPos = fldScoringPos + fieldName.Length + 1;
                int comma = retFields.IndexOf(",", fldScoringPos);
                if (comma == -1)
                {
                    string fldValue = retFields.Substring(valPos);
                    string formatStr = "{0, " + fieldLen + "}";
                    fldValue = string.Format(formatStr, fldValue);
                    retFields = retFields.Substring(0, valPos) + fldValue;
                }
                else
                {
                    string fldValue = retFields.Substring(valPos, comma - valPos);
                    string formatStr = "{0, " + fieldLen + "}";
                    fldValue = string.Format(formatStr, fldValue);
                    retFields = retFields.Substring(0, valPos) + fldValue + retFields.Substring(comma);
                }
            }

            return retFields;
        }
    }
}
