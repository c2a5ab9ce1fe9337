// Stand-in for the Dbasic run-time library that the generated b4p.cs was compiled with:
// only the members that b4p.cs calls, written from its callers.
using System;
using System.Collections;
using System.Reflection;

namespace Dbasic.Library
{
	/// <summary> objects that are not enhanced controls: their names and run-time events </summary>
	public class CEnhancedObject
	{
		/// <summary> each object to its name </summary>
		public Hashtable htShemotAzamim = new Hashtable();
		private b4p b4p;

		public CEnhancedObject(b4p b4p)
		{
			this.b4p = b4p;
		}

		/// <summary> raising eventName of ob runs the sub subName of b4p.htSubs </summary>
		public void AddRunTimeEvent(object ob, string name, string eventName, string subName)
		{
			EventInfo ei = ob.GetType().GetEvent(eventName, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
			ei.AddEventHandler(ob, Delegate.CreateDelegate(ei.EventHandlerType, new SubCaller(b4p, subName), typeof(SubCaller).GetMethod("Run")));
		}

		private class SubCaller
		{
			private b4p b4p;
			private string subName;

			public SubCaller(b4p b4p, string subName)
			{
				this.b4p = b4p;
				this.subName = subName;
			}

			public void Run(object sender, EventArgs e)
			{
				((b4p.del0)b4p.htSubs[subName])();
			}
		}
	}

	/// <summary> string and date functions of the BASIC dialect </summary>
	public class Other
	{
		public Other(b4p b4p)
		{
		}

		/// <summary> the part of text from start, count characters long, cut at the text's end; a start before the text throws </summary>
		public string SubString(string text, int start, int count)
		{
			int end = Math.Min(text.Length, start + count);
			return end > start ? text.Substring(start, end - start) : "";
		}

		/// <summary> the ticks of text parsed exactly in format </summary>
		public double DateTimeParse(string text, string format)
		{
			return DateTime.ParseExact(text, format, b4p.cul).Ticks;
		}
	}

	/// <summary> the table of named objects </summary>
	public class CHtControls : Hashtable
	{
	}

	public interface IStream
	{
		void Close();
	}

	public class CCompareNumbers
	{
	}
}
