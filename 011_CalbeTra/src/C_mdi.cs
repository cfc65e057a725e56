using System;
using System.Linq;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
namespace CalbeTra;

/// <summary>
/// Windows shown as MDI children of a host window.
/// </summary>
[StandardModule]
public sealed class C_mdi
{
	/// <summary>
	/// Tells the MDI host that the child window with this handle is closing. The host activates its
	/// next child by itself; when no other child is left and pCloseHost is set, the host closes too
	/// (after the child has closed). A window shown on its own (no MDI host) needs nothing. pResult
	/// (the program passes 0) is not read: no host here takes a result from its children.
	/// </summary>
	public static void MDIFormClose(IntPtr pHandle, bool pCloseHost, int pResult)
	{
		Form form = Control.FromHandle(pHandle) as Form;
		Form host = form?.MdiParent;
		if (host != null && pCloseHost && !host.MdiChildren.Any(f => f != form && f.Visible))
		{
			host.BeginInvoke(new MethodInvoker(host.Close));
		}
	}
}
