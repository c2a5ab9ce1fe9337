// Stand-in for the forecast server that b4p.cs downloads from, which can't be reached here: a small HTTP server
// on 127.0.0.1 that answers GET /xml/<ID>/ru with the forecast file <ID>.xml of its folder, and 404 for an ID it
// holds none for. The program reaches it as its proxy (http_proxy), so the request line carries the absolute URL.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace Stubs
{
	public class ForecastServer
	{
		private TcpListener listener;
		private string folder;

		public ForecastServer(int port, string folder)
		{
			this.folder = folder;
			listener = new TcpListener(IPAddress.Loopback, port);
			listener.Start();
			new Thread(Serve) { IsBackground = true }.Start();
		}

		public int Port
		{
			get { return ((IPEndPoint)listener.LocalEndpoint).Port; }
		}

		public void Stop()
		{
			listener.Stop();
		}

		private void Serve()
		{
			try
			{
				while (true)
				{
					using (TcpClient client = listener.AcceptTcpClient())
					{
						Answer(client.GetStream());
					}
				}
			}
			catch (SocketException)
			{
				// the listener was stopped
			}
		}

		private void Answer(NetworkStream stream)
		{
			StreamReader reader = new StreamReader(stream, Encoding.ASCII);
			string requestLine = reader.ReadLine() ?? "";
			while (!string.IsNullOrEmpty(reader.ReadLine()))
			{
				// the headers are not needed
			}
			// Through a proxy the target is the absolute URL, from which only the path counts.
			Match m = Regex.Match(requestLine, @"^GET (http://[^/]+)?/xml/(\w+)/ru HTTP/");
			string file = Path.Combine(folder, m.Groups[2].Value + ".xml");
			bool found = m.Success && File.Exists(file);
			byte[] body = found ? File.ReadAllBytes(file) : Encoding.ASCII.GetBytes("No forecast for this point");
			byte[] head = Encoding.ASCII.GetBytes("HTTP/1.1 " + (found ? "200 OK" : "404 Not Found") + "\r\nContent-Type: text/xml; charset=utf-8\r\nContent-Length: " + body.Length + "\r\nConnection: close\r\n\r\n");
			stream.Write(head, 0, head.Length);
			stream.Write(body, 0, body.Length);
		}

		/// <summary> args: the port, then the folder of forecasts (forecasts beside the program if none is given) </summary>
		public static void Main(string[] args)
		{
			string folder = args.Length > 1 ? args[1] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "forecasts");
			ForecastServer server = new ForecastServer(int.Parse(args[0]), folder);
			Console.WriteLine("Forecast stand-in on 127.0.0.1:" + server.Port + ", forecasts from " + folder);
			Thread.Sleep(Timeout.Infinite);
		}
	}
}
