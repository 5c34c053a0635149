namespace evrilix.ListLabel23.DataProviders
{
  using System;
  using System.Collections.Generic;
  using System.ComponentModel;
  using System.Data;
  using System.Diagnostics;
  using System.IO;
  using System.Reflection;
  using System.Text.RegularExpressions;

  /// <summary>
  /// Contains helper methods for the data providers.
  /// </summary>
  [EditorBrowsable(EditorBrowsableState.Never)]
  [Browsable(false)]
  public class DataProviderHelper
  {
    /// <summary>
    /// Tries to get the 'real' type of a System.Data.SQLite.SQLiteConnection object, below called 'handle'. Size of these type is greater than 0x7FFFFF, so missing
    /// properties were needed to add manually. Thats why creating the type from the current AppDomain is mandatory.
    /// <para>
    /// 1. Get the modules (=libs) loaded by the cmllxx/cxllxx library and match them to certain libname patterns (=library of version xy).
    /// </para>
    /// <para>
    /// 2. Copy lib temporarly to %temp% dir if the lib is remote located, otherwise use the lib from the local directory.
    /// </para>
    /// <para>
    /// 3. Load the assembly from this path, and create a type via the String 'System.Data.SQLite.SQLiteConnection'.
    /// </para>
    /// </summary>
    /// <returns>
    /// Returns the 'real' type of a System.Data.SQLite.SQLiteConnection object, or null if the type could not be created.
    /// </returns>
    public static Type GetSQLiteConnectionType()
    {

      // IntPtr.Size is 4 in a 32-bit process, so the x86 or x64 driver matches the process
      // bitness.
      string currentProcessFileName = (IntPtr.Size == 4) ? @"System.Data.SQLite.x86.dll" : @"System.Data.SQLite.x64.dll";

      string result = string.Empty;
      // Finds the loaded native engine module of the matching bitness; the first module whose name
      // matches decides the directory.
      string regexPattern = (IntPtr.Size == 4) ? @"cmll\d{2}.dll" : @"cxll\d{2}.dll";
      foreach (ProcessModule m in Process.GetCurrentProcess().Modules)
      {
        if (Regex.IsMatch(m.ModuleName, regexPattern, RegexOptions.IgnoreCase))
        {             
          string path = Path.GetDirectoryName(m.FileName);  
        
          // directory is remote:
          if (IsUnc(path))
          {
            string pathIfRemote = Path.Combine(path, currentProcessFileName);
            string tempPath = Path.Combine(Path.GetTempPath(), currentProcessFileName);
            try
            {
              // IOException is ignored, so a copy left in temp by an earlier run is used. If there
              // is none, File.Exists below reports the missing file.
              File.Copy(pathIfRemote, tempPath, true);
            }
            catch (IOException)
            {
            }
            result = tempPath;
            break;
          }

          result = Path.Combine(path, currentProcessFileName);
          break;
        }
      }

      // An empty result means no matching engine module is loaded in this process.
      if (result.Length == 0)
      {
        throw new ListLabelException("The InMemoryDataProvider requires a ListLabel instance to be created first.");
      }
      if (!File.Exists(result))
      {
        throw new ListLabelException("The required file '" + currentProcessFileName + "' is not available. Search path: " + result);
      }
      // LoadFile loads from this exact path; GetType returns null if the assembly lacks the type.
      return Assembly.LoadFile(result).GetType("System.Data.SQLite.SQLiteConnection");
    }

    /// <summary>
    /// Relative or unparseable paths count as not UNC.
    /// </summary>
    private static bool IsUnc(string directory)
    {
      Uri uriPath = null;
      if (!Uri.TryCreate(directory, UriKind.Absolute, out uriPath))
      {
        return false;
      }
      return uriPath.IsUnc;
    } 


    /// <summary>
    /// Debug output of table information.
    /// </summary>
    /// <param name="logger"></param>
    /// <param name="dataTable"></param>
    public static void LogDataTableStructure(ILlLogger logger, DataTable dataTable)
    {
      // Checked first so nothing is formatted when this level and category are off.
      if (logger.WantOutput(LogLevels.Info, LogCategory.DataProvider))
      {
        logger.Info(LogCategory.DataProvider, "Table: {0}", dataTable.TableName);

        foreach (DataColumn column in dataTable.Columns)
        {
          logger.Info(LogCategory.DataProvider, "  Column: {0} [{1}]", column.ColumnName, column.DataType.ToString());
        }
      }
    }


    /// <summary>
    /// Adds every descendant of tableName depth-first. The Contains check stops recursion on cyclic
    /// relations and prevents duplicates. tableName itself is added only if a cycle leads back to
    /// it. With null Relations the list is unchanged.
    /// </summary>
    public static void GetChildTableNames(IDataProvider provider, string tableName, ref List<string> list)
    {
      if (provider.Relations == null)
      {
        return;
      }

      foreach (var relation in provider.Relations)
      {
        if (relation.ParentTableName == tableName)
        {
          if (!list.Contains(relation.ChildTableName))
          {
            list.Add(relation.ChildTableName);
            GetChildTableNames(provider, relation.ChildTableName, ref list);
          }
        }
      }
    }
  }
}
