/*
 * Downloads a weather forecast over HTTP and cuts four forecast periods out of the returned XML
 * text with plain string searches. It then writes display strings and image paths for each period
 * into the registry. The constructor registers the subs and allocates the shared weather table and
 * month names, then runs load, update, parse and save in that order. Load clears an Updated flag,
 * and update reads config.txt and downloads the text into var__main_temp. Parse fills the 4 by 13
 * var__main_weather table from that text, and save turns the table into registry values before
 * setting Updated back to 1. The remaining members are general runtime support: error dialogs,
 * shutdown, comparisons that treat empty as zero, and run-time event wiring.
 */
using System;
using System.Windows.Forms; 
using System.Drawing;
using System.Collections;
using System.Threading;
using System.IO;
using System.Globalization;
using System.Text;
using System.Net;
using Dbasic.Library;
using Dbasic.EnhancedControls;

namespace Dbasic 
{ 
	/// <summary> Main class </summary>
	public class b4p 
	{ 
		public const double fixX = 1.00000;
		public const double fixY = 1.00000;
		/// <summary>
		/// ShowError closes this form when the user declines to continue, and CloseProgram skips it
		/// when closing the other forms.
		/// </summary>
		public CEnhancedForm mainForm;
		/// <summary>
		/// The constructor enters Application.Run only when this is non-null after app start;
		/// otherwise the program ends as soon as the startup subs return.
		/// </summary>
		public CEnhancedForm shownForm;
		public CEnhancedObject CEnhancedObject;
		public System.Collections.CaseInsensitiveComparer caseNotCompare;
		public System.Collections.Comparer caseCompare;
		public CCompareNumbers numbersCompare;
		/// <summary>
		/// Once set, ShowError returns true at once and shows no dialog; it is set by a No answer
		/// in ShowError and by CloseProgram.
		/// </summary>
		public bool quitFlag;
		private Other Other;
		/// <summary>
		/// Carries a sub's saved locals into its own recursive call after an error; __main_parse
		/// stores five entries and __main_update two, and each reads back only the indices it
		/// wrote.
		/// </summary>
		private string[] localVars;
		/// <summary>
		/// __main_save overwrites this several times as a scratch format string, so after save it
		/// holds the last format set there, "dd".
		/// </summary>
		public string dateFormat;
		/// <summary>
		/// Used by __main_save for the %rt token in the plugin label.
		/// </summary>
		public string timeFormat;
		/// <summary>
		/// Folder of the running assembly; __main_update reads config.txt from here.
		/// </summary>
		public string b4pdir;
		public static string cPPC;
		public Color transColor = System.Drawing.Color.Violet; 
		public SolidBrush foreBrush = new System.Drawing.SolidBrush(Color.Violet); 
		/// <summary>
		/// Maps each sub name to a del0 delegate; initialize fills it with Add, so each name can be
		/// registered only once.
		/// </summary>
		public System.Collections.Hashtable htSubs = new System.Collections.Hashtable();
		/// <summary>
		/// Name-to-object table: the startup subs register their registry, INI and HTTP objects
		/// here under their field names, and ShowError and CloseProgram walk it to find timers,
		/// forms and disposables.
		/// </summary>
		public CHtControls htControls = new CHtControls();
		public System.Text.ASCIIEncoding ae = new System.Text.ASCIIEncoding();
		public string sender = "";
		/// <summary>
		/// Captured in the constructor, so it refers to the thread that ran Main.
		/// </summary>
		public Thread tdRunning;
		/// <summary>
		/// Delegate shapes for subs that take zero to three string arguments; all of them return a
		/// string, like the subs below, which return "".
		/// </summary>
		public delegate string del0();
		public delegate string del1(string a);
		public delegate string del2(string a,string b);
		public delegate string del3(string a,string b,string c);
		/// <summary>
		/// Holds the exception caught by the resume path of __main_parse or __main_update, because
		/// that path shows no dialog.
		/// </summary>
		public System.Exception lastError;
		/// <summary>
		/// Every value must implement IStream, because CloseProgram casts each one before closing
		/// it.
		/// </summary>
		public Hashtable htStreams=new Hashtable();
		
		/// <summary> initialize variables, handle command line args, show first form </summary>
		/// <param name="args"> command line args</param>
		[STAThread] 
		private static void Main(string[] args) 
		{ 
			// The constructor does all the work, including the message loop, so the instance is
			// not kept.
			new b4p(args);
		} 
		
		/// <summary> add run-time event to a control</summary>
		/// <param name="name">name of control</param>
		/// <param name="eventName">event name</param>
		/// <param name="subName">called sub</param>
		private void AddRuntimeEvent(string name,string eventName,string subName)
		{ 
			// Controls that implement IEnhancedControl wire the event themselves; any other object
			// is passed to CEnhancedObject together with its name.
			if (htControls[name] is IEnhancedControl) ((IEnhancedControl)htControls[name]).AddRunTimeEvent(eventName,subName);
			else CEnhancedObject.AddRunTimeEvent(htControls[name],name,eventName,subName);
		} 
		
		/// <summary> compare two strings case insensitive and handling empty and null not equal 0
		/// (special case for things like listbox.selecteditem)</summary>
		/// <param name="lSide">left side</param>
		/// <param name="rSide">right side</param>
		/// <returns>true if equal</returns>
		public bool CompareEqual(string lSide,string rSide)
		{
			// Empty and "0" count as equal in either order, so an unset selection matches a zero
			// index; all other pairs use string ==, which is ordinal and case-sensitive. Example:
			// ("", "0") and ("0", "") are true, ("0", "00") is false.
			if (lSide=="" && rSide == "0" || lSide=="0" && rSide == "") return true;			
			return lSide==rSide;
		}
		
