// Stand-in for the browser URL-history library (UrlHistoryLibrary): it read the pages of the
// plug-in's discussion group from the web browser's history. Plain: the history is empty.
using System.Collections.Generic;

namespace UrlHistoryLibrary
{
  public static class URL_Helper
  {
    public static List<string> GetGoogleGroupUrlHistory() { return new List<string>(); }
  }
}
