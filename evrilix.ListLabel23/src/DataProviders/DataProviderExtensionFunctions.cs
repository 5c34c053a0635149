using System.Data;
using System.Data.Common;

namespace evrilix.ListLabel23.DataProviders
{
    internal static class DataProviderExtensionFunctions
  {
	/// <summary>
	/// Stored procedures are never cancelled; only other command types get Cancel.
	/// </summary>
	public static void SafeCancel( this IDbCommand command )
	{
		// if the command is not a stored procedure, cancel the command to
		// abort any pending SQL operations
		if (command.CommandType != System.Data.CommandType.StoredProcedure)
		{
			command.Cancel();
		}
	}

	public static string[] ToArrayVersionIndependent( this System.Collections.Generic.IEnumerable<string> items )
	{
		return new System.Collections.Generic.List<string>(items).ToArray();
	}

  }
}