		/// <summary> compare two strings on left side only </summary>
		public bool LCompareEqual(string lSide,string rSide)
		{
			// Only an empty left side matches "0" on the right; ("0", "") is false here.
			// __main_save passes the falls code on the left, so an empty code counts as "0".
			if (lSide=="" && rSide == "0")return true;
			return lSide==rSide;
		}
		
		/// <summary> compare two string on right side only </summary>
		public bool RCompareEqual(string lSide,string rSide)
		{
			// Mirror of LCompareEqual: only "0" on the left matches an empty right side.
			if (lSide=="0" && rSide=="")return true;
			return lSide==rSide;
		}
		
		
		/// <summary> show error message</summary>
		/// <param name="ex">Exception that occurred </param>
		/// <param name="subName">name of current subroutine</param>
		/// <returns>quit flag</returns>
		public bool ShowError(System.Exception ex,String subName)
		{
			// Reset first so a wait cursor does not stay over the dialog.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
			// After the user has chosen to quit, or after CloseProgram, later errors return true
			// without another dialog.
			if (quitFlag) return true;
			// Collects only the timers that were running, so answering Yes restarts those and
			// leaves timers that were already stopped turned off.
			ArrayList htTimers=new ArrayList();
			foreach (DictionaryEntry de in htControls)
			{
				object ob=de.Value;
				if (ob is System.Windows.Forms.Timer)
				{
					if (((System.Windows.Forms.Timer)ob).Enabled==true)
					{
						((System.Windows.Forms.Timer)ob).Enabled=false;
						htTimers.Add(ob);
					}
				}
			}
			// Yes is the default button. Running timers stay disabled while the dialog is open, so
			// their ticks cannot start more handlers in the meantime.
			if (MessageBox.Show("An error occurred on sub "+subName+".\r\n\r\n" +ex.Message + "\r\nContinue?","Basic4ppc",MessageBoxButtons.YesNo,MessageBoxIcon.Error,MessageBoxDefaultButton.Button1)==DialogResult.No)
			{
				// A No answer stops further dialogs, closes mainForm and returns true to tell the
				// caller to stop.
				quitFlag=true;
				
				if (mainForm!=null) mainForm.Close();
				return true;
			}
			else
			{
				// Re-enables exactly the timers stopped above, then returns false so the caller
				// carries on.
				foreach (System.Windows.Forms.Timer t in htTimers)
				{
					t.Enabled=true;
				}
				return false;
			}
		}

		/// <summary> close application in response to error that is not continuable </summary>
		public void CloseProgram()
		{
			// Set first, so any ShowError raised during teardown returns at once without a dialog.
			quitFlag=true;
			shownForm=null;
			// Empties the object-to-name map in CEnhancedObject, which the startup subs fill
			// alongside htControls.
			if (CEnhancedObject.htShemotAzamim!=null)CEnhancedObject.htShemotAzamim.Clear();
			// Every stream is closed before the table is cleared; an exception from Close is not
			// caught inside this loop.
			foreach (DictionaryEntry de in htStreams)
			{
				((IStream)de.Value).Close();

			}
			htStreams.Clear();
			foreach (DictionaryEntry de in htControls)
			{
				object ob=de.Value;
				// mainForm is skipped by the Close call but still reaches the dispose step below
				// if it is IDisposable.
				if (ob is CEnhancedForm && ob!=mainForm)
				{
					((CEnhancedForm)ob).Close();
				}
				else if (ob is System.Windows.Forms.Timer)
				{
					((System.Windows.Forms.Timer)ob).Enabled=false;
				}
				
				// Disposal errors are swallowed so that one failing object does not stop cleanup
				// of the rest.
				try
				{
					if (ob!=null && ob is IDisposable)
					{
						((IDisposable)ob).Dispose();
					}
				}
				catch{}
			}
			// Cleared after the loop, because removing entries while enumerating a Hashtable would
			// throw.
			htControls.Clear();
			System.GC.Collect();
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}
		#region  Basic4ppc variables
	/// <summary>
	/// Fixed en-US culture with user overrides turned off; every number parse and format below uses
	/// it, so "." stays the decimal separator whatever the device settings are.
	/// </summary>
	public static System.Globalization.CultureInfo cul=new System.Globalization.CultureInfo("en-US",false);	public static double scaleX=1;
	public static double scaleY=1;
	public static bool autoScale=false;
	private string[] var__main_args;
	private HTTP.WebRequest __main_request;
	private HTTP.WebResponse __main_response;
	/// <summary>
	/// Raw response text: __main_update fills it, and __main_parse reads it and shortens it as each
	/// forecast period is read.
	/// </summary>
	private string var__main_temp="";
	private Registry.Registry __main_registry;
	private renmenia.functions.f_INI __main_ini;
	/// <summary>
	/// Typed as object but holds the string[4,13] from _globals: one row per forecast period and
	/// one column per field. Row 0 also holds the point name in column 0 and the point date-time in
	/// column 1.
	/// </summary>
	private object var__main_weather;
	/// <summary>
	/// Holds a string[12] of month names, each with a leading space, indexed by month number minus
	/// one.
	/// </summary>
	private object var__main_mounth;
	/// <summary>
	/// Template read from config.txt; __main_save replaces its % tokens with forecast values.
	/// </summary>
	private string var__main_pluginlabel="";
	/// <summary>
	/// Skin folder name inserted into every image path that __main_save writes.
	/// </summary>
	private string var__main_skinname="";
	/// <summary>
	/// Resume state for __main_parse: 0 on a normal call, and the failing step number (always 1)
	/// during the recursive call made from its catch block.
	/// </summary>
	private int err__main_parse;
	/// <summary>
	/// Same resume state for __main_update.
	/// </summary>
	private int err__main_update;
	#endregion

	private Random rnd=new Random();




