/*
 * Fetches a web page with an HTTP request and returns its body as UTF-8 text with its lines
 * rejoined by CRLF; any failure gives an empty string.
 */
using System;
using System.Linq;
using System.Text;
using System.Net;
using System.IO;

namespace EvvaRia
{
    class HttpPageCodeEBS
    {
        public string Code(string PageWeb)
        {

            try
            {
                // A WebProxy with no address sends the request directly, not through the system's
                // default proxy.
                WebProxy p = new WebProxy();
                HttpWebRequest r;
                r = (HttpWebRequest)WebRequest.Create(PageWeb);
                r.Proxy = p;
                r.KeepAlive = true;
                r.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 6.0; es-ES; rv:1.9.1.2) Gecko/20090729 Firefox/3.5.2 (.NET CLR 3.5.30729)";
                r.Accept = "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8";
                r.ContentType = "text/html; charset=UTF-8";
                r.Headers.Set(HttpRequestHeader.AcceptLanguage, "es-es,es;q=0.8,en-us;q=0.5,en;q=0.3");
                r.Headers.Set(HttpRequestHeader.KeepAlive, "300");

                StringBuilder result = new StringBuilder("");
                // The body is read as UTF-8 whatever charset the response declares.
                using (WebResponse wrsp = r.GetResponse())
                using (StreamReader sr = new StreamReader(wrsp.GetResponseStream(), Encoding.UTF8))
                {
                    string tmp = "";

                    // The first line is appended alone and later lines get a leading "\r\n", so
                    // the result has no trailing line break and both LF and CRLF endings come back
                    // as CRLF.
                    tmp = sr.ReadLine();
                    if (tmp != null)
                    {
                        result.Append(tmp);
                    }

                    while (tmp != null)
                    {
                        tmp = sr.ReadLine();
                        if (tmp != null)
                        {
                            result.Append("\r\n" + tmp);
                        }
                    }

                    sr.Close();
                    return result.ToString();
                }
            }
            catch (Exception)
            {
                // A page that can't be read has no text.
                return "";
            }

        }
    }
}
