using System;

namespace MidaVik.SharpZipLib
{
	/// <summary>
	/// Base ApplicationException for use in the library
	/// </summary>	
	[Serializable]
	public class SharpZipBaseException : ApplicationException
	{
		#region Constructors
		/// <summary>
		/// Deserialization constructor
		/// </summary>
		/// <param name="info"><see cref="System.Runtime.Serialization.SerializationInfo"/> for this constructor</param>
		/// <param name="context"><see cref="System.Runtime.Serialization.StreamingContext"/> for this constructor</param>
		protected SharpZipBaseException(
			System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context) 
			: base(info, context)
		{
		}

		/// <summary>
		/// Default constructor
		/// </summary>
		public SharpZipBaseException()
		{
		}
		
		/// <summary>
		/// Create an instance with a specific message
		/// </summary>
		/// <param name="message">The message for this instance</param>
		public SharpZipBaseException(string message) : base(message)
		{
		}
		
		/// <summary>
		/// Create an instance with a specific message and an innerExceptionClass
		/// </summary>
		/// <param name="message">The message for this instance</param>
		/// <param name="innerException">The exception that caused this instance</param>
		public SharpZipBaseException(string message, Exception innerException) : base(message, innerException)
		{
		}
		#endregion
	}
}
