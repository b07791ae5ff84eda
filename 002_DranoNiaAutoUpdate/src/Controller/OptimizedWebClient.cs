using System;
using System.Net;

namespace DranoNia.AutoUpdate.Controller
{
  /// <summary>
  /// Optimized WebClient with disabled keep-alive attribute in GetWebRequest method
  /// </summary>
  class OptimizedWebClient : WebClient
  {
    protected override WebRequest GetWebRequest(Uri address)
    {
      HttpWebRequest request = (HttpWebRequest)base.GetWebRequest(address);
      // Each request opens a new connection that is closed afterwards, the same as the feed
      // request.
      request.KeepAlive = false;
      return request;
    }
  }
}
