using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace 发送广播
{
	public class Form1Tests
	{
		[Fact]
		public void SendingShowsTheSuccessBox()
		{
			string text = null;
			Form1 form = new Form1();
			form.Controls["TextBox1"].Text = "Hello 1";
			Timer timer = new Timer { Interval = 100 };
			timer.Tick += (sender, e) =>
			{
				if (text != null && Application.OpenForms.Count == 1) form.Close();
				foreach (Form box in Application.OpenForms.Cast<Form>().ToList())
				{
					if (box == form) continue;
					text = "" + box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(box);
					box.Close();
				}
			};
			form.Shown += (sender, e) =>
			{
				timer.Start();
				((Button)form.Controls["Button1"]).PerformClick();
			};
			Application.Run(form);
			Assert.Equal("发送成功！消息：\r\nHello 1", text);
		}
	}
}
