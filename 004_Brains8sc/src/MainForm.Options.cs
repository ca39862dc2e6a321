/*
 * Handlers for the form's option checkboxes paint each option IndianRed while checked and black
 * otherwise, and the chkMdealNotUse handler also controls whether chkMdealCsvImportOnly can be
 * used. Dispose releases the components container before the base form.
 */
using System;
using System.IO.Compression;
using System.Drawing;

using System.Windows.Forms;

using System.Xml.XPath;
using System.Xml.Schema;


using System.DirectoryServices;

using System.Management;


namespace Brains8sc移行ツール
{
	public partial class MainForm : System.Windows.Forms.Form
	{
		private void chkMdealNotUse_CheckedChanged(object sender, System.EventArgs e)
		{
			chkMdealNotUse.ForeColor = Color.Black;
			if (chkMdealNotUse.Checked) {
				chkMdealNotUse.ForeColor = Color.IndianRed;
			}
			
			// Clearing and disabling first means every toggle of chkMdealNotUse leaves
			// chkMdealCsvImportOnly unchecked; it is enabled again only when chkMdealNotUse is off
			// and chkSchemaUpdateUseSQL8sbl is on.
			chkMdealCsvImportOnly.Checked = false;
			chkMdealCsvImportOnly.Enabled = false;
			
			if (!chkMdealNotUse.Checked && chkSchemaUpdateUseSQL8sbl.Checked) {
				//--Ｍｄｅａｌスキーマ適用 ＣＳＶファイルインポート のみ
				chkMdealCsvImportOnly.Checked = false;
				chkMdealCsvImportOnly.Enabled = true;
			}
		}
		
		private void chkMdealCsvImportOnly_CheckedChanged(object sender, System.EventArgs e)
		{
			chkMdealCsvImportOnly.ForeColor = Color.Black;
			if (chkMdealCsvImportOnly.Checked) {
				chkMdealCsvImportOnly.ForeColor = Color.IndianRed;
			}
		}
		
		private void chk8sblOracleSchemaUpdateOnly_CheckedChanged(object sender, System.EventArgs e)
		{
			chk8sblOracleSchemaUpdateOnly.ForeColor = Color.Black;
			if (chk8sblOracleSchemaUpdateOnly.Checked) {
				chk8sblOracleSchemaUpdateOnly.ForeColor = Color.IndianRed;
			}	
		}

		/// <summary>
		/// 使用されているすべてのリソースをクリーンアップします。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// components is disposed only when it is not null, and only when disposing is
				// true.
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
	}
}
