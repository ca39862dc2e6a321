/*
 * Shows a borderless dialog listing entries built from Env.getSubkeys() and lets the user pick
 * one. Load raises the mLoad flag, and the first Activated event clears it and fills the grid
 * through showSubkey. Choosing a row with the button, a double-click or Enter copies the first
 * cell of that row into the static Form1.subkey and closes the form. Escape closes it without
 * writing anything.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace BRAINSファイル更新CDコピー
{
	public partial class selectHome : Form
	{
		//================================================================================
        //!	フィールド

		public bool mLoad = false;

        //================================================================================
        //!	コンストラクタ

		public selectHome()
		{
			// Creates the controls and wires the Load, Activated, key and click handlers that
			// drive the rest of the form.
			InitializeComponent();
		}

        //================================================================================
        //!	イベント関数

		//エンターキーを押すとビープが鳴るので、それを回避
		private void selectHome_KeyPress(object sender, KeyPressEventArgs e)
		{
			try
			{
	            if (e.KeyChar == (char)Keys.Enter)
	            {
	                e.Handled = true;
	            }
			}
			catch (Exception ex)
			{
				comfn.MessageBoxShow(ex.Message,".KeyPress()", true);
			}
		}

		//KeyDown
		private void selectHome_KeyDown(object sender, KeyEventArgs e)
		{
			try
			{
                // KeyPreview is on, so Escape reaches this handler even while the grid has focus.
                // Form1.subkey is left as it was.
                if (e.KeyCode == Keys.Escape)
                {
                    Close();
					Dispose();
                }
			}
			catch (Exception ex)
			{
				comfn.MessageBoxShow(ex.Message,".KeyDown()", true);
			}
		}



		//Load
		private void selectHome_Load(object sender, EventArgs e)
		{
			try
			{
				mLoad = true;
			}
			catch (Exception ex)
			{
				comfn.MessageBoxShow(ex.Message,".Load()", true);
			}
		}
		



		//アクティベート時
		private void selectHome_Activated(object sender, EventArgs e)
		{
			// Activated fires every time the form regains focus. The flag set in Load limits the
			// grid fill to the first activation.
			if (mLoad)
			{
				mLoad = false;
                //dgvSubkeyを描画
                showSubkey();
			}
		}
		

		//================================================================================
        //!	ファンクション

		//BRAINSファイル更新下のサブキー一覧表示
		private void showSubkey()
		{
			try
			{
				// Unbinding and clearing first means a repeat call starts from an empty grid.
				dgvSubkey.DataSource = null;
				dgvSubkey.Columns.Clear();
				dgvSubkey.Rows.Clear();
				
				string appKey = "BRAINSファイル更新";
				// The list is built only when this key exists under LocalMachine. Otherwise the
				// grid stays empty.
				if (Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\jaltebex\\" + appKey) != null)
				{
					int i = 0;
					RegEditSubkey[] subkeys = null;
					foreach (string subkey in Env.getSubkeys())
					{
						// The array grows by one slot per name. For example, three names resize it
						// to 1, then 2, then 3. With no names it stays null and the grid is not
						// bound.
						Array.Resize(ref subkeys, i+1);
						subkeys[i] = new RegEditSubkey(subkey);
						i++;
					}
					if (subkeys != null)
					{
						dgvSubkey.DataSource = subkeys;

						//表示しているだけのDataGridViewだからこの設定は影響ないはずだが、良く分からないのでいろいろ設定しておく。
				        dgvSubkey.ReadOnly = true;
				        dgvSubkey.AllowUserToAddRows = false;
				        dgvSubkey.MultiSelect = false;
				        dgvSubkey.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
				        dgvSubkey.RowHeadersVisible = false;	//行ヘッダ
				        dgvSubkey.ColumnHeadersVisible = false;	//列ヘッダ
				        dgvSubkey.ColumnHeadersHeight = 30;
				        dgvSubkey.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;	//列ヘッダの表示位置
						dgvSubkey.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;	//列ヘッダの高さ固定
						dgvSubkey.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;	//行ヘッダの幅固定
						dgvSubkey.AllowUserToResizeColumns = false;	//列の幅を変えられないように
						dgvSubkey.AllowUserToResizeRows = false;		//行の幅を変えられないように
				        dgvSubkey.DefaultCellStyle.Font = new Font("メイリオ", 12, FontStyle.Regular);
				        dgvSubkey.DefaultCellStyle.ForeColor = Color.White;
				        dgvSubkey.DefaultCellStyle.BackColor = Color.LightSlateGray;
				        dgvSubkey.DefaultCellStyle.SelectionBackColor = Color.IndianRed;

						dgvSubkey.Columns[0].Width = 440 - 95;

						// Preselecting the first row lets Enter or the button work without a click
						// first.
						dgvSubkey.Rows[0].Selected = true;
					}
				}
			}
			catch (Exception ex)
			{
				comfn.MessageBoxShow(ex.Message,".showSubkey()", true);
			}
		}



        //================================================================================
        //!	コントロール関数

		//選択ボタン
		private void btnSelect_Click(object sender, EventArgs e)
		{
			try
			{
				// With an empty grid there is no selected row, so the form stays open.
				if (dgvSubkey.SelectedRows.Count == 0) return;
				// Column 0 is the first column produced by binding the RegEditSubkey array.
				Form1.subkey = dgvSubkey[0,dgvSubkey.SelectedRows[0].Index].Value.ToString();
				Close();
				Dispose();
			}
			catch (Exception ex)
			{
				comfn.MessageBoxShow(ex.Message,".btnAddSubkey_Click()", true);
			}
		}

		//行選択
		private void dgvSubkey_DoubleClick(object sender, EventArgs e)
		{
			btnSelect_Click(sender,e);
		}

		//行選択
		private void dgvSubkey_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyData == Keys.Return)
			{
				// Marking the key handled keeps the grid from treating Enter as a move to the next
				// row.
				e.Handled = true;
				btnSelect_Click(sender,e);
			}
		}
	}
}
