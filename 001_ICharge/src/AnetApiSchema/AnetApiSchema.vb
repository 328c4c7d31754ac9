Imports System.Xml.Serialization

''' <summary>
''' The gateway's customer profile XML API, as the program uses it: the request, response and data
''' types with only the members the code sets or reads, plus what serialisation needs. They follow
''' the gateway's public schema: every element is in the namespace below, a request or response is
''' a root element named after its class, and elements come in the schema's order (base members
''' first). Optional value elements are sent only when set.
''' </summary>
Namespace Global.AnetApiSchema

    Friend Module Schema
        Public Const Ns As String = "AnetApi/xml/v1/schema/AnetApiSchema.xsd"
    End Module

    ' ---- common bases -------------------------------------------------------------------------

    <XmlType([Namespace]:=Ns)>
    Public Class merchantAuthenticationType
        Public Property name As String
        Public Property transactionKey As String
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class ANetApiRequest
        Public Property merchantAuthentication As merchantAuthenticationType
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Enum messageTypeEnum
        Ok
        [Error]
    End Enum

    <XmlType([Namespace]:=Ns)>
    Public Class messagesTypeMessage
        Public Property code As String
        Public Property text As String
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class messagesType
        Public Property resultCode As messageTypeEnum
        ' Repeated elements with no wrapper.
        <XmlElement("message")>
        Public Property message As messagesTypeMessage()
    End Class

    ''' <summary>The base of every reply; the gateway's ErrorResponse is of this type.</summary>
    <XmlType([Namespace]:=Ns), XmlRoot("ErrorResponse", [Namespace]:=Ns)>
    Public Class ANetApiResponse
        Public Property messages As messagesType
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Enum validationModeEnum
        none
        testMode
        liveMode
        oldLiveMode
    End Enum

    ' ---- data types ---------------------------------------------------------------------------

    <XmlType([Namespace]:=Ns)>
    Public Class customerProfileBaseType
        Public Property merchantCustomerId As String
        Public Property description As String
        Public Property email As String
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class customerProfileType
        Inherits customerProfileBaseType
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class customerProfileExType
        Inherits customerProfileBaseType
        Public Property customerProfileId As String
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class customerProfileMaskedType
        Inherits customerProfileExType
        <XmlElement("paymentProfiles")>
        Public Property paymentProfiles As customerPaymentProfileMaskedType()
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class nameAndAddressType
        Public Property firstName As String
        Public Property lastName As String
        Public Property company As String
        Public Property address As String
        Public Property city As String
        Public Property state As String
        Public Property zip As String
        Public Property country As String
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class customerAddressType
        Inherits nameAndAddressType
        Public Property phoneNumber As String
        Public Property faxNumber As String
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class customerAddressExType
        Inherits customerAddressType
        Public Property customerAddressId As String
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class creditCardSimpleType
        Public Property cardNumber As String
        Public Property expirationDate As String
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class creditCardType
        Inherits creditCardSimpleType
        Public Property cardCode As String
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class creditCardMaskedType
        Public Property cardNumber As String
        Public Property expirationDate As String
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class bankAccountType
        Public Property routingNumber As String
        Public Property accountNumber As String
        Public Property nameOnAccount As String
    End Class

    ''' <summary>The schema's choice of payment: the object's type picks the element.</summary>
    <XmlType([Namespace]:=Ns)>
    Public Class paymentType
        <XmlElement("creditCard", GetType(creditCardType)), XmlElement("bankAccount", GetType(bankAccountType))>
        Public Property Item As Object
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class paymentMaskedType
        <XmlElement("creditCard", GetType(creditCardMaskedType))>
        Public Property Item As Object
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class customerPaymentProfileBaseType
        Public Property billTo As customerAddressType
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class customerPaymentProfileType
        Inherits customerPaymentProfileBaseType
        Public Property payment As paymentType
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class customerPaymentProfileExType
        Inherits customerPaymentProfileType
        Public Property customerPaymentProfileId As String
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class customerPaymentProfileMaskedType
        Inherits customerPaymentProfileBaseType
        Public Property customerPaymentProfileId As String
        Public Property payment As paymentMaskedType
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class orderExType
        Public Property invoiceNumber As String
        Public Property description As String
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class profileTransAmountType
        Public Property amount As Decimal
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class profileTransOrderType
        Inherits profileTransAmountType
        Public Property customerProfileId As String
        Public Property customerPaymentProfileId As String
        Public Property order As orderExType
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class profileTransAuthCaptureType
        Inherits profileTransOrderType
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class profileTransAuthOnlyType
        Inherits profileTransOrderType
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class profileTransPriorAuthCaptureType
        Inherits profileTransAmountType
        Public Property customerProfileId As String
        Public Property customerPaymentProfileId As String
        Public Property transId As String
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class profileTransRefundType
        Inherits profileTransAmountType
        Public Property customerProfileId As String
        Public Property customerPaymentProfileId As String
        Public Property transId As String
    End Class

    <XmlType([Namespace]:=Ns)>
    Public Class profileTransVoidType
        Public Property transId As String
    End Class

    ''' <summary>The schema's choice of profile transaction: the object's type picks the element.</summary>
    <XmlType([Namespace]:=Ns)>
    Public Class profileTransactionType
        <XmlElement("profileTransAuthCapture", GetType(profileTransAuthCaptureType)),
         XmlElement("profileTransAuthOnly", GetType(profileTransAuthOnlyType)),
         XmlElement("profileTransPriorAuthCapture", GetType(profileTransPriorAuthCaptureType)),
         XmlElement("profileTransRefund", GetType(profileTransRefundType)),
         XmlElement("profileTransVoid", GetType(profileTransVoidType))>
        Public Property Item As Object
    End Class

    ' ---- requests -----------------------------------------------------------------------------

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class createCustomerProfileRequest
        Inherits ANetApiRequest
        Public Property profile As customerProfileType
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class createCustomerShippingAddressRequest
        Inherits ANetApiRequest
        Public Property customerProfileId As String
        Public Property address As customerAddressType
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class createCustomerPaymentProfileRequest
        Inherits ANetApiRequest
        Public Property customerProfileId As String
        Public Property paymentProfile As customerPaymentProfileType
        Private _validationMode As validationModeEnum
        ''' <summary>Optional in the schema: sent once the code sets it.</summary>
        Public Property validationMode As validationModeEnum
            Get
                Return _validationMode
            End Get
            Set(value As validationModeEnum)
                _validationMode = value
                validationModeSpecified = True
            End Set
        End Property
        <XmlIgnore>
        Public Property validationModeSpecified As Boolean
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class createCustomerProfileTransactionRequest
        Inherits ANetApiRequest
        Public Property transaction As profileTransactionType
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class updateCustomerProfileRequest
        Inherits ANetApiRequest
        Public Property profile As customerProfileExType
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class deleteCustomerProfileRequest
        Inherits ANetApiRequest
        Public Property customerProfileId As String
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class validateCustomerPaymentProfileRequest
        Inherits ANetApiRequest
        Public Property customerProfileId As String
        Public Property customerPaymentProfileId As String
        Public Property cardCode As String
        Public Property validationMode As validationModeEnum
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class getCustomerProfileRequest
        Inherits ANetApiRequest
        Public Property customerProfileId As String
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class getCustomerPaymentProfileRequest
        Inherits ANetApiRequest
        Public Property customerProfileId As String
        Public Property customerPaymentProfileId As String
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class updateCustomerShippingAddressRequest
        Inherits ANetApiRequest
        Public Property customerProfileId As String
        Public Property address As customerAddressExType
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class updateCustomerPaymentProfileRequest
        Inherits ANetApiRequest
        Public Property customerProfileId As String
        Public Property paymentProfile As customerPaymentProfileExType
    End Class

    ' ---- responses ----------------------------------------------------------------------------

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class createCustomerProfileResponse
        Inherits ANetApiResponse
        Public Property customerProfileId As String
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class createCustomerShippingAddressResponse
        Inherits ANetApiResponse
        Public Property customerAddressId As String
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class createCustomerPaymentProfileResponse
        Inherits ANetApiResponse
        Public Property customerPaymentProfileId As String
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class createCustomerProfileTransactionResponse
        Inherits ANetApiResponse
        Public Property directResponse As String
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class updateCustomerProfileResponse
        Inherits ANetApiResponse
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class deleteCustomerProfileResponse
        Inherits ANetApiResponse
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class validateCustomerPaymentProfileResponse
        Inherits ANetApiResponse
        Public Property directResponse As String
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class getCustomerProfileResponse
        Inherits ANetApiResponse
        Public Property profile As customerProfileMaskedType
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class getCustomerPaymentProfileResponse
        Inherits ANetApiResponse
        Public Property paymentProfile As customerPaymentProfileMaskedType
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class updateCustomerShippingAddressResponse
        Inherits ANetApiResponse
    End Class

    <XmlType([Namespace]:=Ns), XmlRoot([Namespace]:=Ns)>
    Public Class updateCustomerPaymentProfileResponse
        Inherits ANetApiResponse
    End Class

End Namespace
