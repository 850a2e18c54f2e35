using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Net;
using System.Net.Sockets;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace 发送广播
{
	public class Form1 : Form
	{
		[AccessedThroughProperty("Button1")]
		private Button _Button1;

		[AccessedThroughProperty("TextBox1")]
		private TextBox _TextBox1;

		[STAThread]
		public static void Main()
		{
			Application.Run(new Form1());
		}

		public Form1()
		{
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		internal virtual TextBox TextBox1
		{
			get
			{
				return _TextBox1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_TextBox1 = value;
			}
		}

		internal virtual Button Button1
		{
			get
			{
				return _Button1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_Button1 != null)
				{
					_Button1.Click -= Button1_Click;
				}

				_Button1 = value;
				if (_Button1 != null)
				{
					_Button1.Click += Button1_Click;
				}
			}
		}

		//Required by the Windows Form Designer
		private IContainer components;

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			TextBox1 = new TextBox();
			Button1 = new Button();
			SuspendLayout();
			//TextBox1
			//
			TextBox1.AutoSize = false;
			TextBox1.Location = new Point(16, 8);
			TextBox1.Name = "TextBox1";
			TextBox1.Size = new Size(264, 168);
			TextBox1.TabIndex = 0;
			TextBox1.Text = "";
			//
			//Button1
			//
			Button1.Location = new Point(104, 192);
			Button1.Name = "Button1";
			Button1.Size = new Size(80, 32);
			Button1.TabIndex = 1;
			Button1.Text = "发送广播";
			//
			//Form1
			//
			AutoScaleBaseSize = new Size(5, 13);
			ClientSize = new Size(292, 238);
			Controls.Add(Button1);
			Controls.Add(TextBox1);
			Name = "Form1";
			Text = "发送广播";
			ResumeLayout(false);
		}

		private void Button1_Click(object sender, EventArgs e)
		{
			byte[] sendBytes = new byte[201];
			int intPort = 8080;
			int intReceivePort = 3128;

			IPAddress ipaddress = IPAddress.Parse(System.Configuration.ConfigurationManager.AppSettings["Address"]);
			IPEndPoint iep1 = new IPEndPoint(ipaddress, intPort);
			IPEndPoint iep2 = new IPEndPoint(ipaddress, intReceivePort);

			UdpClient udpc = null;
			UdpClient udpsend = null;

			try
			{
				// Binds the receiving socket to local port 3128 on this address; the constructor
				// throws if the address is not local or the port is in use, and the catch below
				// reports it.
				udpc = new UdpClient(iep2);
				udpsend = new UdpClient(iep1);

				// UTF-8 keeps Chinese text as typed. The 201-byte buffer is replaced here, so it
				// places no limit on length.
				sendBytes = Encoding.UTF8.GetBytes(TextBox1.Text.ToUpper());

				// Sends to iep2, the port this form itself listens on.
				udpsend.Send(sendBytes, sendBytes.Length, iep2);
				// Blocks the UI thread until any datagram arrives on port 3128, and the form stays
				// frozen with no timeout. The reply is discarded, and iep1 is overwritten with the
				// sender's endpoint.
				udpc.Receive(ref iep1);
				Interaction.MsgBox("发送成功！消息：\r\n" + TextBox1.Text, MsgBoxStyle.OkOnly, null);

			}
			catch(Exception)
			{
				Interaction.MsgBox("发送错误!", MsgBoxStyle.OkOnly, null);
			}

			// The sockets that were opened are released, even after a failure caught above.
			udpsend?.Close();
			udpc?.Close();
		}
	}
}
