using System.Windows.Forms;
using NUnit.Framework;
using Sage.AOF;

namespace Sage.Windows.Forms.Shared.Tests
{
	/// <summary>
	/// The dynamic tooltip agent shows a control's full text as its tip only while the text is
	/// wider than the control, and follows later text changes.
	/// </summary>
	[TestFixture]
	public class DynamicToolTipAgentTests
	{
		[Test]
		public void TipShowsOnlyTextTooWideForItsControl()
		{
			Form form = new Form();
			TextBox box = new TextBox();
			box.Width = 60;
			box.Text = "A description far too long for this narrow box";
			form.Controls.Add(box);
			DynamicToolTipAgent agent = new DynamicToolTipAgent();
			agent.ParentControl = form;
			agent.GetEnableDynamicTooltip(box);
			agent.Activate(new WorkingSet());
			Assert.AreEqual(box.Text, agent.ToolTipControl.GetToolTip(box));

			box.Text = "Ok";
			Assert.AreEqual(string.Empty, agent.ToolTipControl.GetToolTip(box));
			form.Dispose();
		}
	}
}
