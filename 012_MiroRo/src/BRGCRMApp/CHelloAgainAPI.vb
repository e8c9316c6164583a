' Describes the JSON shapes for a customer, coupon, store and purchase service: login and token
' refresh requests, the login reply, customers, coupons with their conditions, stores, and
' purchases with positions and coupon redemptions. Each data class maps its public fields to
' camelCase keys through DataContract and DataMember, so the serializers use those keys and not
' the field names. Small classes of shared read-only strings list text values for gender, coupon
' condition, coupon type and redeemability. A purchase can write itself to a file as indented
' JSON, with its nested positions and redemptions written inside it.
Imports Newtonsoft.Json

Namespace BRGCRMApp
    ''' <summary>
    ''' An empty contract namespace keeps XML written by DataContractSerializer unqualified; the
    ''' JSON serializers ignore namespaces, so only the DataMember names username and password
    ''' matter for the keys.
    ''' </summary>
    <System.Runtime.Serialization.DataContract([Namespace]:="")>
    Public Class CBRGCRMApp_Login_Request
        <System.Runtime.Serialization.DataMember(Name:="username")>
        Public m_strUsername As String
        <System.Runtime.Serialization.DataMember(Name:="password")>
        Public m_strPassword As String
    End Class

    ''' <summary>
    ''' Carries the current token and the refresh token under the keys token and refreshToken.
    ''' </summary>
    <System.Runtime.Serialization.DataContract([Namespace]:="")>
    Public Class CBRGCRMApp_Refresh_Request
        <System.Runtime.Serialization.DataMember(Name:="token")>
        Public m_strToken As String
        <System.Runtime.Serialization.DataMember(Name:="refreshToken")>
        Public m_strRefreshToken As String
    End Class

    ''' <summary>
    ''' Expiration stays a string, so no date parsing happens here and whatever format arrives is
    ''' kept as text.
    ''' </summary>
    <System.Runtime.Serialization.DataContract([Namespace]:="")>
    Public Class CBRGCRMApp_Login_Response
        <System.Runtime.Serialization.DataMember(Name:="token")>
        Public m_strToken As String
        <System.Runtime.Serialization.DataMember(Name:="expiration")>
        Public m_strExpiration As String
        <System.Runtime.Serialization.DataMember(Name:="refreshToken")>
        Public m_strRefreshToken As String
    End Class

    ''' <summary>
    ''' Dates such as birthdate, lastActivityAt and lastUpdatedAt are plain strings with no parsing,
    ''' and the two Boolean members read as False when their keys are missing, because a Boolean
    ''' field defaults to False.
    ''' </summary>
    <System.Runtime.Serialization.DataContract([Namespace]:="")>
    Public Class CBRGCRMApp_Customer
        <System.Runtime.Serialization.DataMember(Name:="userId")>
        Public m_strUserId As String
        <System.Runtime.Serialization.DataMember(Name:="customerNumber")>
        Public m_strCustomerNumber As String
        <System.Runtime.Serialization.DataMember(Name:="externalIdentifier")>
        Public m_strExternalIdentifier As String
        <System.Runtime.Serialization.DataMember(Name:="firstName")>
        Public m_strFirstName As String
        <System.Runtime.Serialization.DataMember(Name:="lastName")>
        Public m_strLastName As String
        ''' <summary>
        ''' Plain text; CBRGCRMApp_Gender holds the strings Unspecified, Male and Female for
        ''' comparing with or assigning to this field.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="gender")>
        Public m_strGender As String
        <System.Runtime.Serialization.DataMember(Name:="nickname")>
        Public m_strNickname As String
        <System.Runtime.Serialization.DataMember(Name:="email")>
        Public m_strEmail As String
        <System.Runtime.Serialization.DataMember(Name:="phone")>
        Public m_strPhone As String
        <System.Runtime.Serialization.DataMember(Name:="addressLine1")>
        Public m_strAddressLine1 As String
        <System.Runtime.Serialization.DataMember(Name:="addressLine2")>
        Public m_strAddressLine2 As String
        <System.Runtime.Serialization.DataMember(Name:="postalCode")>
        Public m_strPostalCode As String
        <System.Runtime.Serialization.DataMember(Name:="city")>
        Public m_strCity As String
        <System.Runtime.Serialization.DataMember(Name:="countryCode")>
        Public m_strCountryCode As String
        <System.Runtime.Serialization.DataMember(Name:="birthdate")>
        Public m_strBirthdate As String
        <System.Runtime.Serialization.DataMember(Name:="lastActivityAt")>
        Public m_strLastActivityAt As String
        <System.Runtime.Serialization.DataMember(Name:="lastUpdatedAt")>
        Public m_strLastUpdatedAt As String
        <System.Runtime.Serialization.DataMember(Name:="digitalReceipt")>
        Public m_bDigitalReceipt As Boolean
        <System.Runtime.Serialization.DataMember(Name:="notificationSubscription")>
        Public m_bNotificationSubscription As Boolean
    End Class

    ''' <summary>
    ''' Not a DataContract, only shared read-only strings, which can be read anywhere but not
    ''' reassigned once the class is initialized.
    ''' </summary>
    Public Class CBRGCRMApp_Gender
        Public Shared ReadOnly Unspecified As String = "Unspecified"
        Public Shared ReadOnly Male As String = "Male"
        Public Shared ReadOnly Female As String = "Female"
    End Class

    ''' <summary>
    ''' A missing conditions key leaves m_listconditions as Nothing, so a For Each over it must be
    ''' guarded against Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataContract([Namespace]:="")>
    Public Class CBRGCRMApp_Coupon
        <System.Runtime.Serialization.DataMember(Name:="id")>
        Public m_iID As Integer
        <System.Runtime.Serialization.DataMember(Name:="active")>
        Public m_bActive As Boolean
        <System.Runtime.Serialization.DataMember(Name:="activated")>
        Public m_bActivated As Boolean
        <System.Runtime.Serialization.DataMember(Name:="conditions")>
        Public m_listconditions As List(Of CBRGCRMApp_CouponCondition)
        <System.Runtime.Serialization.DataMember(Name:="title")>
        Public m_strTitle As String
        <System.Runtime.Serialization.DataMember(Name:="type")>
        Public m_strType As String
        ''' <summary>
        ''' Typed as Double whatever its prefix, so the value key is read and written as a JSON
        ''' number, e.g. 10 or 12.5.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="value")>
        Public m_strValue As Double
        <System.Runtime.Serialization.DataMember(Name:="redeemability")>
        Public m_strRedeemability As String
        <System.Runtime.Serialization.DataMember(Name:="automaticActivation")>
        Public m_bAutomaticActivation As Boolean
        ''' <summary>
        ''' An Integer, unlike the string m_strUserId of CBRGCRMApp_Customer.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="customerId")>
        Public m_iCustomerId As Integer
        <System.Runtime.Serialization.DataMember(Name:="descriptionShort")>
        Public m_strDescriptionShort As String
        <System.Runtime.Serialization.DataMember(Name:="descriptionLong")>
        Public m_strDescriptionLong As String
        <System.Runtime.Serialization.DataMember(Name:="image")>
        Public m_strImage As String
        <System.Runtime.Serialization.DataMember(Name:="externalIdentifier")>
        Public m_strExternalIdentifier As String
        <System.Runtime.Serialization.DataMember(Name:="externalBarcode")>
        Public m_strExternalBarcode As String
        <System.Runtime.Serialization.DataMember(Name:="startDate")>
        Public m_strStartDate As String
        <System.Runtime.Serialization.DataMember(Name:="endDate")>
        Public m_strEndDate As String
    End Class

    ''' <summary>
    ''' One rule attached to a coupon; conditionValue is text for every type, so a MinimumCartValue
    ''' condition holds its amount as a string such as "50" that needs converting before any
    ''' arithmetic.
    ''' </summary>
    <System.Runtime.Serialization.DataContract([Namespace]:="")>
    Public Class CBRGCRMApp_CouponCondition
        <System.Runtime.Serialization.DataMember(Name:="id")>
        Public m_iID As Integer
        <System.Runtime.Serialization.DataMember(Name:="conditionType")>
        Public m_strConditionType As String
        <System.Runtime.Serialization.DataMember(Name:="conditionValue")>
        Public m_strConditionValue As String

    End Class

    ''' <summary>
    ''' Shared read-only condition type strings; RegisteredOnly and MinimumCartValue are the two
    ''' values listed.
    ''' </summary>
    Public Class CBRGCRMApp_CouponConditionType
        Public Shared ReadOnly RegisteredOnly As String = "RegisteredOnly"
        Public Shared ReadOnly MinimumCartValue As String = "MinimumCartValue"
    End Class

    ''' <summary>
    ''' Shared read-only strings with the values AbsoluteValue, PercentageValue and External.
    ''' </summary>
    Public Class CBRGCRMApp_CouponType
        Public Shared ReadOnly Unspecified As String = "AbsoluteValue"
        Public Shared ReadOnly Male As String = "PercentageValue"
        Public Shared ReadOnly Female As String = "External"
    End Class

    ''' <summary>
    ''' Two shared read-only strings with the values Once and Repeatedly.
    ''' </summary>
    Public Class CBRGCRMApp_CouponRedeemability
        Public Shared ReadOnly Unspecified As String = "Once"
        Public Shared ReadOnly Male As String = "Repeatedly"
    End Class

    ''' <summary>
    ''' Every member except id and active is a plain string, so keys missing from the JSON leave
    ''' those fields Nothing rather than empty.
    ''' </summary>
    <System.Runtime.Serialization.DataContract([Namespace]:="")>
    Public Class CBRGCRMApp_Store
        <System.Runtime.Serialization.DataMember(Name:="id")>
        Public m_iID As Integer
        <System.Runtime.Serialization.DataMember(Name:="active")>
        Public m_bActive As Boolean
        <System.Runtime.Serialization.DataMember(Name:="storeNumber")>
        Public m_strStoreNumber As String
        <System.Runtime.Serialization.DataMember(Name:="externalIdentifier")>
        Public m_strExternalIdentifier As String
        <System.Runtime.Serialization.DataMember(Name:="title")>
        Public m_strTitle As String
        <System.Runtime.Serialization.DataMember(Name:="description")>
        Public m_strDescription As String
        <System.Runtime.Serialization.DataMember(Name:="image")>
        Public m_strImage As String
        <System.Runtime.Serialization.DataMember(Name:="email")>
        Public m_strEmail As String
        <System.Runtime.Serialization.DataMember(Name:="website")>
        Public m_strWebsite As String
        <System.Runtime.Serialization.DataMember(Name:="phone")>
        Public m_strPhone As String
        <System.Runtime.Serialization.DataMember(Name:="addressLine1")>
        Public m_strAddressLine1 As String
        <System.Runtime.Serialization.DataMember(Name:="addressLine2")>
        Public m_strAddressLine2 As String
        <System.Runtime.Serialization.DataMember(Name:="postalCode")>
        Public m_strPostalCode As String
        <System.Runtime.Serialization.DataMember(Name:="city")>
        Public m_strCity As String
        <System.Runtime.Serialization.DataMember(Name:="countryCode")>
        Public m_strCountryCode As String
        <System.Runtime.Serialization.DataMember(Name:="paymentOptions")>
        Public m_strPaymentOptions As String
        <System.Runtime.Serialization.DataMember(Name:="parkingDetails")>
        Public m_strParkingDetails As String
    End Class

    ''' <summary>
    ''' The field initializers give empty strings, zero and Nothing when a purchase is built with
    ''' New; DataContractJsonSerializer creates objects without running them, so keys absent from
    ''' JSON read that way leave strings Nothing rather than empty.
    ''' </summary>
    <System.Runtime.Serialization.DataContract([Namespace]:="")>
    Public Class CBRGCRMApp_Purchase
        <System.Runtime.Serialization.DataMember(Name:="id")>
        Public m_iID As Integer = 0
        <System.Runtime.Serialization.DataMember(Name:="date")>
        Public m_strDate As String = ""
        ''' <summary>
        ''' Held as Double, so amounts are binary floating point, e.g. 0.1 + 0.2 does not give
        ''' exactly 0.3.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="total")>
        Public m_dTotal As Double = 0
        <System.Runtime.Serialization.DataMember(Name:="currencyCode")>
        Public m_strCurrencyCode As String = ""
        <System.Runtime.Serialization.DataMember(Name:="receiptNumber")>
        Public m_strReceiptNumber As String = ""
        <System.Runtime.Serialization.DataMember(Name:="externalIdentifier")>
        Public m_strExternalIdentifier As String = ""
        <System.Runtime.Serialization.DataMember(Name:="returnCode")>
        Public m_strReturnCode As String = ""
        <System.Runtime.Serialization.DataMember(Name:="customerUserId")>
        Public m_strCustomerUserId As String = ""
        <System.Runtime.Serialization.DataMember(Name:="customerExternalIdentifier")>
        Public m_strCustomerExternalIdentifier As String = ""
        <System.Runtime.Serialization.DataMember(Name:="storeNumber")>
        Public m_strStoreNumber As String = ""
        <System.Runtime.Serialization.DataMember(Name:="storeExternalIdentifier")>
        Public m_strStoreExternalIdentifier As String = ""
        ''' <summary>
        ''' Starts as Nothing, not an empty list, so a purchase without positions writes this key as
        ''' null under Json.NET's default settings.
        ''' </summary>
        <System.Runtime.Serialization.DataMember(Name:="purchasePositions")>
        Public m_listPurchasePositions As List(Of CBRGCRMApp_Purchase_PurchasePosition) = Nothing
        <System.Runtime.Serialization.DataMember(Name:="digitalReceipt")>
        Public m_bDigitalReceipt As Boolean = False
        <System.Runtime.Serialization.DataMember(Name:="couponRedemptions")>
        Public m_listCouponRedemptions As List(Of CBRGCRMApp_Purchase_CouponRedemption) = Nothing

        ''' <summary>
        ''' Writes this purchase as indented JSON to the given path and returns True only when the
        ''' file exists afterwards. Json.NET honours the DataContract attributes, so the file uses
        ''' keys such as id, date and purchasePositions, and nested lists are written in full.
        ''' </summary>
        Public Function ExportJSON(strDateiname As String) As Boolean
            Try
                ' False overwrites any existing file instead of appending; Encoding.UTF8 makes the
                ' StreamWriter write a byte order mark first.
                Using file As System.IO.StreamWriter = New System.IO.StreamWriter(strDateiname, False, System.Text.Encoding.UTF8)
                    file.Write(JsonConvert.SerializeObject(Me, Formatting.Indented))
                    file.Close()
                End Using
                ' Success is judged by the file existing, checked after the Using block has closed
                ' the writer.
                Return System.IO.File.Exists(strDateiname)

            Catch ex As Exception

            End Try
            ' Any exception, e.g. a missing folder, denied access or a serialization error, is
            ' swallowed, and only False comes back, with no detail.
            Return False
        End Function
    End Class

    ''' <summary>
    ''' One line item of a purchase; quantity is an Integer while the prices and taxRate are
    ''' Doubles, and none of them is derived from another here.
    ''' </summary>
    <System.Runtime.Serialization.DataContract([Namespace]:="")>
    Public Class CBRGCRMApp_Purchase_PurchasePosition
        <System.Runtime.Serialization.DataMember(Name:="id")>
        Public m_iID As Integer = 0
        <System.Runtime.Serialization.DataMember(Name:="name")>
        Public m_strName As String = ""
        <System.Runtime.Serialization.DataMember(Name:="referenceCode")>
        Public m_strReferenceCode As String = ""
        <System.Runtime.Serialization.DataMember(Name:="externalIdentifier")>
        Public m_strExternalIdentifier As String = ""
        <System.Runtime.Serialization.DataMember(Name:="size")>
        Public m_strSize As String = ""
        <System.Runtime.Serialization.DataMember(Name:="quantity")>
        Public m_iQuantity As Integer = 0
        <System.Runtime.Serialization.DataMember(Name:="regularPrice")>
        Public m_dRegularPrice As Double = 0
        <System.Runtime.Serialization.DataMember(Name:="buyingPrice")>
        Public m_dBuyingPrice As Double = 0
        <System.Runtime.Serialization.DataMember(Name:="currencyCode")>
        Public m_strCurrencyCode As String = ""
        <System.Runtime.Serialization.DataMember(Name:="taxRate")>
        Public m_dTaxRate As Double = 0
        <System.Runtime.Serialization.DataMember(Name:="returnBarcode")>
        Public m_strReturnBarcode As String = ""
        <System.Runtime.Serialization.DataMember(Name:="thumbnail")>
        Public m_strThumbnail As String = ""
    End Class

    ''' <summary>
    ''' A coupon applied to a purchase; couponId is an Integer like CBRGCRMApp_Coupon.m_iID, and
    ''' discountValue carries its own currency code.
    ''' </summary>
    <System.Runtime.Serialization.DataContract([Namespace]:="")>
    Public Class CBRGCRMApp_Purchase_CouponRedemption
        <System.Runtime.Serialization.DataMember(Name:="couponId")>
        Public m_iCouponId As Integer = 0
        <System.Runtime.Serialization.DataMember(Name:="discountValue")>
        Public m_dDiscountValue As Double = 0
        <System.Runtime.Serialization.DataMember(Name:="currencyCode")>
        Public m_strCurrencyCode As String = ""
    End Class

    ''' <summary>
    ''' Has no DataContract, so Json.NET and DataContractJsonSerializer would use the field names
    ''' themselves; it only groups a file name, a name and a content type.
    ''' </summary>
    Public Class CBRGCRMApp_PurchaseReceiptInfo
        Public m_strFileName As String = ""
        Public m_strName As String = ""
        Public m_strContentType As String = ""
    End Class

End Namespace