		public b4p(string[] args) 
		{ 
			try 
			{
				// The helpers receive this instance first, because the subs run below use them.
				this.CEnhancedObject = new CEnhancedObject(this);
				this.Other = new Other(this);
				this.dateFormat = "MM/dd/yyyy";
				this.timeFormat = "HH:mm";
				this.tdRunning = System.Threading.Thread.CurrentThread;
				this.b4pdir = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase);
				b4p.cPPC = "true";
				// CodeBase comes back as a "file:\" URI on the device and as "file:/" under Mono, and
				// the "file:\" or "file:" prefix is removed to get a plain folder path. Outside
				// Windows CE, cPPC is set to "false".
				if (this.b4pdir.StartsWith("file:")) 
				{
					// Example: "file:\Program Files\app" loses 6 characters and becomes "\Program
					// Files\app", while "file:/home/app" loses 5 and keeps its leading slash.
					this.b4pdir = this.b4pdir.Remove(0, this.b4pdir.StartsWith(@"file:\") ? 6 : 5);
					if (System.Environment.OSVersion.Platform != System.PlatformID.WinCE) b4p.cPPC = "false";
				}
				this.var__main_args = args;
				// Order matters: initialize registers the subs, and _globals allocates the weather
				// table and month names that __main_parse and __main_save index into. App start
				// runs only after both.
				this.initialize();
				this._globals();
				this.__main_app_start();
				// With no shown form the constructor returns after the startup subs and Main ends,
				// so the program does one update pass and exits.
				if (this.shownForm != null) Application.Run(this.shownForm);
			} 
			catch (System.Exception ex) 
			{
				// Any exception that the subs do not handle themselves ends here with one message
				// and no message loop.
				MessageBox.Show("Error loading program.\n" + ex.Message, "Basic4ppc", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
			} 
		}
		private string _globals() 
		{
			// Four rows for the four periods read by __main_parse, and thirteen columns, indices 0
			// to 12.
			this.var__main_weather = new string[4, 13];
			// Each month name carries a leading space so __main_save can append it straight after
			// the day number.
			this.var__main_mounth = new string[]{" января", " февраля", " марта", " апреля", " мая", " июня", " июля", " августа", " сентября", " октября", " ноября", " декабря"};
			return "";
		}
		private string __main_parse() 
		{
			// Locals are strings because positions are kept as text and parsed back with cul,
			// where an empty string reads as 0. Slots 1 and 3 hold opening and closing tag
			// positions, 4 and 2 the same for the date-time tags, and 0 the period index.
			string localVars0 = "";
			string localVars1 = "";
			string localVars2 = "";
			string localVars3 = "";
			string localVars4 = "";
			int err = 0;
			try 
			{
				// Resume path: when called from its own catch block, the saved locals are restored
				// and, since the flag is 1, it is cleared and the sub ends, keeping whatever cells
				// were already filled.
				if (this.err__main_parse > 0) 
				{
					localVars4 = this.localVars[4];
					localVars3 = this.localVars[3];
					localVars2 = this.localVars[2];
					localVars1 = this.localVars[1];
					localVars0 = this.localVars[0];
					if (this.err__main_parse == 1) 
					{
						this.err__main_parse = 0;
						return "";
					}
				}
				// From here on, a failure takes the resume path instead of showing a dialog, and
				// lastError keeps the exception.
				err = 1;
				// Position of the opening point-name tag, kept as text; IndexOf returns -1 when
				// the tag is absent.
				localVars1 = (this.var__main_temp.IndexOf("<point_name_trim>", (int)0)).ToString(b4p.cul);
				// The closing tag is searched from the opening tag onward. The value starts 17
				// characters after the opening tag, the tag's own length; for example, an opening
				// tag at 0 and a closing tag at 20 give SubString(17, 3).
				localVars3 = (this.var__main_temp.IndexOf("</point_name_trim>", (int)(localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)))).ToString(b4p.cul);
				((string[,])this.var__main_weather)[(int)0, (int)0] = this.Other.SubString(this.var__main_temp, (int)((localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) + 17), (int)((localVars3 == "" ? 0 : double.Parse(localVars3, b4p.cul)) - (localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) - 17));
				// The date-time tags are searched from the point-name closing tag onward. The
				// opening tag is also 17 characters long, so the same offset applies and the value
				// goes to row 0, column 1.
				localVars4 = (this.var__main_temp.IndexOf("<point_date_time>", (int)(localVars3 == "" ? 0 : double.Parse(localVars3, b4p.cul)))).ToString(b4p.cul);
				localVars2 = (this.var__main_temp.IndexOf("</point_date_time>", (int)(localVars4 == "" ? 0 : double.Parse(localVars4, b4p.cul)))).ToString(b4p.cul);
				((string[,])this.var__main_weather)[(int)0, (int)1] = this.Other.SubString(this.var__main_temp, (int)((localVars4 == "" ? 0 : double.Parse(localVars4, b4p.cul)) + 17), (int)((localVars2 == "" ? 0 : double.Parse(localVars2, b4p.cul)) - (localVars4 == "" ? 0 : double.Parse(localVars4, b4p.cul)) - 17));
				// This drops everything before the first "<timestep>", so the per-period loop
				// below can search from index 0.
				this.var__main_temp = this.Other.SubString(this.var__main_temp, this.var__main_temp.IndexOf("<timestep>", (int)0), this.var__main_temp.Length - this.var__main_temp.IndexOf("<timestep>", (int)0) + 1);
				// Period counter, kept both as a double for the loop test and as text in
				// localVars0 for indexing the weather rows.
				localVars0 = "0";
				double lastPeriod = 3;
				double period = double.Parse(localVars0, b4p.cul);
				// Four passes, periods 0 to 3, one for each row of var__main_weather.
				while (period <= lastPeriod) 
				{
					// Every tag in a pass is searched from index 0. This finds the current
					// period's copy, because the text was cut to begin at this period's timestep.
					localVars1 = (this.var__main_temp.IndexOf("<datetime>", (int)0)).ToString(b4p.cul);
					localVars3 = (this.var__main_temp.IndexOf("</datetime>", (int)(localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)))).ToString(b4p.cul);
					((string[,])this.var__main_weather)[(int)(localVars0 == "" ? 0 : double.Parse(localVars0, b4p.cul)), (int)2] = this.Other.SubString(this.var__main_temp, (int)((localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) + 10), (int)((localVars3 == "" ? 0 : double.Parse(localVars3, b4p.cul)) - (localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) - 10));
					// Each offset added equals the opening tag's length: 10 for datetime, pressure
					// and humidity, 6 here, 13 for cloud_cover and temperature, 15 for
					// precipitation and wind_velocity, 16 for wind_direction, and 7 for falls and
					// drops.
					localVars1 = (this.var__main_temp.IndexOf("<HHii>", (int)0)).ToString(b4p.cul);
					localVars3 = (this.var__main_temp.IndexOf("</HHii>", (int)(localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)))).ToString(b4p.cul);
					((string[,])this.var__main_weather)[(int)(localVars0 == "" ? 0 : double.Parse(localVars0, b4p.cul)), (int)3] = this.Other.SubString(this.var__main_temp, (int)((localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) + 6), (int)((localVars3 == "" ? 0 : double.Parse(localVars3, b4p.cul)) - (localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) - 6));
					localVars1 = (this.var__main_temp.IndexOf("<cloud_cover>", (int)0)).ToString(b4p.cul);
					localVars3 = (this.var__main_temp.IndexOf("</cloud_cover>", (int)(localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)))).ToString(b4p.cul);
					((string[,])this.var__main_weather)[(int)(localVars0 == "" ? 0 : double.Parse(localVars0, b4p.cul)), (int)4] = this.Other.SubString(this.var__main_temp, (int)((localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) + 13), (int)((localVars3 == "" ? 0 : double.Parse(localVars3, b4p.cul)) - (localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) - 13));
					// Columns follow tag order: 2 datetime, 3 HHii, 4 cloud_cover, 5
					// precipitation, 6 pressure, 7 temperature, 8 humidity, 9 wind_direction, 10
					// wind_velocity, 11 falls, 12 drops.
					localVars1 = (this.var__main_temp.IndexOf("<precipitation>", (int)0)).ToString(b4p.cul);
					localVars3 = (this.var__main_temp.IndexOf("</precipitation>", (int)(localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)))).ToString(b4p.cul);
					((string[,])this.var__main_weather)[(int)(localVars0 == "" ? 0 : double.Parse(localVars0, b4p.cul)), (int)5] = this.Other.SubString(this.var__main_temp, (int)((localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) + 15), (int)((localVars3 == "" ? 0 : double.Parse(localVars3, b4p.cul)) - (localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) - 15));
					localVars1 = (this.var__main_temp.IndexOf("<pressure>", (int)0)).ToString(b4p.cul);
					localVars3 = (this.var__main_temp.IndexOf("</pressure>", (int)(localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)))).ToString(b4p.cul);
					((string[,])this.var__main_weather)[(int)(localVars0 == "" ? 0 : double.Parse(localVars0, b4p.cul)), (int)6] = this.Other.SubString(this.var__main_temp, (int)((localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) + 10), (int)((localVars3 == "" ? 0 : double.Parse(localVars3, b4p.cul)) - (localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) - 10));
					localVars1 = (this.var__main_temp.IndexOf("<temperature>", (int)0)).ToString(b4p.cul);
					localVars3 = (this.var__main_temp.IndexOf("</temperature>", (int)(localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)))).ToString(b4p.cul);
					((string[,])this.var__main_weather)[(int)(localVars0 == "" ? 0 : double.Parse(localVars0, b4p.cul)), (int)7] = this.Other.SubString(this.var__main_temp, (int)((localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) + 13), (int)((localVars3 == "" ? 0 : double.Parse(localVars3, b4p.cul)) - (localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) - 13));
					localVars1 = (this.var__main_temp.IndexOf("<humidity>", (int)0)).ToString(b4p.cul);
					localVars3 = (this.var__main_temp.IndexOf("</humidity>", (int)(localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)))).ToString(b4p.cul);
					((string[,])this.var__main_weather)[(int)(localVars0 == "" ? 0 : double.Parse(localVars0, b4p.cul)), (int)8] = this.Other.SubString(this.var__main_temp, (int)((localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) + 10), (int)((localVars3 == "" ? 0 : double.Parse(localVars3, b4p.cul)) - (localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) - 10));
					localVars1 = (this.var__main_temp.IndexOf("<wind_direction>", (int)0)).ToString(b4p.cul);
					localVars3 = (this.var__main_temp.IndexOf("</wind_direction>", (int)(localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)))).ToString(b4p.cul);
					((string[,])this.var__main_weather)[(int)(localVars0 == "" ? 0 : double.Parse(localVars0, b4p.cul)), (int)9] = this.Other.SubString(this.var__main_temp, (int)((localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) + 16), (int)((localVars3 == "" ? 0 : double.Parse(localVars3, b4p.cul)) - (localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) - 16));
					localVars1 = (this.var__main_temp.IndexOf("<wind_velocity>", (int)0)).ToString(b4p.cul);
					localVars3 = (this.var__main_temp.IndexOf("</wind_velocity>", (int)(localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)))).ToString(b4p.cul);
					((string[,])this.var__main_weather)[(int)(localVars0 == "" ? 0 : double.Parse(localVars0, b4p.cul)), (int)10] = this.Other.SubString(this.var__main_temp, (int)((localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) + 15), (int)((localVars3 == "" ? 0 : double.Parse(localVars3, b4p.cul)) - (localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) - 15));
					localVars1 = (this.var__main_temp.IndexOf("<falls>", (int)0)).ToString(b4p.cul);
					localVars3 = (this.var__main_temp.IndexOf("</falls>", (int)(localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)))).ToString(b4p.cul);
					((string[,])this.var__main_weather)[(int)(localVars0 == "" ? 0 : double.Parse(localVars0, b4p.cul)), (int)11] = this.Other.SubString(this.var__main_temp, (int)((localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) + 7), (int)((localVars3 == "" ? 0 : double.Parse(localVars3, b4p.cul)) - (localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) - 7));
					localVars1 = (this.var__main_temp.IndexOf("<drops>", (int)0)).ToString(b4p.cul);
					localVars3 = (this.var__main_temp.IndexOf("</drops>", (int)(localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)))).ToString(b4p.cul);
					((string[,])this.var__main_weather)[(int)(localVars0 == "" ? 0 : double.Parse(localVars0, b4p.cul)), (int)12] = this.Other.SubString(this.var__main_temp, (int)((localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) + 7), (int)((localVars3 == "" ? 0 : double.Parse(localVars3, b4p.cul)) - (localVars1 == "" ? 0 : double.Parse(localVars1, b4p.cul)) - 7));
					// Cuts the text at this period's closing timestep tag, so the next pass finds
					// the next period's tags first.
					this.var__main_temp = this.Other.SubString(this.var__main_temp, this.var__main_temp.IndexOf("</timestep>", (int)5), this.var__main_temp.Length - this.var__main_temp.IndexOf("</timestep>", (int)5) + 1);
					// The counter is written back as text so that localVars0 indexes the next row.
					period = period + 1; localVars0 = period.ToString(b4p.cul);
				}
				return "";
			} 
			catch (System.Exception _ex) 
			{
				// err is still 0 only if the failure happened before the resume check finished; in
				// that case a dialog is shown instead.
				if (err > 0) 
				{
					this.lastError = _ex;
					this.err__main_parse = err;
					// Saves all five locals in slot order so the recursive call can restore them.
					this.localVars = new string[]{localVars0, localVars1, localVars2, localVars3, localVars4};
					// The recursive call sees the flag set to 1, clears it and returns "", so the
					// caller sees an ordinary return.
					return this.__main_parse();
				}
				this.ShowError(_ex,"__main_parse");
				return "";
			} 
		}
		private string __main_app_start() 
		{
			try 
			{
				// Runs the four steps in sequence. Each step catches its own exceptions and
				// returns "", so a failing step does not stop the later ones; a failed download
				// still leads to parse and save over whatever var__main_temp holds.
				this.__main_load();
				this.__main_update();
				this.__main_parse();
				this.__main_save();
				return "";
			} 
			catch (System.Exception _ex) 
			{
				this.ShowError(_ex,"__main_app_start");
				return "";
			} 
		}
		private string __main_update() 
		{
			string localVars0 = "";
			string localVars1 = "";
			int err = 0;
			try 
			{
				if (this.err__main_update > 0) 
				{
					localVars1 = this.localVars[1];
					localVars0 = this.localVars[0];
					if (this.err__main_update == 1) 
					{
						this.err__main_update = 0;
						return "";
					}
				}
				err = 1;
				// bool.Parse of a fixed "true" selects the wait cursor; the matching "false" at
				// the end restores the default cursor.
				Cursor.Current = (bool.Parse("true".ToLower(cul))) ? System.Windows.Forms.Cursors.WaitCursor : System.Windows.Forms.Cursors.Default;
				// Before a new object replaces one stored under the same name, the old object's
				// entry is removed from the object-to-name map, so that map does not keep replaced
				// objects.
				if (this.htControls["__main_ini"] != null) this.CEnhancedObject.htShemotAzamim.Remove(this.htControls["__main_ini"]);
				// config.txt is read from the assembly folder found by the constructor.
				this.__main_ini = new renmenia.functions.f_INI(this.b4pdir + "\\config.txt");
				this.htControls["__main_ini"]=this.__main_ini;
				this.CEnhancedObject.htShemotAzamim[this.__main_ini]="__main_ini";
				// The country and ID values feed only the request address below; the skin name and
				// plugin label go into fields that __main_save uses.
				localVars1 = this.__main_ini.read1("Weather", "Country", "0");
				localVars0 = this.__main_ini.read1("Weather", "ID", "0");
				this.var__main_skinname = this.__main_ini.read1("Skin", "Name", "0");
				this.var__main_pluginlabel = this.__main_ini.read1("HomeScreen", "PluginLabel", "0");
				// Disposed once all four values are read; the object stays registered in
				// htControls under its name.
				if (this.__main_ini != null && this.__main_ini is System.IDisposable) 
				{
					((IDisposable)this.__main_ini).Dispose();
				}
				if (this.htControls["__main_request"] != null) this.CEnhancedObject.htShemotAzamim.Remove(this.htControls["__main_request"]);
				// The address is built from the country value, used as the end of the host name,
				// and the ID, used as a path segment.
				this.__main_request = new HTTP.WebRequest("http://rp5." + localVars1 + "/xml/" + localVars0 + "/ru");
				this.htControls["__main_request"]=this.__main_request;
				this.CEnhancedObject.htShemotAzamim[this.__main_request]="__main_request";
				this.__main_request.TimeOut = (int)35000;
				if (this.htControls["__main_response"] != null) this.CEnhancedObject.htShemotAzamim.Remove(this.htControls["__main_response"]);
				this.__main_response = new HTTP.WebResponse();
				this.htControls["__main_response"]=this.__main_response;
				this.CEnhancedObject.htShemotAzamim[this.__main_response]="__main_response";
				// A failure here or in GetString goes to the resume path, so var__main_temp keeps
				// its previous value, which is empty on the first run.
				this.__main_response.Value = this.__main_request.GetResponse();
				this.var__main_temp = this.__main_response.GetString();
				// The response is closed only after its body has been read into var__main_temp.
				this.__main_response.Close();
				Cursor.Current = (bool.Parse("false".ToLower(cul))) ? System.Windows.Forms.Cursors.WaitCursor : System.Windows.Forms.Cursors.Default;
				return "";
			} 
			catch (System.Exception _ex) 
			{
				if (err > 0) 
				{
					this.lastError = _ex;
					this.err__main_update = err;
					// Only the two locals are saved, matching the two indices that the resume
					// branch reads back.
					this.localVars = new string[]{localVars0, localVars1};
					return this.__main_update();
				}
				this.ShowError(_ex,"__main_update");
				return "";
			} 
		}
		private string __main_load() 
		{
			try 
			{
				// Registered under its field name like the other helper objects; __main_save
				// writes through this same instance, so load must run before save.
				if (this.htControls["__main_registry"] != null) this.CEnhancedObject.htShemotAzamim.Remove(this.htControls["__main_registry"]);
				this.__main_registry = new Registry.Registry();
				this.htControls["__main_registry"]=this.__main_registry;
				this.CEnhancedObject.htShemotAzamim[this.__main_registry]="__main_registry";
				// Selects the root key that every registry path in this class is relative to.
				this.__main_registry.RootKey(0x80000002);
				// Updated is cleared before the download, and only a save that reaches its last
				// line sets it to 1, so a 0 left behind marks a run that did not finish writing.
				this.__main_registry.SetDWordValue(@"Software\Microsoft\CHome\rp5weather", "Updated", (int)0);
				return "";
			} 
			catch (System.Exception _ex) 
			{
				this.ShowError(_ex,"__main_load");
				return "";
			} 
		}
		private string __main_save() 
		{
			string localVars1 = "";
			string localVars12 = "";
			string localVars17 = "";
			string localVars18 = "";
			string localVars19 = "";
			string localVars21 = "";
			string localVars24 = "";
			string localVars25 = "";
			string localVars26 = "";
			string localVars27 = "";
			string localVars28 = "";
			string localVars29 = "";
			string localVars30 = "";
			string localVars31 = "";
			string localVars32 = "";
			string localVars33 = "";
			string localVars36 = "";
			string localVars37 = "";
			string localVars38 = "";
			string localVars39 = "";
			string localVars40 = "";
			string localVars41 = "";
			string localVars43 = "";
			string localVars44 = "";
			string localVars46 = "";
			string localVars47 = "";
			double lastPeriod, period;
			string englishDayName;
			string fallsCode;
			try 
			{
				// Loops over the same four rows as __main_parse; localVars26 is the row index as
				// text, and page numbers are row + 1, so rows 0 to 3 go to Page1 to Page4.
				localVars26 = "0";
				lastPeriod = 3;
				period = double.Parse(localVars26, b4p.cul);
				double dateTicks;
				DateTime periodDate;
				while (period <= lastPeriod) 
				{
					// Day or night letter from the first two characters of the HHii value: hours
					// below 10 give "n", all others "d". For example, "0600" gives "n" and "1500"
					// gives "d".
					if (double.Parse(this.Other.SubString((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)3]) == null ? "" : localVars47, 0, 2), b4p.cul) < 10)
					{
						localVars43 = "n";
					}
					else 
					{
						localVars43 = "d";
					}
					// Cloud cover picks a digit from 1 to 4 in bands of 25, with a missing or
					// empty value counting as 0. Example: 60 falls in the band from 50 to 75, so
					// with a daytime hour the image name is "3d.png".
					if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) < 25)
					{
						localVars36 = "1";
					}
					else if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) >= 25 && ((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) < 50)
					{
						localVars36 = "2";
					}
					else if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) >= 50 && ((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) < 75)
					{
						localVars36 = "3";
					}
					else if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) >= 75)
					{
						localVars36 = "4";
					}
					// Each value is written twice with the same page number, once under the
					// Software key and once under the Security DefaultSettings key; every write
					// below follows this pattern.
					this.__main_registry.SetStringValue(@"Software\Microsoft\CHome\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "img1", @"\Program Files\Selrovel\rp5weather\" + this.var__main_skinname + @"\" + localVars36 + localVars43 + ".png");
					this.__main_registry.SetStringValue(@"Security\CHome\DefaultSettings\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "img1", @"\Program Files\Selrovel\rp5weather\" + this.var__main_skinname + @"\" + localVars36 + localVars43 + ".png");
					// LCompareEqual treats an empty falls value as "0", so a missing code picks
					// "clear". Codes 1 to 3 pick a prefix and the drops value picks a suffix: 2 or
					// less gives 1, 3 to 5 gives 2, above 5 gives 3. For example, code 2 with
					// drops 4 gives "ds2".
					if (LCompareEqual((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)11]) == null ? "" : localVars47, "0"))
					{
						localVars41 = "clear";
					}
					else if (LCompareEqual((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)11]) == null ? "" : localVars47, "1"))
					{
						// A drops value above 2 and below 3, or a falls code outside 0 to 3,
						// matches no branch and leaves localVars41 as it was set for the previous
						// period.
						if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)12]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) <= 2)
						{
							localVars41 = "d1";
						}
						else if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)12]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) >= 3 && ((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)12]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) <= 5)
						{
							localVars41 = "d2";
						}
						else if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)12]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) > 5)
						{
							localVars41 = "d3";
						}
					}
					else if (LCompareEqual((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)11]) == null ? "" : localVars47, "2"))
					{
						if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)12]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) <= 2)
						{
							localVars41 = "ds1";
						}
						else if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)12]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) >= 3 && ((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)12]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) <= 5)
						{
							localVars41 = "ds2";
						}
						else if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)12]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) > 5)
						{
							localVars41 = "ds3";
						}
					}
					else if (LCompareEqual((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)11]) == null ? "" : localVars47, "3"))
					{
						if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)12]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) <= 2)
						{
							localVars41 = "s1";
						}
						else if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)12]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) >= 3 && ((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)12]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) <= 5)
						{
							localVars41 = "s2";
						}
						else if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)12]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) > 5)
						{
							localVars41 = "s3";
						}
					}
					this.__main_registry.SetStringValue(@"Software\Microsoft\CHome\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "img2", @"\Program Files\Selrovel\rp5weather\" + this.var__main_skinname + @"\" + localVars41 + ".png");
					this.__main_registry.SetStringValue(@"Security\CHome\DefaultSettings\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "img2", @"\Program Files\Selrovel\rp5weather\" + this.var__main_skinname + @"\" + localVars41 + ".png");
					// Temperature comes from column 7; the sign test below compares the IndexOf
					// result, as text, with "-1".
					localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)7];
					// No minus sign means a "+" prefix: "5" is written as "+5 °C" and "-3" as "-3
					// °C"; an empty value also gets "+".
					if (((localVars47 == null ? "" : localVars47).IndexOf("-", (int)0)).ToString(b4p.cul) == Convert.ToString(-1, b4p.cul))
					{
						localVars12 = "+";
					}
					else 
					{
						localVars12 = "";
					}
					this.__main_registry.SetStringValue(@"Software\Microsoft\CHome\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "temperature", localVars12 + ((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)7]) == null ? "" : localVars47) + " " + '°' + "C");
					this.__main_registry.SetStringValue(@"Security\CHome\DefaultSettings\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "temperature", localVars12 + ((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)7]) == null ? "" : localVars47) + " " + '°' + "C");
					// Same hour test as the image letter: an hour below 10 writes the night label,
					// any other hour the day label.
					if (double.Parse(this.Other.SubString((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)3]) == null ? "" : localVars47, 0, 2), b4p.cul) < 10)
					{
						localVars29 = "Ночь";
					}
					else 
					{
						localVars29 = "День";
					}
					this.__main_registry.SetStringValue(@"Software\Microsoft\CHome\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "dn", localVars29);
					this.__main_registry.SetStringValue(@"Security\CHome\DefaultSettings\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "dn", localVars29);
					// dateFormat is reused as scratch space; this produces "yyyy-M-dd", with the M
					// made upper case by the Replace, for parsing the date part of column 2.
					this.dateFormat = "yyyy-m-dd".ToLower(b4p.cul).Replace("m","M");
					// The date part is the text before the first space of the datetime value;
					// DateTimeParse returns it as ticks, which are kept as text in localVars46.
					dateTicks = this.Other.DateTimeParse(this.Other.SubString((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)2]) == null ? "" : localVars47, 0, ((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)2]) == null ? "" : localVars47).IndexOf(" ", (int)0)), this.dateFormat);
					localVars46 = dateTicks.ToString(b4p.cul);
					// "dddd" with the en-US culture gives the English day name, which the chain
					// below maps to a Russian name; any other string leaves localVars30 as set for
					// the previous period.
					this.dateFormat = "dddd".ToLower(b4p.cul).Replace("m","M");
					periodDate = new System.DateTime((long)(localVars46 == "" ? 0 : double.Parse(localVars46, b4p.cul)));
					englishDayName = periodDate.ToString(dateFormat, b4p.cul);
					if (englishDayName == "Monday")
					{
						localVars30 = "Понедельник";
					}
					else if (englishDayName == "Tuesday")
					{
						localVars30 = "Вторник";
					}
					else if (englishDayName == "Wednesday")
					{
						localVars30 = "Среда";
					}
					else if (englishDayName == "Thursday")
					{
						localVars30 = "Четверг";
					}
					else if (englishDayName == "Friday")
					{
						localVars30 = "Пятница";
					}
					else if (englishDayName == "Saturday")
					{
						localVars30 = "Суббота";
					}
					else if (englishDayName == "Sunday")
					{
						localVars30 = "Воскресенье";
					}
					this.__main_registry.SetStringValue(@"Software\Microsoft\CHome\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "day", localVars30);
					this.__main_registry.SetStringValue(@"Security\CHome\DefaultSettings\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "day", localVars30);
					// "dd" gives a two-digit day. Dividing by 10 and multiplying back leaves the
					// number unchanged in double arithmetic, so the test is just day below 10,
					// which keeps only the second digit: "07" becomes "7" and "15" stays "15".
					this.dateFormat = "dd".ToLower(b4p.cul).Replace("m","M");
					periodDate = new System.DateTime((long)(localVars46 == "" ? 0 : double.Parse(localVars46, b4p.cul)));
					localVars44 = periodDate.ToString(dateFormat, b4p.cul);
					if ((localVars44 == "" ? 0 : double.Parse(localVars44, b4p.cul)) / 10 * 10 < 10)
					{
						localVars31 = localVars44[1].ToString(b4p.cul);
					}
					else 
					{
						localVars31 = localVars44;
					}
					// The month number comes from characters 5 and 6 of the date, with a hyphen
					// removed for one-digit months, so "3-" becomes 3 and selects index 2 of the
					// month names. The day and month name are then joined, the name supplying its
					// own leading space.
					localVars47 = ((string[])this.var__main_mounth)[(int)(double.Parse(this.Other.SubString((localVars27 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)2]) == null ? "" : localVars27, 5, 2).Replace("-", ""), b4p.cul) - 1)];
					localVars28 = localVars47 == null ? "" : localVars47;
					this.__main_registry.SetStringValue(@"Software\Microsoft\CHome\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "datetime", localVars31 + localVars28);
					this.__main_registry.SetStringValue(@"Security\CHome\DefaultSettings\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "datetime", localVars31 + localVars28);
					// Plain equality here, unlike the image branch, so an empty code matches no
					// branch and localVars1 keeps its previous value.
					fallsCode = (localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)11]) == null ? "" : localVars47;
					if (fallsCode == "0")
					{
						localVars1 = "Без осадков";
					}
					else if (fallsCode == "1")
					{
						localVars1 = "Дождь";
					}
					else if (fallsCode == "2")
					{
						localVars1 = "Дождь со снегом";
					}
					else if (fallsCode == "3")
					{
						localVars1 = "Снег";
					}
					this.__main_registry.SetStringValue(@"Software\Microsoft\CHome\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "falls", localVars1);
					this.__main_registry.SetStringValue(@"Security\CHome\DefaultSettings\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "falls", localVars1);
					// Six text bands on cloud cover: 0 to 10, 10 to 30, 30 to 50, 50 to 70, 70 to
					// 90, and 90 and above, each including its lower bound. These bands differ
					// from the four image bands above, and a negative value matches none of them.
					if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) >= 0 && ((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) < 10)
					{
						localVars19 = "Ясно";
					}
					else if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) >= 10 && ((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) < 30)
					{
						localVars19 = "Небольшая облачность";
					}
					else if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) >= 30 && ((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) < 50)
					{
						localVars19 = "Переменная облачность";
					}
					else if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) >= 50 && ((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) < 70)
					{
						localVars19 = "Облачно с прояснениями";
					}
					else if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) >= 70 && ((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) < 90)
					{
						localVars19 = "Значительная облачность";
					}
					else if (((localVars47 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)4]) == null ? 0.0 : double.Parse(localVars47 == "" ? "0" : localVars47, b4p.cul)) >= 90)
					{
						localVars19 = "Пасмурная погода";
					}
					this.__main_registry.SetStringValue(@"Software\Microsoft\CHome\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "cloud_cover", localVars19);
					this.__main_registry.SetStringValue(@"Security\CHome\DefaultSettings\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "cloud_cover", localVars19);
					// Wind direction is written as read; the velocity gets a unit suffix appended.
					this.__main_registry.SetStringValue(@"Software\Microsoft\CHome\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "wind", (localVars38 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)9]) == null ? "" : localVars38);
					this.__main_registry.SetStringValue(@"Security\CHome\DefaultSettings\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "wind", (localVars37 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)9]) == null ? "" : localVars37);
					this.__main_registry.SetStringValue(@"Software\Microsoft\CHome\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "swind", ((localVars40 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)10]) == null ? "" : localVars40) + " м/с");
					this.__main_registry.SetStringValue(@"Security\CHome\DefaultSettings\rp5weather\Page" + (((localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)) + 1)).ToString(b4p.cul), "swind", ((localVars39 = ((string[,])this.var__main_weather)[(int)(localVars26 == "" ? 0 : double.Parse(localVars26, b4p.cul)), (int)10]) == null ? "" : localVars39) + " м/с");
					period = period + 1; localVars26 = period.ToString(b4p.cul);
				}
				// After the loop the label template is filled from row 0 only, plus the current
				// time. Replace is case-sensitive, so %h and %HH are separate tokens, and a
				// missing value replaces its token with an empty string.
				this.var__main_pluginlabel = this.var__main_pluginlabel.Replace("%pn", (localVars27 = ((string[,])this.var__main_weather)[(int)0, (int)0]) == null ? "" : localVars27);
				this.var__main_pluginlabel = this.var__main_pluginlabel.Replace("%HH", (localVars37 = ((string[,])this.var__main_weather)[(int)0, (int)3]) == null ? "" : localVars37);
				this.var__main_pluginlabel = this.var__main_pluginlabel.Replace("%cc", (localVars21 = ((string[,])this.var__main_weather)[(int)0, (int)4]) == null ? "" : localVars21);
				this.var__main_pluginlabel = this.var__main_pluginlabel.Replace("%pc", (localVars18 = ((string[,])this.var__main_weather)[(int)0, (int)5]) == null ? "" : localVars18);
				this.var__main_pluginlabel = this.var__main_pluginlabel.Replace("%ps", (localVars17 = ((string[,])this.var__main_weather)[(int)0, (int)6]) == null ? "" : localVars17);
				// Current local time in timeFormat, which the constructor set to "HH:mm".
				this.var__main_pluginlabel = this.var__main_pluginlabel.Replace("%rt", System.DateTime.Now.ToString(timeFormat, b4p.cul));
				this.var__main_pluginlabel = this.var__main_pluginlabel.Replace("%t", (localVars24 = ((string[,])this.var__main_weather)[(int)0, (int)7]) == null ? "" : localVars24);
				this.var__main_pluginlabel = this.var__main_pluginlabel.Replace("%h", (localVars33 = ((string[,])this.var__main_weather)[(int)0, (int)8]) == null ? "" : localVars33);
				this.var__main_pluginlabel = this.var__main_pluginlabel.Replace("%wd", (localVars32 = ((string[,])this.var__main_weather)[(int)0, (int)9]) == null ? "" : localVars32);
				this.var__main_pluginlabel = this.var__main_pluginlabel.Replace("%wv", (localVars25 = ((string[,])this.var__main_weather)[(int)0, (int)10]) == null ? "" : localVars25);
				// The filled label goes to the CondensedPage key and is written once, not under
				// both roots like the page values.
				this.__main_registry.SetStringValue(@"Software\Microsoft\CHome\rp5weather\CondensedPage", "PluginLabel", this.var__main_pluginlabel);
				// Set last, so it reads 1 only when every write above has succeeded.
				this.__main_registry.SetDWordValue(@"Software\Microsoft\CHome\rp5weather", "Updated", (int)1);
				return "";
			} 
			catch (System.Exception _ex) 
			{
				// Save has no resume path: any failure shows the dialog and leaves Updated at 0.
				this.ShowError(_ex,"__main_save");
				return "";
			} 
		}
		private void initialize() 
		{
			// Hashtable.Add throws on a duplicate key, so a second call to this method fails, and
			// the constructor's catch would report it.
			this.htSubs.Add("__main_save", new del0(this.__main_save));
			this.htSubs.Add("__main_load", new del0(this.__main_load));
			this.htSubs.Add("__main_update", new del0(this.__main_update));
			this.htSubs.Add("__main_app_start", new del0(this.__main_app_start));
			this.htSubs.Add("__main_parse", new del0(this.__main_parse));
		}
	} 
} 
