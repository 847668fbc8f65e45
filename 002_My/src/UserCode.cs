/*
 * Static click handlers for ribbon buttons. Each takes a RibbonButtonEventArgs that it never reads
 * and passes the work to the Foxtable host. The handlers follow a few patterns: forwarding to the
 * built-in Syscmd sort, filter, table and project commands; pointing GlobalProperties.MainTable at
 * a table picked by name and often opening a form picked by name; adding a dated row before a form
 * opens; building a grouped statistics table; and copying the project's Access database to a
 * backup file the user chooses. No state is kept between calls, and everything shared is reached
 * through GlobalProperties.
 */
using System;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using Foxtable;
using Foxtable.Generic;
using Foxtable.Printing;

[StandardModule]
[OptionText]
public sealed class UserCode
{
	/// <summary>
	/// Many handlers here are identical one-line forwards to the same Syscmd command, so editing
	/// one leaves its twins behaving as before.
	/// </summary>
	public static void Click_08b4de18(RibbonButtonEventArgs e)
	{
		Syscmd.Sort.Descending();
	}

	public static void Click_0c49d902(RibbonButtonEventArgs e)
	{
		// The main table is switched first and the form is opened second. Tables and forms are
		// looked up by name, so the names must match the project exactly.
		GlobalProperties.MainTable = GlobalProperties.Tables["商品资料"];
		GlobalProperties.Forms["库存提醒"].Open();
	}

	public static void Click_0e269924(RibbonButtonEventArgs e)
	{
		// AddNew returns the newly added row, and its 充值日期 cell is filled with today's date
		// (midnight) before the 积分兑换 form opens.
		GlobalProperties.Tables["会员充值"].AddNew()["充值日期"] = DateAndTime.Today;
		GlobalProperties.Forms["积分兑换"].Open();
	}

	public static void Click_0f7195f5(RibbonButtonEventArgs e)
	{
		Syscmd.Sort.Ascending();
	}

	public static void Click_0fa98211(RibbonButtonEventArgs e)
	{
		GlobalProperties.MainTable = GlobalProperties.Tables["入库信息"];
	}

	public static void Click_119b2cee(RibbonButtonEventArgs e)
	{
		GlobalProperties.Forms["窗口1"].Open();
	}

	public static void Click_1a9ad8c2(RibbonButtonEventArgs e)
	{
		// yyyyMMdd gives eight digits and HHmmss gives six, so the suggested file name is eight
		// digits, a hyphen, six digits and .mdb.
		string date = Strings.Format(DateTime.Today, "yyyyMMdd");
		string time = Strings.Format(DateTime.Now, "HHmmss");
		SaveFileDialog saveFileDialog = new SaveFileDialog();
		saveFileDialog.Filter = "Access文件|*.mdb";
		// The copy source is always HY.mdb in the project folder, whatever table is current.
		string path = GlobalProperties.ProjectPath + "HY.mdb";
		saveFileDialog.FileName = "\\" + date + "-" + time + ".mdb";
		// Nothing is copied unless the dialog returns OK, so cancelling leaves no file behind.
		if (saveFileDialog.ShowDialog() == DialogResult.OK)
		{
			string fileName = saveFileDialog.FileName;
			// The true argument overwrites an existing file at the chosen path. Copy errors are
			// not caught here, so the success message shows only after a copy that did not throw.
			GlobalProperties.FileSys.CopyFile(path, fileName, true);
			MessageBox.Show("备份数据保存成功!" + fileName);
		}
	}

	public static void Click_1d09d9fa(RibbonButtonEventArgs e)
	{
		Syscmd.Filter.Between();
	}

	public static void Click_1e37b598(RibbonButtonEventArgs e)
	{
		GlobalProperties.MainTable = GlobalProperties.Tables["会员信息"];
		GlobalProperties.Forms["会员管理"].Open();
	}

	public static void Click_2a1d37ad(RibbonButtonEventArgs e)
	{
		Syscmd.Sort.Descending();
	}

