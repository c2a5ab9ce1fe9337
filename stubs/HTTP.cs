// Stand-in for the HTTP add-on library of the Dbasic run-time: the members that b4p.cs calls, over System.Net.
using System.IO;

namespace HTTP
{
	public class WebRequest
	{
		private System.Net.WebRequest request;

		public WebRequest(string url)
		{
			request = System.Net.WebRequest.Create(url);
		}

		/// <summary> in milliseconds </summary>
		public int TimeOut
		{
			set { request.Timeout = value; }
		}

		public System.Net.WebResponse GetResponse()
		{
			return request.GetResponse();
		}
	}

	public class WebResponse
	{
		public System.Net.WebResponse Value;

		/// <summary> the body of the response as text </summary>
		public string GetString()
		{
			using (StreamReader sr = new StreamReader(Value.GetResponseStream()))
			{
				return sr.ReadToEnd();
			}
		}

		public void Close()
		{
			Value.Close();
		}
	}
}
