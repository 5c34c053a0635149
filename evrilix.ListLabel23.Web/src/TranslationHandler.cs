using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web;

namespace evrilix.ListLabel23.Web
{
  /// <summary>
  /// A translation handler for the <see cref="evrilix.ListLabel23.Web.LlWebResources"/> enum, that loads the resource strings from the engine.
  /// </summary>
  internal class TranslationHandler
  {
    private readonly Dictionary<LlWebResources, string> _localizedStrings;

    /// <summary>
    /// Creates a new translation handler instance.
    /// </summary>
    /// <param name="ll">A <see cref="evrilix.ListLabel23.ListLabel"/> instance that is used to access the <see cref="evrilix.ListLabel23.LlCore23"/> method <see cref="LlCore23.LlGetOption(LlConfigurationOption)"/>.</param>
    public TranslationHandler(ListLabel ll)
    {
      _localizedStrings = new Dictionary<LlWebResources, string>();
      IntPtr listLabelResources = ll.Core.LlGetOption(LlConfigurationOption.ListLabelResourcesDLL);
      StringBuilder sb = new StringBuilder(1024);

      foreach (LlWebResources resourceID in Enum.GetValues(typeof(LlWebResources))) {
        _localizedStrings.Add(resourceID, AddString(listLabelResources, resourceID, sb));
      }
    }

    /// <summary>
    /// Gets the localized string as a plain .NET string.
    /// </summary>
    /// <param name="stringRessourceID">The requested string resource ID.</param>
    /// <returns>The localized string as a plain .NET string.</returns>
    internal string GetRaw(LlWebResources stringRessourceID)
    {
      return _localizedStrings[stringRessourceID];
    }

    /// <summary>
    /// Gets the localized string encoded for the use in html.
    /// </summary>
    /// <param name="stringRessourceID">The requested string resource ID.</param>
    /// <returns>The localized string encoded for the use in html.</returns>
    internal string GetAsHtml(LlWebResources stringRessourceID)
    {
      return HttpUtility.HtmlEncode(GetRaw(stringRessourceID));
    }

    /// <summary>
    /// Gets the localized string encoded for the use as an html attribute.
    /// </summary>
    /// <param name="stringRessourceID">The requested string resource ID.</param>
    /// <returns>The localized string encoded for the use as an html attribute.</returns>
    internal string GetAsHtmlAttribute(LlWebResources stringRessourceID)
    {
      return HttpUtility.HtmlAttributeEncode(GetRaw(stringRessourceID));
    }

    /// <summary>
    /// Gets the localized string encoded as a JavaScript string.
    /// </summary>
    /// <param name="stringRessourceID">The requested string resource ID.</param>
    /// <returns>The localized string encoded as a JavaScript string.</returns>
    internal string GetAsJsString(LlWebResources stringRessourceID)
    {
      return HttpUtility.JavaScriptStringEncode(GetRaw(stringRessourceID));
    }

    //this one loads a string from the ll file and adds it to the collection, returns the inserted string
    private string AddString( /*HLIB*/ IntPtr library, LlWebResources id, StringBuilder builder)
    {
      int result = NativeMethods.LoadString(library, (uint)id, builder, builder.Capacity+1);
      string resultStr = "[unknown string id]";
      if (result != 0 && !_localizedStrings.ContainsKey(id)) {
        resultStr = builder.ToString();
      }
      builder.Clear();
      return resultStr;
    }
  }
}
