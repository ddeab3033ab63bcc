using System;
using System.Configuration;
using System.Net;
using System.Web.Services.Protocols;

namespace Bentley.ECOM.SharePointPlugin
{
	/// <summary>
	/// Helper class to populate web requests with configuration values.
	/// </summary>
	class WebRequestConfiguration
	{
		private static int s_timeout = -1;
		
		static WebRequestConfiguration()
		{
			// initialize the time out to its default value
			s_timeout = -1;

			// determine if env variable has been set
			string envValue = System.Environment.GetEnvironmentVariable("SPHttpTimeout");
			if(envValue == null || envValue.Trim().Length == 0)
			{
				// fall back to the application settings
				envValue = ConfigurationManager.AppSettings["SPHttpTimeout"];
			}

			if(envValue != null)
			{
				// get rid of whitespace from the values
				envValue = envValue.Trim();

				try
				{
					s_timeout = Int32.Parse(envValue) * 1000;
				}
				catch(Exception)
				{
					s_timeout = -1;
				}
			}
		}

		public static void ApplySettings(HttpWebRequest request, string connectionGroupName, ICredentials credentials)
		{
			if(request == null)
			{
				throw new ArgumentNullException("request");
			}

			request.ConnectionGroupName					= connectionGroupName;
			request.Credentials							= credentials;
			request.UnsafeAuthenticatedConnectionSharing= true;
			request.PreAuthenticate						= true;

			if(s_timeout > -1)
			{
				request.Timeout							= s_timeout;
			}
		}

		public static void ApplySettings(SoapHttpClientProtocol request, string connectionGroupName, ICredentials credentials)
		{
			if(request == null)
			{
				throw new ArgumentNullException("request");
			}

			request.ConnectionGroupName					= connectionGroupName;
			request.Credentials							= credentials;
			request.UnsafeAuthenticatedConnectionSharing= true;
			request.PreAuthenticate						= true;

			if(s_timeout > -1)
			{
				request.Timeout							= s_timeout;
			}
		}
	}
}
