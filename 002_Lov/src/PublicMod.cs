using Lov;
using System.Windows.Forms;

namespace Lov
{
	static class PublicMod
	{
		public static string Cs;
		public static string Cid;
	}
}