	public static void Click_2b0962eb(RibbonButtonEventArgs e)
	{
		Syscmd.Filter.Equal(false);
	}

	public static void Click_2fd50ace(RibbonButtonEventArgs e)
	{
		Syscmd.Sort.UnSort();
	}

	public static void Click_3873e607(RibbonButtonEventArgs e)
	{
		Syscmd.Filter.Contains();
	}

	public static void Click_3bb7da6e(RibbonButtonEventArgs e)
	{
		GlobalProperties.Forms["系统注册"].Open();
	}

	public static void Click_3ccbe6c9(RibbonButtonEventArgs e)
	{
		Syscmd.Filter.Equal(false);
	}

	public static void Click_3e721024(RibbonButtonEventArgs e)
	{
		GlobalProperties.MainTable = GlobalProperties.Tables["商品资料"];
		GlobalProperties.Forms["商品资料"].Open();
	}

	public static void Click_45572a2c(RibbonButtonEventArgs e)
	{
		// Sort-and-filter, subtotal mode and similar table toggles act on whatever table is
		// current at the moment of the click.
		Syscmd.Table.ToggleSortAndFilter();
	}

	public static void Click_49b41b2e(RibbonButtonEventArgs e)
	{
		Syscmd.Filter.EndsWith();
	}

	public static void Click_4b1f12ce(RibbonButtonEventArgs e)
	{
		Syscmd.Project.SwitchUser();
	}

	public static void Click_4deba24d(RibbonButtonEventArgs e)
	{
		GlobalProperties.MainTable = GlobalProperties.Tables["会员卡信息"];
		GlobalProperties.Forms["会员卡信息"].Open();
	}

	public static void Click_50833733(RibbonButtonEventArgs e)
	{
		Syscmd.Filter.StartsWith();
	}

	public static void Click_5ea95f2d(RibbonButtonEventArgs e)
	{
		// Initialize, SwitchUser, Users, Save and Exit are the project-level commands, each
		// forwarded unchanged.
		Syscmd.Project.Initialize();
	}

	public static void Click_6eeac9ba(RibbonButtonEventArgs e)
	{
		Syscmd.Sort.UnSort();
	}

	public static void Click_846c76f5(RibbonButtonEventArgs e)
	{
		Syscmd.Project.Exit();
	}

	public static void Click_85d58d4e(RibbonButtonEventArgs e)
	{
		Syscmd.Sort.Ascending();
	}

	public static void Click_8cd98f46(RibbonButtonEventArgs e)
	{
		GlobalProperties.MainTable = GlobalProperties.Tables["出库信息"];
	}

	public static void Click_8d308a69(RibbonButtonEventArgs e)
	{
		Syscmd.Table.ToggleSubtotalMode();
	}

	public static void Click_95b231f7(RibbonButtonEventArgs e)
	{
		// The grouped table is named 日常销售统计 and is built from the 客户消费 data table. Rows are
		// grouped by 导购员 and then by the month of 消费日期.
		GroupTableBuilder groupTableBuilder = new GroupTableBuilder("日常销售统计", GlobalProperties.DataTables["客户消费"]);
		groupTableBuilder.Groups.AddDef("导购员");
		groupTableBuilder.Groups.AddDef("消费日期", "月");
		// The three price columns are summed per group; the true flag is passed to each total
		// definition.
		groupTableBuilder.Totals.AddDef("价格合计", true);
		groupTableBuilder.Totals.AddDef("会员价合计", true);
		groupTableBuilder.Totals.AddDef("打折后合计", true);
		// Share-of-group, same-period growth and period-over-period growth are switched on, and
		// all three must be set before Build runs.
		groupTableBuilder.GroupProportion = true;
		groupTableBuilder.SamePeriodGrowth = true;
		groupTableBuilder.CircleGrowth = true;
		groupTableBuilder.Build();
		// This lookup comes after Build and uses the name given to the builder above.
		GlobalProperties.MainTable = GlobalProperties.Tables["日常销售统计"];
	}

