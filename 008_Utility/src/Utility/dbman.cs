/*
 * Opens ADO connections through the DBMAN OLE DB provider and scans the kusuri__dbf table for the
 * first row whose ku_name contains a given text. StartDbman sets the process-wide current
 * directory to _drsWin3 before opening, which affects relative paths anywhere in the process;
 * EndDbman sets it again and closes the connection. getKusuri pairs these two around its query.
 * Each construction of dbman stores a new connection in the static _cnDbman shared by all
 * instances.
 */
namespace Utility {
    using ADODB;
    using System;
    using System.Text;
    using System.Windows.Forms;
    using Microsoft.VisualBasic;

    internal class dbman {
        public dbman() {
            _cnDbman = StartDbman();
        }

        // c:\drs\win3\ in full, taken once: the same on Windows, and on Mono (where a drive path
        // is relative) the folder under the starting folder, which the second change would miss.
        private static readonly string _drsWin3 = System.IO.Path.GetFullPath(@"c:\drs\win3\");

        /// <summary>
        /// DBMAN連結試験用
        /// </summary>
        /// <returns></returns>
        public static ADODB.Connection StartDbman() {
            ADODB.Connection cn = null;
            try {
                System.Environment.CurrentDirectory = _drsWin3;
                cn = new ADODB.Connection();
                cn.CursorLocation = CursorLocationEnum.adUseServer;
                cn.Open("Provider=OledbprovForDBMAN.OledbprovForDBMAN.1;");
            } catch (Exception ex) {
                throw;
            }

            return cn;
        }

        /// <summary>
        /// DBMAN連結試験解除用
        /// </summary>
        /// <param name="cn"></param>
        /// <returns></returns>
        public static bool EndDbman(ADODB.Connection cn) {
            try {
                System.Environment.CurrentDirectory = _drsWin3;
            } catch (Exception ex) {
                throw;
            } finally {
                //処理的に後に本処理を実行
                if (cn != null) {
                    // The close runs in finally, so the connection is closed even if setting the
                    // directory throws; setting cn to null affects only this local copy.
                    cn.Close();
                    cn = null;
                }
            }
            return true;
        }

        /// <summary>
        /// 器材・薬剤の取得
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public static kusuri getKusuri(string name) {
            // Converting to full-width with the Japanese locale (1041) puts the search text in the
            // same width as the converted names below, so half-width ABC matches full-width ＡＢＣ.
            name = Strings.StrConv(name, Microsoft.VisualBasic.VbStrConv.Wide, 1041);
            dbman.kusuri found = null;
            StringBuilder strSql = new StringBuilder();

            ADODB.Connection cn = StartDbman();

            try {
                ADODB.Recordset rs = null;

                rs = new ADODB.Recordset();

                strSql.Length = 0;
                strSql.Append("select * ");
                strSql.Append("from kusuri__dbf ");
                strSql.Append("where KU_ID <> 0x96 ");
                strSql.Append("order by KU_ID, KU_NCODE");
                rs.Open(strSql.ToString(), cn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);

                 // Rows are read on the client side until the first match; ordering by KU_ID then
                 // KU_NCODE decides which row wins, and Contains compares case-sensitively.
                 while(!rs.EOF) {
                    string kuName = rs.Fields["ku_name"].Value.ToString().Trim();
                    kuName = Strings.StrConv(kuName, VbStrConv.Wide, 1041);
                    if (kuName.Contains(name)) {
                        found =  new kusuri();
                        found.id = comfn.HexToDec(rs.Fields["ku_id"].Value.ToString());
                        found.ncode = (int)comfn.ToNumber(rs.Fields["ku_ncode"].Value.ToString());
                        break;
                    }
                    rs.MoveNext();
                }
                rs.Close();
                rs = null;
            } catch (Exception ex) {
                throw;
            } finally {
                // finally closes the connection whether or not the scan throws.
                EndDbman(cn);
            }
            // Null when no name contains the text.
            return found;
        }

        public static ADODB.Connection _cnDbman;

        public class kusuri {
            public int id = 0;
            public  int ncode = 0;
        }
    }
}
