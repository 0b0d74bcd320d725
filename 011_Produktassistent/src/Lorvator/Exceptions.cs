using System;
using System.Text;

namespace Lorvator
{
    public static class Exceptions
    {
        /// <summary>The message of an exception followed by those of its inner exceptions, one a line.</summary>
        public static string GetCompleteMessage(Exception exception)
        {
            var message = new StringBuilder();
            for (var current = exception; current != null; current = current.InnerException)
            {
                if (message.Length > 0)
                    message.AppendLine();
                message.Append(current.Message);
            }
            return message.ToString();
        }
    }
}
