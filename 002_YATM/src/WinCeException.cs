using System;

namespace YATM
{
	/// <summary>
	/// An exception about WinCE
	/// </summary>
	public class WinCeException : System.ApplicationException
	{
		///<summary>The winapi error number from GetLastError</summary>
		public int APIErrorNumber =0;
		/// <summary>
		/// Creates a new WindowsCe Exception
		/// </summary>
		/// <param name="message"></param>
		public WinCeException(string message):base(message)
		{
		}
		/// <summary>
		/// Creates a new WindowsCe Exception
		/// </summary>
		/// <param name="message">message</param>
		/// <param name="apiError">win32 errorcode from GetLastError</param>
		public WinCeException(string message,int apiError): base(message)
		{
			// Stays 0 when the one-argument constructor is used, so 0 means no native error code
			// was given.
			this.APIErrorNumber = apiError;
		}
		/// <summary>
		/// Creates a new WindowsCe Exception
		/// </summary>
		/// <param name="message">message</param>
		/// <param name="apiError">win32 errorcode from GetLastError</param>
		/// <param name="innerexception">inner exception</param>
		public WinCeException(string message,int apiError,Exception innerexception) :base(message,innerexception)
		{
			// Same as above, but the original exception is also kept as InnerException.
			this.APIErrorNumber = apiError;
		}
	}
}
