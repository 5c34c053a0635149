/*
 * Adapter whose GetParam returns a fixed serial string for parameter 1002 and throws
 * ScannerException for every other parameter code.
 */
using System.Net.Sockets;
using ScannerInterface;

namespace OPNLAN
{
	public class OPNLAN : FileAdapter
	{
		private const string STR_SERIAL = "0000000000OPNLAN";

		public override string GetParam(int param)
		{
			const int SERIAL = 1002;
			switch (param)
			{
				case SERIAL:
					return STR_SERIAL;
				default:
					throw new ScannerException("Wrong parameter."); 
			}
		}


 
	}
}
