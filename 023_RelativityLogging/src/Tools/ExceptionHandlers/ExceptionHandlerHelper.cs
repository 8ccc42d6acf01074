using System;

namespace Relativity.Logging.Tools.ExceptionHandlers
{
	internal class ExceptionHandlerHelper
	{
		/// <summary>
		/// Takes an action that doesn't return anything, catches exceptions, and log an error message.
		/// </summary>
		/// <param name="action"></param>
		/// <param name="message"></param>
		public static void Execute(Action action, string message)
		{
			try
			{
				action();
			}
			catch (Exception ex)
			{
				InternalLogger.Write($"{message} Error: {ex}");
			}
		}

		/// <summary>
		/// Takes an action that does returns type T, catches exceptions, and log an error message while returning a default value.
		/// </summary>
		/// <param name="action"></param>
		/// <param name="message"></param>
		public static T Execute<T>(Func<T> action, string message)
		{
			//create a default value to return in case of an error
			var retVal = default(T);

			try
			{
				retVal = action();
			}
			catch (Exception ex)
			{
				//log internally why and what action happened when retVal was returned
				InternalLogger.Write($"{message} Returning {retVal} Error: {ex}");
			}
			return retVal;
		}
	}
}
