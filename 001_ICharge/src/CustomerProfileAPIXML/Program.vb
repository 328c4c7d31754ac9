' Wraps the payment gateway's customer-profile XML API for a Windows Forms front end. Each shared
' function builds one request object from its arguments, and for address and billing details from
' text boxes on frmAuthorize. It then adds merchant credentials with
' PopulateMerchantAuthentication, sends the request with PostRequest, and turns the returned
' XmlDocument into an object with ProcessXmlResponse. If that object is not the expected response
' type, it is read as an ANetApiResponse error, shown in a message box unless it is Nothing, and a
' default is returned. Create functions return a Long id or 0, update and delete functions return
' True or False, getters return a masked profile or Nothing, and transaction functions return a
' string array.
Imports System.Xml.Serialization

Imports AnetApiSchema
Imports System.Xml

Namespace CustomerProfileAPIXML
    ''' <summary>
    ''' Has only shared members and no fields, so each function is a separate round trip to the
    ''' gateway and nothing is carried from one call to the next.
    ''' </summary>
    Class Program


        ''' <summary>
        ''' Main has an empty body, so all the work goes through the shared functions below, which
        ''' read and write controls on the default frmAuthorize instance.
        ''' </summary>
        Shared Sub Main(ByVal args() As String)

        End Sub

        ''' <summary>
        ''' Creates a customer profile from a merchant id, email and description and returns the
        ''' gateway's new profile id as a Long. Every failure path returns 0, so callers must treat
        ''' 0 as "not created".
        ''' </summary>
        Public Shared Function CreateCustomerProfile(ByVal new_cust_id As String, ByVal new_cust_email As String, ByVal new_cust_desc As String) As Long
            ' The status text is set before the blocking network call so the user sees what is in
            ' progress.
            frmAuthorize.lblPromptMsg.Text = "Creating customer profile"
            ' Refresh repaints the label at once; setting Text alone would not show until the UI
            ' thread is free again, which is after PostRequest returns.
            frmAuthorize.lblPromptMsg.Refresh()

            ' Stays 0 unless a successful typed response supplies an id.
            Dim new_profile_id As Long = 0
            ' instantiate the request object
            ' this selects which api call you want to use and populates it with your login info
            Dim request As New createCustomerProfileRequest()
            ' Must run before sending, because the request carries the credentials that
            ' PopulateMerchantAuthentication fills in.
            PopulateMerchantAuthentication(request)

            ' instantiate the profile object
            ' this is where you can indicate criteria that will be used to match this profile with existing profiles
            ' note: this request element will cause the error "E00039 - A duplicate record with ID ... already exists"
            ' if a customer profile with matching criteria is already present
            ' the uniqueness of customer profiles depends on "merchantCustomerId", "email" and "description"
            Dim profile As New customerProfileType()
            profile.merchantCustomerId = new_cust_id
            profile.email = new_cust_email
            profile.description = new_cust_desc

            request.profile = profile

            'Send the request to the server

            Dim xDoc As XmlDocument = Nothing
            ' PostRequest serialises the typed request and is handed xDoc so it can return the
            ' reply document. Its Boolean says whether a reply was obtained; ProcessXmlResponse is
            ' skipped when it is False.
            Dim success As Boolean = PostRequest(Of createCustomerProfileRequest)( _
                                                          request, _
                                                          xDoc _
                                                         )

            ' Receives whatever object ProcessXmlResponse builds from the reply; it stays Nothing
            ' when nothing was posted or parsed.
            Dim oResponse As Object = Nothing

            ' Typed view of the reply; it is only assigned once the type test below has passed and
            ' parsing succeeded.
            Dim response As createCustomerProfileResponse = Nothing

            If (success) Then

                ' success is overwritten here, so the later "If success" checks reflect parsing as
                ' well as sending.
                success = ProcessXmlResponse(xDoc, oResponse)

            End If

            ' Read through the base type so the messages list can be used for the typed response
            ' and for a generic error reply alike; a Nothing oResponse gives a Nothing ANResp.
            Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)

            ' Any reply other than the expected type is an error. A Nothing reply returns 0
            ' silently; any other reply shows the first message's code and text and then returns
            ' 0.
            If TypeOf (oResponse) IsNot createCustomerProfileResponse Then
                If ANResp Is Nothing Then Return new_profile_id
                MsgBox("Create Customer Profile Error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1} " & ANResp.messages.message(0).text, , "Create Customer Profile")
                Return new_profile_id
            End If

            If (success) Then

                response = oResponse

            End If

            ' Even a typed response is accepted only when its first message code is I00001; any
            ' other code is reported in a message box and 0 is returned.
            If (ANResp.messages.message(0).code = "I00001") Then
                If Not response Is Nothing Then
                    ' Convert.ToInt64 parses the id string, so "1234567" becomes 1234567; a
                    ' non-numeric string would throw FormatException.
                    new_profile_id = Convert.ToInt64(response.customerProfileId)
                    Return new_profile_id
                Else
                    MsgBox("Create Customer Profile Error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1} " & ANResp.messages.message(0).text, , "Create Customer Profile")
                    Return new_profile_id
                End If


            Else
                MsgBox("Create Customer Profile Error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1} " & ANResp.messages.message(0).text, , "Create Customer Profile")
                Return new_profile_id
            End If

        End Function

        ''' <summary>
        ''' Adds a shipping address to an existing profile and returns the new address id, or 0 on
        ''' failure. Street, city, state and zip come from the frmAuthorize text boxes, not from
        ''' parameters, so the form must be filled in before this is called.
        ''' </summary>
        Public Shared Function CreateCustomerAddress(ByVal profile_id As Long) As Long


            Dim new_address_id As Long = 0
            frmAuthorize.lblPromptMsg.Text = "Creating customer address profile"
            frmAuthorize.lblPromptMsg.Refresh()
            ' Only these four address fields are filled; name, country and phone are not set on
            ' the shipping address.
            Dim custAddress As New customerAddressType
            custAddress.address = frmAuthorize.txtAddress.Text
            custAddress.city = frmAuthorize.txtCity.Text
            custAddress.state = frmAuthorize.txtState.Text
            custAddress.zip = frmAuthorize.txtZip.Text

            ' instantiate the request object
            ' this selects which api call you want to use and populates it with your login info
            Dim request As New createCustomerShippingAddressRequest()

            PopulateMerchantAuthentication(request)
            ' The API carries ids as strings, so the Long is converted; 42 becomes "42".
            request.customerProfileId = profile_id.ToString
            request.address = custAddress

            Dim xDoc As XmlDocument = Nothing
            Dim success As Boolean = PostRequest(Of createCustomerShippingAddressRequest)( _
                                                          request, _
                                                          xDoc _
                                                         )

            Dim oResponse As Object = Nothing

            Dim response As createCustomerShippingAddressResponse = Nothing

            If (success) Then

                success = ProcessXmlResponse(xDoc, oResponse)

            End If

            ' Unlike profile creation, no I00001 check follows this test: any typed response is
            ' taken as success.
            If TypeOf (oResponse) IsNot createCustomerShippingAddressResponse Then

                Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)
                If ANResp Is Nothing Then Return new_address_id

                ' Reached only on the non-typed path, showing the first message's code and text
                ' before 0 is returned.
                MsgBox("Created Customer Address" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1} " & ANResp.messages.message(0).text, , "Create Customer Address Profile")

                Return new_address_id

            End If

            If (success) Then

                response = oResponse

            End If
            ' response stays Nothing when parsing failed, which leaves the id at 0.
            If Not response Is Nothing Then

                ' The address id string is parsed the same way as the profile id; a non-numeric
                ' value throws FormatException.
                new_address_id = Convert.ToInt64(response.customerAddressId)
                Return new_address_id
            End If

            Return new_address_id

        End Function

        ''' <summary>
        ''' Attaches a credit card (number, expiry and security code) to an existing profile and
        ''' returns the new payment profile id, or 0 on failure. The function always builds a card
        ''' payment.
        ''' </summary>
        Public Shared Function CreateCustomerPaymentProfile(ByVal profile_id As Long, ByVal IsBank As Boolean, ByVal profile_card_no As String, ByVal profile_card_exp As String, ByVal profile_card_code As String) As Long

            frmAuthorize.lblPromptMsg.Text = "Creating customer payment profile"
            frmAuthorize.lblPromptMsg.Refresh()
            Dim new_profile_payment_id As Long = 0

            Dim newPaymentProfile As New customerPaymentProfileType()
            Dim pt As New paymentType
            Dim cc As New creditCardType
            cc.cardCode = profile_card_code
            cc.cardNumber = profile_card_no
            cc.expirationDate = profile_card_exp
            ' paymentType.Item holds a single payment form; a creditCardType here makes this a
            ' card payment, while UpdateCustomerPaymentProfileBank puts a bankAccountType in the
            ' same slot.
            pt.Item = cc


            newPaymentProfile.payment = pt

            ' instantiate the request object
            ' this selects which api call you want to use and populates it with your login info
            Dim request As New createCustomerPaymentProfileRequest()

            PopulateMerchantAuthentication(request)
            ' The profile id is sent as text, for example 42 as "42", to name the profile that
            ' receives the card.
            request.customerProfileId = profile_id.ToString
            request.paymentProfile = newPaymentProfile

            ' ValidationMode indicates if a transaction will be sent to your 
            ' payment gateway to verify the validity of the card information passed in
            request.validationMode = validationModeEnum.testMode

            Dim xDoc As XmlDocument = Nothing
            Dim success As Boolean = PostRequest(Of createCustomerPaymentProfileRequest)( _
                                                          request, _
                                                          xDoc _
                                                         )

            Dim oResponse As Object = Nothing

            Dim response As createCustomerPaymentProfileResponse = Nothing

            If (success) Then

                success = ProcessXmlResponse(xDoc, oResponse)

            End If

            ' A non-typed reply is an error: Nothing returns 0 silently, and anything else shows
            ' the first message and returns 0.
            If TypeOf (oResponse) IsNot createCustomerPaymentProfileResponse Then
                Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)
                If ANResp Is Nothing Then Return new_profile_payment_id
                MsgBox("Created Payment Profile" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {0} " & ANResp.messages.message(0).text, , "Create Customer Payment Profile")
                Return new_profile_payment_id
            End If
            If (success) Then

                response = oResponse

            End If
            If Not response Is Nothing Then

                ' A typed response is accepted without checking the message code, and its id
                ' string is parsed to Long.
                new_profile_payment_id = Convert.ToInt64(response.customerPaymentProfileId)
                Return new_profile_payment_id
            End If

            Return new_profile_payment_id

        End Function

        ''' <summary>
        ''' Charges a stored payment profile in one step, authorising and capturing payment_amt, and
        ''' tags the order with an invoice number and description. It returns the direct response
        ''' split into fields, or an error array.
        ''' </summary>
        Public Shared Function AuthCaptureTransaction(ByVal profile_id As Long, ByVal payment_profile_id As Long, ByVal payment_amt As String, ByVal payment_doc_no As String, ByVal payment_trx_desc As String) As String()

            ' An upper bound of 68 gives 69 slots, all Nothing. On error paths only slot 0
            ' (message code) and slot 3 (message text) are filled, so callers can read those two
            ' indices whichever path produced the array.
            Dim trans_result(68) As String 'empty field 1
            Dim trans_card_cavv As Boolean = False
            ' Status text is shown and repainted before the blocking call, as in the profile
            ' functions.
            frmAuthorize.lblPromptMsg.Text = "Processing transaction"
            frmAuthorize.lblPromptMsg.Refresh()
            ' instantiate the request object
            ' this selects which api call you want to use and populates it with your login info
            Dim request As New createCustomerProfileTransactionRequest

            PopulateMerchantAuthentication(request)

            ' create the customerprofiletransactionrequest object
            Dim transaction As New profileTransactionType()

            ' instantiate the requested transaction and set its parameters
            Dim t As New profileTransAuthCaptureType()
            t.customerProfileId = profile_id.ToString
            t.customerPaymentProfileId = payment_profile_id.ToString
            ' CType parses the amount text as Decimal using the current culture, so "12.50"
            ' becomes 12.50D. Non-numeric text throws InvalidCastException before anything is
            ' sent.
            t.amount = CType(payment_amt, Decimal)
            ' The order block carries the caller's document number as the invoice number and a
            ' free-text description along with the charge.
            Dim order As New orderExType()
            order.invoiceNumber = payment_doc_no
            order.description = payment_trx_desc
            t.order = order

            ' link the transaction with the request
            transaction.Item = t

            ' set the transaction object to the request
            request.transaction = transaction


            Dim xDoc As XmlDocument = Nothing
            Dim success As Boolean = PostRequest(Of createCustomerProfileTransactionRequest)( _
                                                          request, _
                                                          xDoc _
                                                         )

            Dim oResponse As Object = Nothing

            Dim response As createCustomerProfileTransactionResponse = Nothing

            If (success) Then

                success = ProcessXmlResponse(xDoc, oResponse)

            End If

            ' The Nothing check comes before the type test in the transaction functions, so a
            ' failed post or parse returns the blank 69-slot array without a message box.
            Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)
            If ANResp Is Nothing Then Return trans_result

            ' A reply of another type is reported, and its code and text are placed in slots 0 and
            ' 3 so the caller gets the same error layout as below.
            If TypeOf (oResponse) IsNot createCustomerProfileTransactionResponse Then
                MsgBox("Create Transaction error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1}" & ANResp.messages.message(0).text, , "Create Transaction Error")
                trans_result(0) = ANResp.messages.message(0).code
                trans_result(3) = ANResp.messages.message(0).text
                Return trans_result
            End If

            If (success) Then

                response = oResponse

            End If

            ' For a non-I00001 code, a present direct response is still returned split, so its own
            ' fields carry the decline details. Only when directResponse is Nothing or empty are
            ' the code and text put in slots 0 and 3; VB's = Nothing matches both.
            If (ANResp.messages.message(0).code <> "I00001") Then
                If response.directResponse = Nothing Then
                    trans_result(0) = ANResp.messages.message(0).code
                    trans_result(3) = ANResp.messages.message(0).text
                Else
                    ' Split on commas replaces the whole array, so its length is the reply's field
                    ' count, not 69; "a,b,,c" gives four elements with an empty third.
                    trans_result = response.directResponse.Split(",")
                End If
            Else
                ' On I00001 the direct response is split the same way and returned as is.
                trans_result = response.directResponse.Split(",")
            End If


            Return trans_result
        End Function

        ''' <summary>
        ''' Captures an earlier authorisation, named by payment_trx_id, for payment_amt against the
        ''' given profile and payment profile. It sets no status text and sends no order details;
        ''' result handling is the same as AuthCaptureTransaction.
        ''' </summary>
        Public Shared Function CaptureTransaction(ByVal profile_id As Long, ByVal payment_profile_id As Long, ByVal payment_amt As String, ByVal payment_doc_no As String, ByVal payment_trx_desc As String, ByVal payment_trx_id As Long) As String()
            Dim trans_result(68) As String 'empty field 1
            Dim trans_card_cavv As Boolean = False
            ' instantiate the request object
            ' this selects which api call you want to use and populates it with your login info
            Dim request As New createCustomerProfileTransactionRequest

            PopulateMerchantAuthentication(request)

            ' create the customerprofiletransactionrequest object
            Dim transaction As New profileTransactionType()

            ' instantiate the requested transaction and set its parameters
            Dim t As New profileTransPriorAuthCaptureType()
            ' The prior-auth-capture transaction type still names the profile and payment profile
            ' along with the transaction id.
            t.customerProfileId = profile_id.ToString
            t.customerPaymentProfileId = payment_profile_id.ToString
            ' Same culture-aware Decimal parse as the charge functions; bad text throws before
            ' sending.
            t.amount = CType(payment_amt, Decimal)
            ' CType turns the Long id into its decimal text, so 98765 becomes "98765".
            t.transId = CType(payment_trx_id, String)

            ' link the transaction with the request
            transaction.Item = t

            ' set the transaction object to the request
            request.transaction = transaction

            Dim xDoc As XmlDocument = Nothing
            Dim success As Boolean = PostRequest(Of createCustomerProfileTransactionRequest)( _
                                                          request, _
                                                          xDoc _
                                                         )

            Dim oResponse As Object = Nothing

            Dim response As createCustomerProfileTransactionResponse = Nothing

            If (success) Then

                success = ProcessXmlResponse(xDoc, oResponse)

            End If

            ' A Nothing reply returns the blank array before any type test or message.
            Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)
            If ANResp Is Nothing Then Return trans_result
            ' An error reply is shown and its code and text are copied into slots 0 and 3.
            If TypeOf (oResponse) IsNot createCustomerProfileTransactionResponse Then
                MsgBox("Create Transaction error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1}" & ANResp.messages.message(0).text, , "Create Transaction Error")
                trans_result(0) = ANResp.messages.message(0).code
                trans_result(3) = ANResp.messages.message(0).text
                Return trans_result
            End If

            If (success) Then

                response = oResponse

            End If

            ' As in AuthCaptureTransaction, a present direct response wins over the message code,
            ' and only an empty one falls back to slots 0 and 3.
            If (ANResp.messages.message(0).code <> "I00001") Then
                If response.directResponse = Nothing Then
                    trans_result(0) = ANResp.messages.message(0).code
                    trans_result(3) = ANResp.messages.message(0).text
                Else
                    trans_result = response.directResponse.Split(",")
                End If
            Else
                trans_result = response.directResponse.Split(",")
            End If

            Return trans_result

        End Function

        ''' <summary>
        ''' Refunds payment_amt on an earlier transaction, named by payment_trx_id, back to the
        ''' given payment profile, and returns the split direct response or the error array.
        ''' </summary>
        Public Shared Function RefundTransaction(ByVal profile_id As Long, ByVal payment_profile_id As Long, ByVal payment_amt As String, ByVal payment_trx_id As Long) As String()

            Dim trans_result(68) As String 'empty field 1
            Dim trans_card_cavv As Boolean = False
            ' instantiate the request object
            ' this selects which api call you want to use and populates it with your login info
            Dim request As New createCustomerProfileTransactionRequest

            PopulateMerchantAuthentication(request)

            ' create the customerprofiletransactionrequest object
            Dim transaction As New profileTransactionType()

            ' instantiate the requested transaction and set its parameters
            Dim t As New profileTransRefundType()
            ' The refund names both the profile and the payment profile, so the money goes back to
            ' that stored payment method.
            t.customerProfileId = profile_id.ToString
            t.customerPaymentProfileId = payment_profile_id.ToString
            t.amount = CType(payment_amt, Decimal)
            ' The Long transaction id is sent as its decimal text.
            t.transId = CType(payment_trx_id, String)

            ' link the transaction with the request
            transaction.Item = t

            ' set the transaction object to the request
            request.transaction = transaction

            Dim xDoc As XmlDocument = Nothing
            Dim success As Boolean = PostRequest(Of createCustomerProfileTransactionRequest)( _
                                                          request, _
                                                          xDoc _
                                                         )

            Dim oResponse As Object = Nothing

            Dim response As createCustomerProfileTransactionResponse = Nothing

            If (success) Then

                success = ProcessXmlResponse(xDoc, oResponse)

            End If
            ' Same order as the other transaction functions: cast, then the Nothing check, then
            ' the type test.
            Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)
            If ANResp Is Nothing Then Return trans_result
            ' An error reply fills slots 0 and 3 and shows a message box.
            If TypeOf (oResponse) IsNot createCustomerProfileTransactionResponse Then
                MsgBox("Create Transaction error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1}" & ANResp.messages.message(0).text, , "Create Transaction Error")
                trans_result(0) = ANResp.messages.message(0).code
                trans_result(3) = ANResp.messages.message(0).text
                Return trans_result
            End If

            If (success) Then

                response = oResponse

            End If

            ' A non-I00001 reply keeps the split direct response when one is present.
            If (ANResp.messages.message(0).code <> "I00001") Then
                If response.directResponse = Nothing Then
                    trans_result(0) = ANResp.messages.message(0).code
                    trans_result(3) = ANResp.messages.message(0).text
                Else
                    trans_result = response.directResponse.Split(",")
                End If
            Else
                trans_result = response.directResponse.Split(",")
            End If

            Return trans_result
        End Function


        ''' <summary>
        ''' Voids a transaction by its id alone; no profile ids or amount are sent, and the id
        ''' string is passed through unchanged.
        ''' </summary>
        Public Shared Function VoidTransaction(ByVal payment_trx_id As String) As String()
            Dim trans_result(68) As String 'empty field 1
            Dim trans_card_cavv As Boolean = False
            ' instantiate the request object
            ' this selects which api call you want to use and populates it with your login info
            Dim request As New createCustomerProfileTransactionRequest

            PopulateMerchantAuthentication(request)

            ' create the customerprofiletransactionrequest object
            Dim transaction As New profileTransactionType()

            ' instantiate the requested transaction and set its parameters
            Dim t As New profileTransVoidType()

            ' The transaction id is the only field set on the void type.
            t.transId = payment_trx_id

            ' link the transaction with the request
            transaction.Item = t

            ' set the transaction object to the request
            request.transaction = transaction

            Dim xDoc As XmlDocument = Nothing
            Dim success As Boolean = PostRequest(Of createCustomerProfileTransactionRequest)( _
                                                          request, _
                                                          xDoc _
                                                         )

            Dim oResponse As Object = Nothing

            Dim response As createCustomerProfileTransactionResponse = Nothing

            If (success) Then

                success = ProcessXmlResponse(xDoc, oResponse)

            End If

            ' A Nothing reply gives the blank 69-slot array with no message.
            Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)
            If ANResp Is Nothing Then Return trans_result

            ' Error replies are reported and their code and text land in slots 0 and 3.
            If TypeOf (oResponse) IsNot createCustomerProfileTransactionResponse Then
                MsgBox("Create Transaction error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1}" & ANResp.messages.message(0).text, , "Create Transaction Error")
                trans_result(0) = ANResp.messages.message(0).code
                trans_result(3) = ANResp.messages.message(0).text
                Return trans_result
            End If

            If (success) Then

                response = oResponse

            End If

            ' Successful and declined typed replies both return the split direct response when it
            ' is present.
            If (ANResp.messages.message(0).code <> "I00001") Then
                If response.directResponse = Nothing Then
                    trans_result(0) = ANResp.messages.message(0).code
                    trans_result(3) = ANResp.messages.message(0).text
                Else
                    trans_result = response.directResponse.Split(",")
                End If
            Else
                trans_result = response.directResponse.Split(",")
            End If

            Return trans_result
        End Function

        ''' <summary>
        ''' Authorises payment_amt without capturing it, with the same order details as
        ''' AuthCaptureTransaction. CaptureTransaction sends the prior-auth-capture request for a
        ''' transaction id; the result array has the same shape as here.
        ''' </summary>
        Public Shared Function PreAuthTransaction(ByVal profile_id As Long, ByVal payment_profile_id As Long, ByVal payment_amt As String, ByVal payment_doc_no As String, ByVal payment_trx_desc As String) As String()
            Dim trans_result(68) As String 'empty field 1
            Dim trans_card_cavv As Boolean = False
            ' instantiate the request object
            ' this selects which api call you want to use and populates it with your login info
            Dim request As New createCustomerProfileTransactionRequest

            PopulateMerchantAuthentication(request)

            ' create the customerprofiletransactionrequest object
            Dim transaction As New profileTransactionType()

            ' instantiate the requested transaction and set its parameters
            Dim t As New profileTransAuthOnlyType()
            ' The auth-only type takes the same profile, payment profile, amount and order fields
            ' as the auth-capture type.
            t.customerProfileId = profile_id.ToString
            t.customerPaymentProfileId = payment_profile_id.ToString
            ' The amount text is parsed as Decimal and throws before sending if it is not numeric.
            t.amount = CType(payment_amt, Decimal)
            Dim order As New orderExType()
            order.invoiceNumber = payment_doc_no
            order.description = payment_trx_desc
            t.order = order

            ' link the transaction with the request
            transaction.Item = t

            ' set the transaction object to the request
            request.transaction = transaction


            Dim xDoc As XmlDocument = Nothing
            Dim success As Boolean = PostRequest(Of createCustomerProfileTransactionRequest)( _
                                                          request, _
                                                          xDoc _
                                                         )

            Dim oResponse As Object = Nothing

            Dim response As createCustomerProfileTransactionResponse = Nothing

            If (success) Then

                success = ProcessXmlResponse(xDoc, oResponse)

            End If
            ' The Nothing check again comes first, so no message box appears when no reply was
            ' parsed.
            Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)
            If ANResp Is Nothing Then Return trans_result
            ' An error reply fills slots 0 and 3 for the caller.
            If TypeOf (oResponse) IsNot createCustomerProfileTransactionResponse Then
                MsgBox("Create Transaction error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1}" & ANResp.messages.message(0).text, , "Create Transaction Error")
                trans_result(0) = ANResp.messages.message(0).code
                trans_result(3) = ANResp.messages.message(0).text
                Return trans_result
            End If
            If (success) Then

                response = oResponse
            End If

            ' The direct response, when present, is returned split whatever the message code.
            If (ANResp.messages.message(0).code <> "I00001") Then
                If response.directResponse = Nothing Then
                    trans_result(0) = ANResp.messages.message(0).code
                    trans_result(3) = ANResp.messages.message(0).text
                Else
                    trans_result = response.directResponse.Split(",")
                End If
            Else
                trans_result = response.directResponse.Split(",")
            End If


            Return trans_result

        End Function

        ''' <summary>
        ''' Sends the id, email, description and merchant customer id from a masked profile, such as
        ''' the one GetCustomerProfile returns, and returns True when a typed response comes back.
        ''' </summary>
        Public Shared Function UpdateCustomerProfile(ByVal in_profile As customerProfileMaskedType) As Boolean
            ' Status text is repainted at once so it shows during the blocking call.
            frmAuthorize.lblPromptMsg.Text = "Updating customer profile"
            frmAuthorize.lblPromptMsg.Refresh()
            Dim blnUpdProfilestatus As Boolean = False

            Dim request As New updateCustomerProfileRequest()

            PopulateMerchantAuthentication(request)
            ' A new customerProfileExType is built, so only the four fields copied below travel;
            ' any other data on in_profile, such as its payment profiles or addresses, is not
            ' sent.
            request.profile = New customerProfileExType()

            ' The profile id names which stored profile is updated; the other three fields replace
            ' its stored values.
            request.profile.customerProfileId = in_profile.customerProfileId
            request.profile.email = in_profile.email
            request.profile.description = in_profile.description

            request.profile.merchantCustomerId = in_profile.merchantCustomerId
            'Send the request to the server

            Dim xDoc As XmlDocument = Nothing
            Dim success As Boolean = PostRequest(Of updateCustomerProfileRequest)(request, xDoc)

            Dim oResponse As Object = Nothing

            Dim response As updateCustomerProfileResponse = Nothing

            If (success) Then

                success = ProcessXmlResponse(xDoc, oResponse)

            End If

            ' A non-typed reply returns False: silently when it is Nothing, otherwise after
            ' showing the first message.
            If TypeOf (oResponse) IsNot updateCustomerProfileResponse Then
                Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)
                If ANResp Is Nothing Then Return blnUpdProfilestatus
                MsgBox("Update Profile Error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1}" & ANResp.messages.message(0).text, , "Update Customer Profile Error")
                Return blnUpdProfilestatus
            End If

            If (success) Then

                response = oResponse

            End If

            ' No message code is checked here; a typed response alone counts as success.
            If Not response Is Nothing Then

                blnUpdProfilestatus = True
                Return blnUpdProfilestatus
            End If

            Return blnUpdProfilestatus

        End Function

        ''' <summary>
        ''' Deletes a customer profile by id and returns True only when the gateway confirms with
        ''' code I00001.
        ''' </summary>
        Public Shared Function DeleteCustomerProfile(ByVal profile_id As Long) As Boolean

            Dim blnDelcustProfileOK As Boolean = False
            ' instantiate the request object
            ' this selects which api call you want to use and populates it with your login info
            Dim request As New deleteCustomerProfileRequest()
            PopulateMerchantAuthentication(request)

            ' The profile id is sent as text, for example 42 as "42".
            request.customerProfileId = profile_id.ToString

            Dim xDoc As XmlDocument = Nothing
            Dim success As Boolean = PostRequest(Of deleteCustomerProfileRequest)( _
                                                          request, _
                                                          xDoc _
                                                         )

            Dim oResponse As Object = Nothing

            Dim response As deleteCustomerProfileResponse = Nothing

            If (success) Then

                success = ProcessXmlResponse(xDoc, oResponse)

            End If

            ' A reply of another type is reported unless it is Nothing, and False is returned.
            If TypeOf (oResponse) IsNot deleteCustomerProfileResponse Then
                Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)
                If ANResp Is Nothing Then Return blnDelcustProfileOK
                MsgBox("Deleted Profile Error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1} " & ANResp.messages.message(0).text, , "Delete Customer Profile Error")
                Return blnDelcustProfileOK
            End If

            If (success) Then

                response = oResponse

            End If

            If Not response Is Nothing Then
                ' Unlike the update functions, delete also requires the first message code of the
                ' typed response to be I00001 before returning True.
                If (CType(response, ANetApiResponse).messages.message(0).code = "I00001") Then
                    blnDelcustProfileOK = True
                    Return blnDelcustProfileOK

                End If
            End If
            Return blnDelcustProfileOK
        End Function

        ''' <summary>
        ''' Asks the gateway to check a stored payment profile, optionally with a card security
        ''' code, in live or test mode. It returns the split direct response, or a 69-slot array
        ''' with the code in slot 0 and the text in slot 3.
        ''' </summary>
        Public Shared Function ValidateCustomerPaymentProfile(ByVal profile_id As Long, ByVal payment_profile_id As Long, ByVal card_code As String, ByVal validation_live_mode As Boolean) As String()

            Dim ErrorCode As String = Nothing
            ' Same 69-slot layout as the transaction functions, so callers can read the results of
            ' both kinds of call the same way.
            Dim trans_result(68) As String
            ' instantiate the request object
            ' this selects which api call you want to use and populates it with your login info
            Dim request As New validateCustomerPaymentProfileRequest()

            PopulateMerchantAuthentication(request)

            request.customerProfileId = profile_id.ToString
            request.customerPaymentProfileId = payment_profile_id.ToString

            ' VB's <> "" is also False for Nothing, so both an empty and a missing code leave
            ' cardCode unset, and it is not added to the request.
            If card_code <> "" Then
                request.cardCode = card_code

            End If

            ' liveMode is used only when the caller asks for it; otherwise testMode is sent.
            If validation_live_mode Then
                request.validationMode = validationModeEnum.liveMode

            Else
                request.validationMode = validationModeEnum.testMode

            End If
            Dim xDoc As XmlDocument = Nothing
            Dim success As Boolean = PostRequest(Of validateCustomerPaymentProfileRequest)( _
                                                          request, _
                                                          xDoc _
                                                         )

            Dim oResponse As Object = Nothing

            Dim response As validateCustomerPaymentProfileResponse = Nothing

            If (success) Then

                success = ProcessXmlResponse(xDoc, oResponse)

            End If
            ' The cast happens before the type test, and the Nothing check sits inside it, so a
            ' Nothing reply still returns the blank array without a message.
            Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)
            If TypeOf (oResponse) IsNot validateCustomerPaymentProfileResponse Then
                If ANResp Is Nothing Then Return trans_result

                ' An error reply is shown, and its code and text fill slots 0 and 3.
                MsgBox("AVS/CVV Validation Error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1} " & ANResp.messages.message(0).text, , "Validation Error")
                trans_result(0) = ANResp.messages.message(0).code
                trans_result(3) = ANResp.messages.message(0).text
                Return trans_result
            End If

            If (success) Then

                response = oResponse

            End If
            ' As in the transaction functions, a present direct response is split and returned
            ' even for a non-I00001 code.
            If (ANResp.messages.message(0).code <> "I00001") Then
                If response.directResponse = Nothing Then
                    trans_result(0) = ANResp.messages.message(0).code
                    trans_result(3) = ANResp.messages.message(0).text
                Else
                    trans_result = response.directResponse.Split(",")
                End If
            Else
                trans_result = response.directResponse.Split(",")
            End If
            Return trans_result
        End Function

        ''' <summary>
        ''' Fetches a customer profile by id and returns the masked profile from the reply, or
        ''' Nothing on any failure.
        ''' </summary>
        Public Shared Function GetCustomerProfile(ByVal profile_id As Long) As customerProfileMaskedType

            Dim ret_profile As customerProfileMaskedType = Nothing

            ' instantiate the request object
            ' this selects which api call you want to use and populates it with your login info
            Dim request As New getCustomerProfileRequest()

            PopulateMerchantAuthentication(request)

            ' The profile id is sent as text.
            request.customerProfileId = profile_id.ToString

            Dim xDoc As XmlDocument = Nothing
            Dim success As Boolean = PostRequest(Of getCustomerProfileRequest)( _
                                                          request, _
                                                          xDoc _
                                                         )

            Dim oResponse As Object = Nothing

            Dim response As getCustomerProfileResponse = Nothing

            If (success) Then

                success = ProcessXmlResponse(xDoc, oResponse)

            End If


            ' A reply of another type is reported unless it is Nothing, and Nothing is returned.
            If TypeOf (oResponse) IsNot getCustomerProfileResponse Then
                Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)
                If ANResp Is Nothing Then Return ret_profile
                MsgBox("Retrieve Profile Error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1} " & ANResp.messages.message(0).text, , "Get Customer Profile")
                Return ret_profile
            End If


            If (success) Then

                response = oResponse
            End If

            ' Only a typed, parsed response gives a profile; otherwise the initial Nothing is
            ' returned.
            If Not response Is Nothing Then
                ret_profile = response.profile
                Return ret_profile
            Else

                Return ret_profile
            End If

            Return ret_profile
        End Function

        ''' <summary>
        ''' Fetches one payment profile of a customer and returns its masked form, or Nothing on
        ''' failure. payment_profile_id is already a string and is sent unchanged.
        ''' </summary>
        Public Shared Function GetCustomerPaymentProfile(ByVal profile_id As Long, ByVal payment_profile_id As String) As customerPaymentProfileMaskedType

            Dim ret_payment_profile As customerPaymentProfileMaskedType = Nothing

            ' instantiate the request object
            ' this selects which api call you want to use and populates it with your login info
            Dim request As New getCustomerPaymentProfileRequest()

            PopulateMerchantAuthentication(request)

            ' Only the customer profile id needs converting from Long to text.
            request.customerProfileId = profile_id.ToString
            request.customerPaymentProfileId = payment_profile_id

            Dim xDoc As XmlDocument = Nothing
            Dim success As Boolean = PostRequest(Of getCustomerPaymentProfileRequest)( _
                                                          request, _
                                                          xDoc _
                                                         )

            Dim oResponse As Object = Nothing

            Dim response As getCustomerPaymentProfileResponse = Nothing

            If (success) Then

                success = ProcessXmlResponse(xDoc, oResponse)

            End If

            ' Error replies are shown and give Nothing; a Nothing reply gives Nothing without a
            ' message.
            If TypeOf (oResponse) IsNot getCustomerPaymentProfileResponse Then
                Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)
                If ANResp Is Nothing Then Return ret_payment_profile
                MsgBox("Retrieve Payment Profile Error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1} " & ANResp.messages.message(0).text, , "Get Customer Payment Profile")
                Return ret_payment_profile
            End If

            If (success) Then

                response = oResponse
            End If
            ' The masked payment profile is taken straight from the typed response.
            If Not response Is Nothing Then

                ret_payment_profile = response.paymentProfile
                Return ret_payment_profile
            End If

            Return ret_payment_profile
        End Function


        ''' <summary>
        ''' Overwrites the stored address named by AddressID on a profile with the street, city,
        ''' state and zip currently in the frmAuthorize text boxes. Returns True only for a typed
        ''' response.
        ''' </summary>
        Public Shared Function UpdateCustomerAddress(ByVal profile_id As Long, ByVal AddressID As String) As Boolean
            Dim UpdCustAddressStatus As Boolean = False

            ' instantiate the request object
            ' this selects which api call you want to use and populates it with your login info
            Dim request As New updateCustomerShippingAddressRequest()
            ' Credentials are filled in first, as in every request.
            PopulateMerchantAuthentication(request)

            ' The Ex address type has the customerAddressId field, which is set below through the
            ' request to name the stored address being replaced.
            Dim custAddress As New customerAddressExType

            ' Only four fields are taken from the form, the same as in CreateCustomerAddress.
            custAddress.address = frmAuthorize.txtAddress.Text
            custAddress.city = frmAuthorize.txtCity.Text
            custAddress.state = frmAuthorize.txtState.Text
            custAddress.zip = frmAuthorize.txtZip.Text

            request.customerProfileId = profile_id.ToString
            request.address = custAddress

            ' indicate proper customer ProfileID and customer AddressID
            request.address.customerAddressId = AddressID

            'Send the request to the server

            Dim xDoc As XmlDocument = Nothing
            Dim success As Boolean = PostRequest(Of updateCustomerShippingAddressRequest)( _
                                                          request, _
                                                          xDoc _
                                                         )

            Dim oResponse As Object = Nothing

            Dim response As updateCustomerShippingAddressResponse = Nothing

            If (success) Then

                success = ProcessXmlResponse(xDoc, oResponse)

            End If

            ' A non-typed reply returns False, with a message box unless it is Nothing.
            If TypeOf (oResponse) IsNot updateCustomerShippingAddressResponse Then

                Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)
                If ANResp Is Nothing Then Return UpdCustAddressStatus

                MsgBox("Updated Address Error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1} " & ANResp.messages.message(0).text, , "Update Customer Address")

                Return UpdCustAddressStatus

            End If

            If (success) Then

                response = oResponse

            End If

            ' Any typed response counts as success; no message code is checked.
            If Not response Is Nothing Then

                UpdCustAddressStatus = True

                Return UpdCustAddressStatus

            End If

            Return UpdCustAddressStatus
        End Function

        ''' <summary>
        ''' Replaces a stored card payment profile with a new card number and expiry plus billing
        ''' details read from frmAuthorize; no security code is sent. Returns True for a typed
        ''' response.
        ''' </summary>
        Public Shared Function UpdateCustomerPaymentProfile(ByVal profile_id As Long, ByVal PaymentProfileID As String, ByVal CardNumber As String, ByVal ExpirationDate As String) As Boolean
            ' Status text is repainted before the blocking call.
            frmAuthorize.lblPromptMsg.Text = "Updating customer payment profile"
            frmAuthorize.lblPromptMsg.Refresh()
            Dim updCustomerPaymentprofileStatus As Boolean = False

            ' instantiate the request object
            ' this selects which api call you want to use and populates it with your login info
            Dim request As New updateCustomerPaymentProfileRequest()
            PopulateMerchantAuthentication(request)
            Dim newPaymentProfile As New customerPaymentProfileExType()

            Dim pt As New paymentType
            Dim cc As New creditCardType
            cc.cardNumber = CardNumber
            cc.expirationDate = ExpirationDate
            ' The card object becomes the single payment item, as in CreateCustomerPaymentProfile.
            pt.Item = cc

            newPaymentProfile.payment = pt
            ' A new billTo address is built, so every billing field sent comes from the form or
            ' from the fixed values below.
            newPaymentProfile.billTo = New customerAddressType

            newPaymentProfile.billTo.firstName = frmAuthorize.txtFirstName.Text
            newPaymentProfile.billTo.lastName = frmAuthorize.txtLastName.Text
            ' company is sent as a single space rather than left empty; the card variant does the
            ' same for fax.
            newPaymentProfile.billTo.company = " "
            newPaymentProfile.billTo.address = frmAuthorize.txtAddress.Text
            newPaymentProfile.billTo.city = frmAuthorize.txtCity.Text
            newPaymentProfile.billTo.state = frmAuthorize.txtState.Text
            newPaymentProfile.billTo.zip = frmAuthorize.txtZip.Text
            newPaymentProfile.billTo.country = frmAuthorize.txtCountry.Text
            newPaymentProfile.billTo.phoneNumber = frmAuthorize.txtPhone.Text
            ' faxNumber also gets a single space, while the bank variant leaves it Nothing.
            newPaymentProfile.billTo.faxNumber = " "

            request.customerProfileId = profile_id.ToString

            request.paymentProfile = newPaymentProfile

            ' Set through the request after the profile is assigned, so it names the stored
            ' payment profile being replaced.
            request.paymentProfile.customerPaymentProfileId = PaymentProfileID

            Dim xDoc As XmlDocument = Nothing
            Dim success As Boolean = PostRequest(Of updateCustomerPaymentProfileRequest)( _
                                                          request, _
                                                          xDoc _
                                                         )

            Dim oResponse As Object = Nothing

            Dim response As updateCustomerPaymentProfileResponse = Nothing

            If (success) Then

                success = ProcessXmlResponse(xDoc, oResponse)

            End If


            ' A non-typed reply returns False, with a message box unless it is Nothing.
            If TypeOf (oResponse) IsNot updateCustomerPaymentProfileResponse Then

                Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)
                If ANResp Is Nothing Then Return updCustomerPaymentprofileStatus

                MsgBox("Update Payment Profile Error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1} " & ANResp.messages.message(0).code & ANResp.messages.message(0).text, , "Update Customer Payment Profile")

                Return updCustomerPaymentprofileStatus
            End If

            If (success) Then

                response = oResponse

            End If
            ' Any typed response counts as success, with no code check.
            If Not response Is Nothing Then

                updCustomerPaymentprofileStatus = True
                Return updCustomerPaymentprofileStatus
            End If

            Return updCustomerPaymentprofileStatus
        End Function

        ''' <summary>
        ''' Bank-account counterpart of UpdateCustomerPaymentProfile. The payment is an account
        ''' number and routing number, BillToFirstName is used as the name on the account, and the
        ''' billing address comes from the same form fields.
        ''' </summary>
        Public Shared Function UpdateCustomerPaymentProfileBank(ByVal profile_id As Long, ByVal PaymentProfileID As String, ByVal BankNumber As String, ByVal RoutingNumber As String, ByVal BillToFirstName As String) As Boolean

            Dim updCustomerPaymentprofileStatus As Boolean = False

            ' instantiate the request object
            ' this selects which api call you want to use and populates it with your login info
            Dim request As New updateCustomerPaymentProfileRequest()
            PopulateMerchantAuthentication(request)
            Dim newPaymentProfile As New customerPaymentProfileExType()

            Dim pt2 As New paymentType
            Dim ba As New bankAccountType
            ba.accountNumber = BankNumber
            ba.routingNumber = RoutingNumber
            ba.nameOnAccount = BillToFirstName
            ' Putting a bankAccountType in paymentType.Item makes this a bank payment instead of a
            ' card.
            pt2.Item = ba

            newPaymentProfile.payment = pt2
            newPaymentProfile.billTo = New customerAddressType

            ' Billing fields are read from the form exactly as in the card variant.
            newPaymentProfile.billTo.firstName = frmAuthorize.txtFirstName.Text
            newPaymentProfile.billTo.lastName = frmAuthorize.txtLastName.Text
            newPaymentProfile.billTo.company = " "
            newPaymentProfile.billTo.address = frmAuthorize.txtAddress.Text
            newPaymentProfile.billTo.city = frmAuthorize.txtCity.Text
            newPaymentProfile.billTo.state = frmAuthorize.txtState.Text
            newPaymentProfile.billTo.zip = frmAuthorize.txtZip.Text
            newPaymentProfile.billTo.country = frmAuthorize.txtCountry.Text
            newPaymentProfile.billTo.phoneNumber = frmAuthorize.txtPhone.Text
            ' Left Nothing here, rather than the single space the card variant sends.
            newPaymentProfile.billTo.faxNumber = Nothing

            request.customerProfileId = profile_id.ToString

            request.paymentProfile = newPaymentProfile

            ' Names the stored payment profile that this bank account replaces.
            request.paymentProfile.customerPaymentProfileId = PaymentProfileID

            Dim xDoc As XmlDocument = Nothing
            Dim success As Boolean = PostRequest(Of updateCustomerPaymentProfileRequest)( _
                                                          request, _
                                                          xDoc _
                                                         )

            Dim oResponse As Object = Nothing

            Dim response As updateCustomerPaymentProfileResponse = Nothing

            If (success) Then

                success = ProcessXmlResponse(xDoc, oResponse)

            End If

            ' Error replies are reported unless they are Nothing, and False is returned.
            If TypeOf (oResponse) IsNot updateCustomerPaymentProfileResponse Then
                Dim ANResp As ANetApiResponse = CType(oResponse, ANetApiResponse)
                If ANResp Is Nothing Then Return updCustomerPaymentprofileStatus
                MsgBox("Updated Bank Payment Profile Error" & vbLf & vbTab & " code: {0} " & ANResp.messages.message(0).code & vbLf & vbTab & " msg: {1} " & ANResp.messages.message(0).text, , "Update Customer Bank Payment Profile")

                Return updCustomerPaymentprofileStatus

            End If

            If (success) Then

                response = oResponse

            End If

            ' A typed response alone makes the function return True.
            If Not response Is Nothing Then

                updCustomerPaymentprofileStatus = True
                Return updCustomerPaymentprofileStatus
            End If
            Return updCustomerPaymentprofileStatus
        End Function

    End Class
End Namespace
