/*
 * Static values shared with frmRFM: a cancel flag, input and output counts, names and changeable
 * flags, plus the entry point and parsing and lookup helpers.
 */
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using System;

namespace prjRFMApp
{
	sealed class modCommon
	{
		public static bool m_paramFormCancelIsPushed;

		public static int m_nInput;

		public static int m_nOutput;

		public static string[] m_inputName;

		public static string[] m_outputName;

		public static bool m_inputChangeable;

		public static bool m_outputChangeable;

		public static void main()
		{
			frmRFM form = new frmRFM();
			form.TopMost = true;
			// The form is shown modally, so main returns only after it closes.
			form.ShowDialog();
		}

		public static bool asInteger(string a, ref int ans)
		{
			try
			{
				// A value that overflows int makes the checked cast throw, and the method returns
				// false.
				ans = checked((int)Conversions.ToLong(a));
				string[] p = Strings.Split(a, ".");
				// Text containing a "." is rejected even when it converts, e.g. "3.0"; ans has
				// already been written by then.
				if (p.Length - 1 >= 1)
					return false;
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}

		public static bool asDouble(string a, ref double ans)
		{
			try
			{
				ans = Conversions.ToDouble(a);
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}

		public static long searchIndex(ref string[] nameList, string name)
		{
			long first = Information.LBound(nameList, 1);
			long last = Information.UBound(nameList, 1);
			// Linear scan with a case-sensitive binary comparison; it returns the first matching
			// index, or -1 if nothing matches.
			for (long i = first; i <= last; i = checked(i + 1))
			{
				if (Operators.CompareString(nameList[checked((int)i)], name, false) == 0)
				{
					return i;
				}
			}
			return -1;
		}
	}
}
