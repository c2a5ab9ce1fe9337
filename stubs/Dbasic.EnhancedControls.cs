// Stand-in for the enhanced controls of the Dbasic run-time library: declared only, as b4p.cs calls no more of them.
using System.Windows.Forms;

namespace Dbasic.EnhancedControls
{
	public interface IEnhancedControl
	{
		void AddRunTimeEvent(string eventName, string subName);
	}

	public class CEnhancedForm : Form
	{
	}
}
