' Defines the data contracts and string-constant tables for a Point4More REST API, covering cash
' card request bodies, a cash card response, and nested success, error and request metadata
' objects. Response and metadata classes map prefixed fields to camelCase JSON names through
' DataMember attributes. Numeric fields start at Integer.MinValue or Long.MinValue as a "not set"
' marker, and each ToText skips those, so an absent value is not shown as zero. The response
' ToText builds a multi-line debug dump by appending the ToText output of each nested info object.
' Millisecond Unix timestamps are turned into local calendar dates by read-only properties.
Imports System.Runtime.Serialization
Imports RestSharp
Imports Newtonsoft.Json.Linq

Namespace Point4More


    ''' <summary>
    ''' Carries the success code, which can be compared against CPoint4More_SuccessCodeEnumeration
    ''' values.
    ''' </summary>
    <DataContractAttribute(Namespace:="successInfo")> Public Class CPoint4More_SuccessInfo
        <DataMemberAttribute(Name:="successCode")> Public m_strSuccessCode As String

        ''' <summary>
        ''' Always emits the header line; the code line is added only when a code is present, so an
        ''' empty object still yields one line.
        ''' </summary>
        Public Function ToText() As String
            Dim oResult As String
            oResult = "   SuccessInfo: " + vbCrLf
            If Not m_strSuccessCode Is Nothing Then oResult = oResult + "   SuccessCode:" + m_strSuccessCode + vbCrLf

            Return oResult
        End Function
    End Class
    ''' <summary>
    ''' Carries the error code and message; the code can be compared against
    ''' CPoint4More_ErrorCodeEnumeration or CPoint4More_CashCard_ErrorCodeEnumeration values.
    ''' </summary>
    <DataContractAttribute(Namespace:="errorInfo")> Public Class CPoint4More_ErrorInfo
        <DataMemberAttribute(Name:="errorCode")> Public m_strErrorCode As String
        <DataMemberAttribute(Name:="errorMessage")> Public m_strErrorMessage As String

        ''' <summary>
        ''' Each line is added only for a non-null field, so a null code with a set message prints
        ''' just the header and the message.
        ''' </summary>
        Public Function ToText() As String
            Dim oResult As String
            oResult = "   ErrorInfo: " + vbCrLf
            If Not m_strErrorCode Is Nothing Then oResult = oResult + "      ErrorCode:" + m_strErrorCode + vbCrLf
            If Not m_strErrorMessage Is Nothing Then oResult = oResult + "      ErrorMessage:" + m_strErrorMessage + vbCrLf

            Return oResult
        End Function
    End Class
    <DataContractAttribute(Namespace:="requestInfo")> Public Class CPoint4More_RequestInfo
        <DataMemberAttribute(Name:="requestCode")> Public m_strRequestCode As String
        ''' <summary>
        ''' Integer.MinValue marks the duration as unset, so ToText can tell it apart from a real 0
        ''' ms duration.
        ''' </summary>
        <DataMemberAttribute(Name:="executionDurationMSec")> Public m_iExecutionDurationMSec As Integer = Integer.MinValue
        ''' <summary>
        ''' A Boolean has no unset marker, so ToText always prints it and an unset value shows as
        ''' False.
        ''' </summary>
        <DataMemberAttribute(Name:="successful")> Public m_bSuccessful As Boolean
        ''' <summary>
        ''' Long.MinValue plays the same "unset" role as the duration marker above.
        ''' </summary>
        <DataMemberAttribute(Name:="responseSendTimestamp")> Public m_iResponseSendTimestamp As Long = Long.MinValue

        Public Function ToText() As String
            Dim oResult As String
            oResult = "   RequestInfo: " + vbCrLf
            If Not m_strRequestCode Is Nothing Then oResult = oResult + "      m_strRequestCode:" + m_strRequestCode + vbCrLf
            ' An unset duration (-2147483648) is skipped here, while a measured 0 is printed as
            ' "0".
            If m_iExecutionDurationMSec <> Integer.MinValue Then oResult = oResult + "      ExecutionDurationMSec:" + m_iExecutionDurationMSec.ToString + vbCrLf
            oResult = oResult + "      Successful:" + m_bSuccessful.ToString + vbCrLf
            If m_iResponseSendTimestamp <> Long.MinValue Then oResult = oResult + "      ResponseSendTimestamp:" + m_iResponseSendTimestamp.ToString + vbCrLf

            Return oResult
        End Function


    End Class
    ''' <summary>
    ''' Has no ToText and no sentinel, so a missing timestamp cannot be told apart from 0 here.
    ''' </summary>
    <DataContractAttribute(Namespace:="birthdate")> Public Class CPoint4More_Birthdate
        <DataMemberAttribute(Name:="unixTimeStamp")> Public m_iUnixTimeStamp As Long
        <DataMemberAttribute(Name:="timeAgo")> Public m_strTimeAgo As String
        <DataMemberAttribute(Name:="timeUntil")> Public m_strTimeUntil As String

    End Class
    ''' <summary>
    ''' Shared ReadOnly strings rather than an Enum, so they compare directly with the code strings
    ''' held in the success info.
    ''' </summary>
    Public Class CPoint4More_SuccessCodeEnumeration
        Public Shared ReadOnly USER_SUCCESSFULLY_REGISTERED As String = "USER_SUCCESSFULLY_REGISTERED"
        Public Shared ReadOnly SUCCESSFULLY_REDEEMED_COUPON As String = "SUCCESSFULLY_REDEEMED_COUPON"
        Public Shared ReadOnly PASSWORD_SUCCESSFULLY_UPDATED As String = "PASSWORD_SUCCESSFULLY_UPDATED"

    End Class
    ''' <summary>
    ''' Error codes for the general API, compared as plain strings with m_strErrorCode.
    ''' </summary>
    Public Class CPoint4More_ErrorCodeEnumeration
        Public Shared ReadOnly COUPON_ALREADY_REDEEMED_BY_USER As String = "COUPON_ALREADY_REDEEMED_BY_USER"
        Public Shared ReadOnly COUPON_DOES_NOT_EXIST As String = "COUPON_DOES_NOT_EXIST"
        Public Shared ReadOnly COUPON_TYPE_BURN_CANNOT_BE_REDEEMED_BY_API As String = "COUPON_TYPE_BURN_CANNOT_BE_REDEEMED_BY_API"
        Public Shared ReadOnly KEY_CODE_DOES_NOT_EXIST As String = "KEY_CODE_DOES_NOT_EXIST"
        Public Shared ReadOnly NO_VALID_ADDRESS As String = "NO_VALID_ADDRESS"
        Public Shared ReadOnly NOT_ENOUGH_BALANCE_FOR_BURN As String = "NOT_ENOUGH_BALANCE_FOR_BURN"
        Public Shared ReadOnly NOT_ENOUGH_POINTS_FOR_REDEEM As String = "NOT_ENOUGH_POINTS_FOR_REDEEM"
        Public Shared ReadOnly USER_KEY_DEACTIVATED As String = "USER_KEY_DEACTIVATED"
        Public Shared ReadOnly USER_KEY_DOES_NOT_EXIST As String = "USER_KEY_DOES_NOT_EXIST"
        Public Shared ReadOnly USER_REFERENCE_CODE_DOES_NOT_EXIST As String = "USER_REFERENCE_CODE_DOES_NOT_EXIST"

    End Class
    ''' <summary>
    ''' The short codes are kept exactly as given; no meaning is attached to them anywhere in this
    ''' code.
    ''' </summary>
    Public Class CPoint4More_UserStatusCodeEnumeration
        Public Shared ReadOnly NAC As String = "NAC"
        Public Shared ReadOnly CRU As String = "CRU"
        Public Shared ReadOnly APU As String = "APU"
        Public Shared ReadOnly RGU As String = "RGU"
        Public Shared ReadOnly DLU As String = "DLU"

    End Class
    ''' <summary>
    ''' Gender codes, held as strings for direct comparison with the values exchanged with the API.
    ''' </summary>
    Public Class CPoint4More_GenderCodeEnumeration
        Public Shared ReadOnly NA As String = "NA"
        Public Shared ReadOnly M As String = "M"
        Public Shared ReadOnly F As String = "F"

    End Class
    ''' <summary>
    ''' Same codes as the values listed beside m_strCashCardStatusCode in the response class,
    ''' available as named constants.
    ''' </summary>
    Public Class CPoint4More_CashCard_StatusCodeEnumeration
        Public Shared ReadOnly CCNA As String = "CCNA"
        Public Shared ReadOnly CCA As String = "CCA"
        Public Shared ReadOnly CCDA As String = "CCDA"
        Public Shared ReadOnly CCEX As String = "CCEX"
        Public Shared ReadOnly CCEM As String = "CCEM"

    End Class
    ''' <summary>
    ''' Error codes for cash card calls; several concern the original transaction and uuid fields
    ''' sent in the book and cancel requests.
    ''' </summary>
    Public Class CPoint4More_CashCard_ErrorCodeEnumeration
        Public Shared ReadOnly CANCEL_CONDITIONS_WRONG As String = "CANCEL_CONDITIONS_WRONG"
        Public Shared ReadOnly CASHCARD_ALREADY_ACTIVATED As String = "CASHCARD_ALREADY_ACTIVATED"
        Public Shared ReadOnly CASHCARD_CANNOT_BE_ACTIVATED_WITH_CUSTOM_AMOUNT As String = "CASHCARD_CANNOT_BE_ACTIVATED_WITH_CUSTOM_AMOUNT"
        Public Shared ReadOnly CASHCARD_CODE_DOES_NOT_EXIST As String = "CASHCARD_CODE_DOES_NOT_EXIST"
        Public Shared ReadOnly CASHCARD_DIFFERS_FROM_CASHCARD_OF_ORIGINAL_TRANSACTION As String = "CASHCARD_DIFFERS_FROM_CASHCARD_OF_ORIGINAL_TRANSACTION"
        Public Shared ReadOnly CASHCARD_EXPIRED As String = "CASHCARD_EXPIRED"
        Public Shared ReadOnly CASHCARD_IS_NOT_ACTIVATED As String = "CASHCARD_IS_NOT_ACTIVATED"
        Public Shared ReadOnly CASHCARD_NOT_ACCEPTED As String = "CASHCARD_NOT_ACCEPTED"
        Public Shared ReadOnly CASHCARD_NOT_ENOUGH_BALANCE As String = "CASHCARD_NOT_ENOUGH_BALANCE"
        Public Shared ReadOnly CASHCARD_MAX_ACTIVATION_AMOUNT_EXCEEDED As String = "CASHCARD_MAX_ACTIVATION_AMOUNT_EXCEEDED"
        Public Shared ReadOnly CASHCARD_MIN_ACTIVATION_AMOUNT_NOT_REACHED As String = "CASHCARD_MIN_ACTIVATION_AMOUNT_NOT_REACHED"
        Public Shared ReadOnly CASHCARD_PIN_INCORRECT As String = "CASHCARD_PIN_INCORRECT"
        Public Shared ReadOnly ORIGINAL_TRANSACTION_DOES_NOT_EXIST As String = "ORIGINAL_TRANSACTION_DOES_NOT_EXIST"
        Public Shared ReadOnly ORIGINAL_TRANSACTION_UUID_DOES_NOT_EXIST As String = "ORIGINAL_TRANSACTION_UUID_DOES_NOT_EXIST"
        Public Shared ReadOnly ORIGINAL_TRANSACTION_WAS_CANCELLED As String = "ORIGINAL_TRANSACTION_WAS_CANCELLED"
        Public Shared ReadOnly TRANSACTION_ALREADY_CHARGED_BACK As String = "TRANSACTION_ALREADY_CHARGED_BACK"
        Public Shared ReadOnly TRANSACTION_CANNOT_BE_CHARGED_BACK As String = "TRANSACTION_CANNOT_BE_CHARGED_BACK"
        Public Shared ReadOnly TRANSACTION_CURRENCY_DIFFERS_FROM_CASHCARD_CURRENCY As String = "TRANSACTION_CURRENCY_DIFFERS_FROM_CASHCARD_CURRENCY"
        Public Shared ReadOnly TRANSACTION_NOT_ALLOWED As String = "TRANSACTION_NOT_ALLOWED"
        Public Shared ReadOnly TRANSACTION_UUID_ALREADY_EXISTS As String = "TRANSACTION_UUID_ALREADY_EXISTS"
    End Class


    ''' <summary>
    ''' Unlike the response classes, these fields carry no DataMember names and are spelled in
    ''' camelCase, so each member name matches the key it stands for. Both 2d and 1d card code
    ''' fields exist side by side.
    ''' </summary>
    <DataContractAttribute(Namespace:="")> Public Class CPoint4More_APIRequest_CashCard_Details
        Public transactionUuid As String
        Public cashCardCode2d As String
        Public cashCardCode1d As String
        Public clientId As Integer 'store id, not terminal id
        Public operatorId As String
    End Class
    <DataContractAttribute(Namespace:="")> Public Class CPoint4More_APIRequest_CashCard_BookCashCardTransaction
        Public transactionUuid As String
        Public transactionDateTime As Long '1574416671000(= number of milliseconds since 1970)
        Public cashCardCode2d As String
        Public cashCardCode1d As String
        Public clientId As Integer 'store id, not terminal id
        Public operatorId As String
        Public check As Boolean
        Public transactionTypeCode As String '"ACRG" = accrual, "BURN" = burn
        Public receiptNumber As String
        ''' <summary>
        ''' Refers to an earlier transaction, matching the ORIGINAL_TRANSACTION_* and
        ''' CASHCARD_DIFFERS_FROM_CASHCARD_OF_ORIGINAL_TRANSACTION error codes.
        ''' </summary>
        Public originalTransactionUuid As String
        ''' <summary>
        ''' A plain Integer with no unset marker, so an amount never assigned goes out as 0.
        ''' </summary>
        Public amount As Integer
        Public currencyCode As String
    End Class
    ''' <summary>
    ''' A cancel carries its own transactionUuid plus the originalTransactionUuid of the transaction
    ''' it targets; the error table includes TRANSACTION_UUID_ALREADY_EXISTS and
    ''' ORIGINAL_TRANSACTION_WAS_CANCELLED for these fields.
    ''' </summary>
    <DataContractAttribute(Namespace:="")> Public Class CPoint4More_APIRequest_CashCard_CancelCashCardTransaction
        Public transactionUuid As String
        Public transactionDateTime As Long
        Public originalTransactionUuid As String
        Public cashCardCode2d As String
        Public cashCardCode1d As String
        Public clientId As Integer 'store id, not terminal id
        Public operatorId As String
        Public reasonDescription As String
    End Class

    ''' <summary>
    ''' One response shape serves all cash card calls; fields a call does not fill keep their
    ''' sentinel or Nothing.
    ''' </summary>
    <DataContractAttribute(Namespace:="")> Public Class CPoint4More_APIResponse_CashCard
        <DataMemberAttribute(Name:="transactionUuid")> Public m_strTransactionUuid As String
        <DataMemberAttribute(Name:="check")> Public m_bCheck As Boolean
        ''' <summary>
        ''' Because it starts as "" instead of Nothing, ToText prints this line even when no code
        ''' was ever assigned.
        ''' </summary>
        <DataMemberAttribute(Name:="cashCardCode2d")> Public m_strCashCardCode2d As String = "" 'SPECIAL, do not search in json
        <DataMemberAttribute(Name:="cashCardCode1d")> Public m_strCashCardCode1d As String = ""  'SPECIAL, do not search in json
        <DataMemberAttribute(Name:="cashCardStatusCode")> Public m_strCashCardStatusCode As String 'valid values: CCNA  = not activated, CCA= activated, CCDA = deactivated, CCEX = expired, CCEM = empty(balance 0)
        ''' <summary>
        ''' Integer.MinValue means "no balance received", which keeps a real balance of 0 visible in
        ''' ToText.
        ''' </summary>
        <DataMemberAttribute(Name:="cashCardBalance")> Public m_iCashCardBalance As Integer = Integer.MinValue
        <DataMemberAttribute(Name:="cashCardBalanceBeforeTransaction")> Public m_iCashCardBalanceBeforeTransaction As Integer = Integer.MinValue 'filled for every sell- and charge-back transaction
        <DataMemberAttribute(Name:="cashCardBalanceAfterTransaction")> Public m_iCashCardBalanceAfterTransaction As Integer = Integer.MinValue 'filled for every sell- and charge-back transaction
        <DataMemberAttribute(Name:="currencyCode")> Public m_strCurrencyCode As String
        ''' <summary>
        ''' The ActivationDate property reads this; left at Long.MinValue, the millisecond addition
        ''' there overflows and the property falls back to the default DateTime.
        ''' </summary>
        <DataMemberAttribute(Name:="activationDate")> Public m_iActivationDate As Long = Long.MinValue '  1582761661237 (number of milliseconds since 1970)
        <DataMemberAttribute(Name:="expirationDate")> Public m_iExpirationDate As Long = Long.MinValue ' 1582761661237 (number of milliseconds since 1970)
        <DataMemberAttribute(Name:="activationBalance")> Public m_iActivationBalance As Integer = Integer.MinValue
        <DataMemberAttribute(Name:="minAmount")> Public m_iMinAmount As Integer = Integer.MinValue
        <DataMemberAttribute(Name:="maxAmount")> Public m_iMaxAmount As Integer = Integer.MinValue
        <DataMemberAttribute(Name:="successInfo")> Public m_oSuccessInfo As CPoint4More_SuccessInfo
        <DataMemberAttribute(Name:="errorInfo")> Public m_oErrorInfo As CPoint4More_ErrorInfo
        <DataMemberAttribute(Name:="requestInfo")> Public m_oRequestInfo As CPoint4More_RequestInfo


        ''' <summary>
        ''' Adds the milliseconds to a 1970-01-01 midnight base, converts to local time, then keeps
        ''' only the date. A value just after midnight UTC lands on the previous day in a zone
        ''' behind UTC.
        ''' </summary>
        Public ReadOnly Property ActivationDate As DateTime
            Get
                ' An out-of-range value, including the Long.MinValue marker, makes AddMilliseconds
                ' throw; the empty Catch then lets the getter end without Return, so it yields the
                ' default DateTime instead of an error.
                Try
                    Dim oDate As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
                    oDate = oDate.AddMilliseconds(m_iActivationDate)
                    ' The base has Unspecified kind, which ToLocalTime treats as UTC, so the epoch
                    ' offset is read as UTC milliseconds.
                    oDate = oDate.ToLocalTime
                    ' Drops the time of day, so callers compare whole dates only.
                    Return oDate.Date
                Catch ex As Exception

                End Try
            End Get
        End Property
        ''' <summary>
        ''' Same conversion and same fallback to the default DateTime as ActivationDate, applied to
        ''' the expiration timestamp.
        ''' </summary>
        Public ReadOnly Property ExpirationDate As DateTime
            Get
                Try
                    Dim oDate As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
                    oDate = oDate.AddMilliseconds(m_iExpirationDate)
                    oDate = oDate.ToLocalTime
                    Return oDate.Date
                Catch ex As Exception

                End Try
            End Get
        End Property


        ''' <summary>
        ''' Dumps every field that is set, one per line; sentinel and Nothing values are left out
        ''' except the Check flag and the two card code fields.
        ''' </summary>
        Public Function ToText() As String
            Dim oResult As String
            oResult = "CashCardDetails: " + vbCrLf
            If Not m_strTransactionUuid Is Nothing Then oResult = oResult + "   TransactionUuid:" + m_strTransactionUuid + vbCrLf
            ' Always printed because a Boolean has no unset marker.
            oResult = oResult + "   Check: " + m_bCheck.ToString + vbCrLf
            If Not m_strCashCardStatusCode Is Nothing Then oResult = oResult + "   CashCardStatusCode:" + m_strCashCardStatusCode + vbCrLf
            ' Prints "CashCardCode2d:" with an empty value whenever the field still holds its ""
            ' initial value.
            If Not m_strCashCardCode2d Is Nothing Then oResult = oResult + "   CashCardCode2d:" + m_strCashCardCode2d + vbCrLf
            If Not m_strCashCardCode1d Is Nothing Then oResult = oResult + "   CashCardCode1d:" + m_strCashCardCode1d + vbCrLf
            If m_iCashCardBalance <> Integer.MinValue Then oResult = oResult + "   CashCardBalance:" + m_iCashCardBalance.ToString + vbCrLf
            If m_iCashCardBalanceBeforeTransaction <> Integer.MinValue Then oResult = oResult + "   CashCardBalanceBeforeTransaction:" + m_iCashCardBalanceBeforeTransaction.ToString + vbCrLf
            If m_iCashCardBalanceAfterTransaction <> Integer.MinValue Then oResult = oResult + "   CashCardBalanceAfterTransaction:" + m_iCashCardBalanceAfterTransaction.ToString + vbCrLf
            If Not m_strCurrencyCode Is Nothing Then oResult = oResult + "   CurrencyCode:" + m_strCurrencyCode + vbCrLf
            ' Prints the raw millisecond count, not the converted ActivationDate property.
            If m_iActivationDate <> Long.MinValue Then oResult = oResult + "   ActivationDate:" + m_iActivationDate.ToString + vbCrLf
            If m_iExpirationDate <> Long.MinValue Then oResult = oResult + "   ExpirationDate:" + m_iExpirationDate.ToString + vbCrLf
            If m_iActivationBalance <> Integer.MinValue Then oResult = oResult + "   ActivationBalance:" + m_iActivationBalance.ToString + vbCrLf
            If m_iMinAmount <> Integer.MinValue Then oResult = oResult + "   MinAmount:" + m_iMinAmount.ToString + vbCrLf
            If m_iMaxAmount <> Integer.MinValue Then oResult = oResult + "   MaxAmount:" + m_iMaxAmount.ToString + vbCrLf
            ' The nested ToText already starts with its own header and ends with vbCrLf, so the
            ' label shows twice and a blank line follows each nested block.
            If Not m_oSuccessInfo Is Nothing Then oResult = oResult + "   SuccessInfo:" + m_oSuccessInfo.ToText + vbCrLf
            If Not m_oErrorInfo Is Nothing Then oResult = oResult + "   ErrorInfo:" + m_oErrorInfo.ToText + vbCrLf
            If Not m_oRequestInfo Is Nothing Then oResult = oResult + "   RequestInfo:" + m_oRequestInfo.ToText + vbCrLf

            Return oResult
        End Function
    End Class

End Namespace