	public static void Click_979b4984(RibbonButtonEventArgs e)
	{
		Syscmd.Filter.EndsWith();
	}

	public static void Click_97e3a9d0(RibbonButtonEventArgs e)
	{
		Syscmd.Filter.Between();
	}

	public static void Click_99179a21(RibbonButtonEventArgs e)
	{
		Syscmd.Filter.Equal(false);
	}

	public static void Click_9ae404e1(RibbonButtonEventArgs e)
	{
		GlobalProperties.MainTable = GlobalProperties.Tables["客户消费"];
		GlobalProperties.Forms["销售前台"].Open();
	}

	public static void Click_9b109405(RibbonButtonEventArgs e)
	{
		Syscmd.Sort.Descending();
	}

	public static void Click_a91c8d2f(RibbonButtonEventArgs e)
	{
		GlobalProperties.MainTable = GlobalProperties.Tables["会员充值"];
	}

	public static void Click_a9aeddb0(RibbonButtonEventArgs e)
	{
		GlobalProperties.MainTable = GlobalProperties.Tables["员工信息"];
		GlobalProperties.Forms["员工信息"].Open();
	}

	public static void Click_b43b93df(RibbonButtonEventArgs e)
	{
		Syscmd.Sort.Ascending();
	}

	public static void Click_b8cbf69e(RibbonButtonEventArgs e)
	{
		// Same pattern as the 积分兑换 handler, but this one opens the 会员充值 form and keeps the new row
		// in a local.
		Row row = GlobalProperties.Tables["会员充值"].AddNew();
		row["充值日期"] = DateAndTime.Today;
		GlobalProperties.Forms["会员充值"].Open();
	}

	public static void Click_c2fb6a94(RibbonButtonEventArgs e)
	{
		Syscmd.Project.Save();
	}

	public static void Click_c9b061c0(RibbonButtonEventArgs e)
	{
		Syscmd.Filter.Contains();
	}

	public static void Click_d1716179(RibbonButtonEventArgs e)
	{
		GlobalProperties.MainTable = GlobalProperties.Tables["供应商信息"];
		GlobalProperties.Forms["供应商信息"].Open();
	}

	public static void Click_db79d034(RibbonButtonEventArgs e)
	{
		Syscmd.Filter.Contains();
	}

	public static void Click_dce93d2f(RibbonButtonEventArgs e)
	{
		GlobalProperties.MainTable = GlobalProperties.Tables["会员信息"];
		GlobalProperties.Forms["生日提醒"].Open();
	}

	public static void Click_de1ed4ad(RibbonButtonEventArgs e)
	{
		Syscmd.Table.ToggleSortAndFilter();
	}

	public static void Click_de9b59b5(RibbonButtonEventArgs e)
	{
		// Some handlers only switch the main table and open no form, as here for 员工工资.
		GlobalProperties.MainTable = GlobalProperties.Tables["员工工资"];
	}

	public static void Click_e2fe152e(RibbonButtonEventArgs e)
	{
		Syscmd.Project.Users();
	}

	public static void Click_e8cb334e(RibbonButtonEventArgs e)
	{
		Syscmd.Filter.EndsWith();
	}

	public static void Click_ebc73589(RibbonButtonEventArgs e)
	{
		Syscmd.Table.ToggleSortAndFilter();
	}

	public static void Click_ed2240f5(RibbonButtonEventArgs e)
	{
		Syscmd.Sort.UnSort();
	}

	public static void Click_ee92ae13(RibbonButtonEventArgs e)
	{
		Syscmd.Filter.StartsWith();
	}

	public static void Click_f324e15e(RibbonButtonEventArgs e)
	{
		Syscmd.Filter.StartsWith();
	}

	public static void Click_ff32210a(RibbonButtonEventArgs e)
	{
		// Between, like the other Filter commands, is called with no arguments and works on the
		// current table's selection.
		Syscmd.Filter.Between();
	}
}
