using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using Xunit;

namespace 发送广播
{
	public class Form1Tests
	{
		static string Send(string message)
		{
			string text = null;
			Form1 form = new Form1();
			form.Controls["TextBox1"].Text = message;
			Timer timer = new Timer { Interval = 100 };
			timer.Tick += (sender, e) =>
			{
				foreach (Form box in Application.OpenForms.Cast<Form>().Where(open => !(open is Form1) && open.Visible).ToList())
				{
					text = "" + box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(box);
					box.Close();
				}
			};
			// The click returns once its message box is closed.
			form.Shown += (sender, e) =>
			{
				timer.Start();
				((Button)form.Controls["Button1"]).PerformClick();
				timer.Stop();
				form.Close();
			};
			Application.Run(form);
			return text;
		}

		// Mono reuses addresses by default; an exclusive bind fails while any other socket holds the port.
		static Socket Bind(int port)
		{
			Socket socket = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp) { ExclusiveAddressUse = true };
			socket.Bind(new IPEndPoint(IPAddress.Loopback, port));
			return socket;
		}

		[Fact]
		public void SendingShowsTheSuccessBox()
		{
			// A raw socket sees the datagram that the form sends to itself: IP header, UDP header, then the message.
			using (Socket capture = new Socket(AddressFamily.InterNetwork, SocketType.Raw, ProtocolType.Udp))
			{
				capture.Bind(new IPEndPoint(IPAddress.Loopback, 0));
				capture.ReceiveTimeout = 5000;
				Assert.Equal("发送成功！消息：\r\nHello 你好", Send("Hello 你好"));
				byte[] packet = new byte[1500];
				int length;
				do length = capture.Receive(packet); while (packet[22] * 256 + packet[23] != 3128);
				Assert.Equal("HELLO 你好", Encoding.UTF8.GetString(packet, 28, length - 28));
			}
		}

		[Fact]
		public void PortInUseShowsTheErrorAndReleasesTheOtherSocket()
		{
			using (Bind(8080))
			{
				Assert.Equal("发送错误!", Send("Hello 1"));
			}
			Bind(3128).Close();
		}
	}
}
