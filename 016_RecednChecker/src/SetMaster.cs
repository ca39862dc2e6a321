using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Xml.Serialization;

namespace RecednChecker
{
    // ------------------------------------------------------------------------
    // COM接続用のクラス
    // ------------------------------------------------------------------------

    // DLLレジスタ時にCOMへ登録が必要なクラスに付ける属性を設定
    // ClassInterface属性の引数をClassInterfaceType.Noneとしておくことで、
    // クラスの定義順を変えても、古いソフトから参照できなくなるという事態を防げる。

    /// <summary>
    /// COMに公開するクラス
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("DC430FB3-5644-4770-8262-6BD585717B55")]
    [ComVisible(true)]
    [AutomationProxy(false)]
    public class SetMaster : ISetMaster
    {
        /// <summary>
        /// COM登録用コンストラクタ
        /// </summary>
        public SetMaster()
        {
        }

        /// <summary>
        /// 画面表示
        /// </summary>
        public void DispWindow()
        {
        }
    }
}
