using System.Net;
using System.Text;
using System.IO;

namespace Sage.Tools
{
	/// <summary>
	/// This class was created to send a xml 
	/// message to a web server.
	/// </summary>
	public class HttpSendService
	{
		private string _url = string.Empty;
		private string _payload = string.Empty;

		/// <summary>
		/// Constructor
		/// </summary>
		public HttpSendService()
		{
		}

		/// <summary>
		/// sets or gets the URL for the post action
		/// </summary>
		public string URL
		{
			set 
			{
				_url = value;
			}
			get 
			{
				return _url;
			}
		}

		/// <summary>
		/// sets or gets the message that will be sent through the http post action 
		/// </summary>
		public string Message
		{
			set 
			{
				_payload = value;
			}
			get 
			{
				return _payload;
			}
		}

		private WebProxy GetProxy()
		{
			// Web Proxy Source
			WebProxy _proxy = WebProxy.GetDefaultProxy();

			// GetDefaultProxy reads the system proxy settings. The logged-on user's credentials
			// are attached for proxies that require authentication.
			if ( _proxy != null )
			{
				_proxy.Credentials = CredentialCache.DefaultCredentials;
			}

			return _proxy;
		}


		/// <summary>
		/// Sends through an http post action.
		/// </summary>
		public void Send()
		{
			HttpWebRequest wreq = (HttpWebRequest)WebRequest.Create(URL);
			wreq.Proxy = GetProxy();
			// The declared charset matches the UTF8Encoding used for the body below.
			wreq.ContentType = "text/xml;charset=\"utf-8\"";
			wreq.Accept = "text/xml";
			wreq.Method = "POST";

			// This encoder writes no byte order mark, so the body starts directly with the XML.
			UTF8Encoding encoding = new UTF8Encoding();
			byte[] bytes = encoding.GetBytes( _payload );

			// The body has to be fully written and the stream closed before GetResponse. Otherwise
			// the request is never completed.
			Stream newStream = wreq.GetRequestStream();
			newStream.Write( bytes, 0, bytes.Length );
			newStream.Close();

			// The response is only used to finish the exchange. Its content is never read, and the
			// object is not disposed. A non-success status throws WebException.
			wreq.GetResponse();
		}
	}
}
