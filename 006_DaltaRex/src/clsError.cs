using System;

namespace DaltaRex
{
	/// <summary>
	/// Summary description for clsError.
	/// </summary>
	public class clsError
	{
		public clsError()
		{
		}

		/// <summary>
		/// Repserent the Taltevan Error code
		/// 
		/// </summary>
		public enum Code
		{
            // API Errors

            /// <summary>
            /// Timeout during socket operation
            /// </summary>
            Timeout = 10000,

			/// <summary>
			/// Record not found
			/// </summary>
			RecordNotFound = 10001,
			/// <summary>
			/// Error returned when the user name is not found
			/// </summary>
			InvalidUser				= 10002,
			/// <summary>
			/// Invalid password error message
			/// </summary>
			InvalidPassword			= 10003,
			/// <summary>
			/// Communications error.  Error when exception is thown when communicationg with the vendor
			/// </summary>
			CommunicationError		= 10004,
			/// <summary>
			/// Error unpackaging XML
			/// </summary>
			XMLUnpackageError		= 10005,
			/// <summary>
			/// Database connection error
			/// </summary>
			DatabaseConnectionError	= 10006,
			/// <summary>
			/// General Application Error.  This is a generic system level error.  This could be an artificial error as a wrapper for an existing error or it could be new exception
			/// </summary>
			GeneralApplicationError = 10007,
			/// <summary>
			/// System Priority Setting not found.  Corrective Action: Add appropriate System Priority Setting!
			/// </summary>
			SystemFeeNotFound		= 10008,
			/// <summary>
			/// Request Error.  A request need to be made an error occured
			/// </summary>
			RequestError			= 10009,
			/// <summary>
			/// Parameter Missing
			/// </summary>
			ParameterMissing			= 10010,
			/// <summary>
			/// Request Is Empty
			/// </summary>
			RequestIsEmpty			= 10011,
			/// <summary>
			/// Invalid Recipient
			/// </summary>
			InvalidRecipient		= 10012,
			/// <summary>
			/// Mail Already Sent error
			/// </summary>
			MailAlreadySent			= 10013,
			/// <summary>
			/// The mail file header is invalid
			/// </summary>
			MailFileInvalid			= 10014,
			/// <summary>
			/// Insufficient Funds
			/// </summary>
			InsufficientFunds		= 10015,
			/// <summary>
			/// Batch already received
			/// </summary>
			BatchAlreadyReceived	= 10016,
			/// <summary>
			/// Invalid Btach error message
			/// </summary>
			InvalidBatch			= 10017,
			/// <summary>
			/// There was a mismatch between the Debit on the BMS account and the amount we were attempting to Credit.  And error will result
			/// </summary>
			TransactionFeeMismatch	= 10018,
			/// <summary>
			/// File I/O error
			/// </summary>
			FileIOError				= 10019,
			/// <summary>
			/// Parameter Invalid
			/// </summary>
			ParameterInvalid		= 10020,
			/// <summary>
			/// Request Invalid
			/// </summary>
			RequestInvalid			= 10021,
			/// <summary>
			/// Request Invalid
			/// </summary>
			InvalidRequest			= 10022,
			/// <summary>
			/// Batch ID is missing
			/// </summary>
			BatchMissing			= 10023,
			/// <summary>
			/// No recipients in message
			/// </summary>
			NoRecipientsInMessage	= 10024,
			/// <summary>
			/// Transaction pairs arrays are not the same size
			/// </summary>
			TransactionPairsInvalid = 10025,
			/// <summary>
			/// User Request Validation failed.  This value must be change before issuing a checksum
			/// </summary>
			UserRequestValidationFailed = 10026,
			/// <summary>
			/// Invalid account number or ID
			/// </summary>
			InvalidAccount = 10027,
			/// <summary>
			/// No Bank Account Exists
			/// </summary>
			NoBankAccount = 10028,
			/// <summary>
			/// Account Not active
			/// </summary>
			AccountNotActive = 10029,
			/// <summary>
			/// Unknown Defined Exception
			/// </summary>
			UnknownApplicationError = 10030,
			/// <summary>
			/// Version of Time Master Does not support the request
			/// </summary>
			InvalidClientControlVersion = 10031,
			/// <summary>
			/// User is Logging on With a Machine that does not have an Exchange computer defined.  A secondary password will be required for this to work
			/// </summary>
			LoginFailedMachineDifferentSecondaryPasswordRequired = 10032,

			// 10033 and 10034 are reserved.
			
			
			/// <summary>
			/// The Client is not one eth Authorized list
			/// </summary>
			InvalidClient = 10035,

			/// <summary>
			/// The profile file is blank or invalid in some way
			/// </summary>
			InvalidProfileFile = 10036,
			/// <summary>
			/// An error occured adding a user into the ACH batch setup
			/// </summary>
			ErrorCreatingACHUserName = 10037,

			/// <summary>
			/// Mail server is down
			/// </summary>
			MailServerError = 10042,

			/// <summary>
			/// Marketing Sendout has already been billed
			/// </summary>
			MarketingDebitAlreadySent = 10043,

			/// <summary>
			/// Invalid RSA key
			/// </summary>
			InvalidRSAKey = 10044,					

			/// <summary>
			/// Invalid DES key
			/// </summary>
			InvalidDESKey = 10045,					

			/// <summary>
			/// Database parameter to he db call is null
			/// </summary>
			DatabaseDeleteParameterIsNull = 10046,					

			/// <summary>
			/// Invalid Amount.  Error can be thrown if we are expecting a postive or negative amount to a banking account.  
			/// </summary>
			InvalidAmount = 10047,					

			/// <summary>
			/// TaltevanExchange received a batch that was fully received
			/// </summary>
			FundsTransferAlreadyRecieved = 10048,					


			/// <summary>
			/// File Write failed.  General error return when writing to file returns failure.
			/// </summary>
			MailFileWriteFailed = 10049,					

			/// <summary>
			/// Nothing Found For the address we are searching on.
			/// </summary>
			AddressSearchNothingFound = 10050,

			/// <summary>
			/// Cancel was rejected
			/// </summary>
			CannotCancel = 10051,

			
			/// <summary>
			/// Mailing classification ID is missing
			/// </summary>
			MarketingMailClassificationIDMissing = 10052,		
			
			/// <summary>
			/// Marketing Mail has not been classified for approval
			/// </summary>
			MarketingMailClassificationNotApproved = 10053,		
			
			/// <summary>
			/// The command codes make the classification invalid
			/// </summary>
			MarketingMailClassifiedCommercialCodeMismatch = 10054,		
			
			/// <summary>
			/// The mailing list was removed from the account
			/// </summary>
			MarketingMailClassifiedMarketingListMissing = 10055		
		}
	}
}
