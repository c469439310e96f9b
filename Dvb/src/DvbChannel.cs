/*
 * Holds one channel's fields from a channel list and formats its tuning numbers as a braced key,
 * either alone or after the name and a semicolon; static helpers split such a string back into
 * name and key.
 */
using System;

namespace Dvb
{
	public class DvbChannel: IComparable
	{
		public string Name;
		public string Provider;
		public int AC3 = 0;
		public int SID;
		public int TID;
		public int Sat;
		public int NIT;
		public int PCR;
		public int Num;
		public string Typ = "other";

		/// <summary>
		/// Sorts channels by name; obj must be a DvbChannel.
		/// </summary>
		public int CompareTo (object obj) => string.Compare(Name, ((DvbChannel)obj).Name);

		public string Get () 
		{
			return string.Format("{{{0},{1},{2},{3},{4},{5}}}", TID, SID, Sat, 0, NIT, PCR);
		}

		public static string GetInit (string InitString)
		{
			var sstr = InitString.Split(';');
			if (sstr.Length != 2) return null;
			return sstr[1];
		}

		public string GetInitString ()
		{
			return string.Format("{6};{{{0},{1},{2},{3},{4},{5}}}", TID, SID, Sat, 0, NIT, PCR, Name);
		}

		public static string GetName (string InitString)
		{
			return InitString.Split(';')[0];
		}

		public override string ToString ()
		{
			return string.Format("{0}({1},{3},{2})", Name, Provider, Sat, Typ);
		}
	}
}
