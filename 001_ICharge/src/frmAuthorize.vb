' Runs one card transaction for a calling program and reports the outcome in a result file. Load
' reads an XML parameter file named on the command line and a gateway config file, fills the
' boxes, and either finishes at once (status D deletes a profile; type T captures) or enables the
' one action button that fits the transaction type letter. Each action either works through
' CustomerProfileAPIXML.Program, creating or reusing a customer and payment profile and then
' running a pre-auth, auth-capture, capture, refund, void or validation, or goes through the
' IBizPay control Icharge1. Every outcome lands in shared response fields, which ProcResultFile
' writes as NAME=value lines to the result file and echoes to a .LOG file beside it. The log must
' be open before any of these run, and CloseMe closes it and then the form; the profile IDs kept
' in fields let a validation be followed by a pre-auth or auth on the same profiles.
Imports System.Xml
Imports System.ComponentModel
Imports System.IO
Imports nsoftware.IBizPay
Imports AnetApiSchema

''' <summary>
''' All state between Load, the button handlers and ProcResultFile lives in the form-level fields
''' below. No transaction method takes parameters or returns a value, so each one reads the text
''' boxes, combo boxes and Pass/INI fields and leaves its outcome in the response fields for
''' ProcResultFile.
''' </summary>
Public Class frmAuthorize

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Values read from the parameter file in Load. PassCCExpYR holds two digits on arrival and
    ''' four once Load adds 2000. The transaction methods later overwrite PassCCNo, PassCCExpMM and
    ''' PassCCExpYR from the card box and the expiry combo boxes, so the form, not the file, decides
    ''' what is sent.
    ''' </summary>
    Dim PassTrxTyp As String
    Dim PassTrxAmt As String
    Dim PassTrxDesc As String
    Dim PassDocNo As String
    Dim PassCCNo As String
    Dim PassCCExpDat As Integer
    Dim PassCCExpMM As Integer
    Dim PassCCExpYR As Integer
    ''' <summary>
    ''' The earlier gateway transaction that void, refund and capture act on. An empty value makes
    ''' Void report an expired transaction without calling the gateway, and refund and capture run
    ''' it through Long.Parse, so it must be numeric there.
    ''' </summary>
    Dim PassTrxID As String
    Dim PassApprvCod As String
    Dim PassResponseCod As String
    Dim PassResponseTxt As String
    Dim PassAVSResult As String
    Dim PassCVVResult As String
    ''' <summary>
    ''' Parsed with Integer.Parse in Load, so ApprvStat must hold a whole number, or Load shows a
    ''' parameter error and closes.
    ''' </summary>
    Dim PassApprvStat As Integer
    Dim PassCustFirstName As String
    Dim PassCustLastName As String
    Dim PassCustAdrs As String
    Dim PassCustCity As String
    Dim PassCustSt As String
    Dim PassCustZip As String
    Dim PassCustPhone As String
    Dim PassCustEmail As String
    Dim PassCustNo As String
    Dim PassUsePmtLog As String
    ''' <summary>
    ''' Path of the result file. The log goes to this path with .LOG appended, and ProcResultFile
    ''' recreates the result file on every call, so only the last outcome written survives.
    ''' </summary>
    Dim PassRsltFilNam As String
    ''' <summary>
    ''' Zero means no profile yet. The auth, pre-auth, validate and auth-capture paths then create
    ''' one and keep the new ID here, so a later step on the same form reuses it instead of creating
    ''' another. Both IDs are written to the result file.
    ''' </summary>
    Dim PassCustomerProfileID As Long
    Dim PassPaymentProfileID As Long
    ''' <summary>
    ''' Compared with C and D. C means a stored payment profile supplies the card: the card controls
    ''' are locked, Pre-Auth skips its box checks and the result file gets a six-zero expiry. D
    ''' makes Load delete the customer profile and close.
    ''' </summary>
    Dim PassProfileStatus As String


    ''' <summary>
    ''' Settings from ICHARGE\IchargeConfig.xml, each later compared with the exact text Y. Only
    ''' gateway, gatewayurl, validateparam, addressrequired, ziprequired and processpreauth are read
    ''' from that file; the transaction key and login come from the application settings.
    ''' </summary>
    Dim INIGatewayNo As String
    Dim INIGatewayURL As String
    Dim INITestMode As String
    ''' <summary>
    ''' Declared Friend, so other code in the same assembly can read the transaction key and login.
    ''' Load fills both from the TransactionKey and ApiLoginId application settings, and the IBizPay
    ''' paths send them to the gateway.
    ''' </summary>
    Friend INITransKey As String
    Friend INIMerchLogin As String
    Dim INIMerchPasswd As String
    Dim INIRecordLine As String
    ''' <summary>
    ''' Y makes Load enable Validate as the first step for types P and A, instead of Pre-Auth or
    ''' Auth.
    ''' </summary>
    Dim INIValidateParam As String
    Dim INIAddressRequired As String
    Dim INIZipRequired As String
    ''' <summary>
    ''' Y sends Pre-Auth straight to ProcessPreAuth. Any other value routes Pre-Auth through
    ''' ValidatePreAuth, and N also makes ValidatePreAuth write the result and close on approval,
    ''' and makes type T use ProcAuthCapture when ValidateFlag is Y.
    ''' </summary>
    Dim INIProcessPreAuth As String

    ''' <summary>
    ''' Outcome of the latest transaction, shared by every processing method and read by
    ''' ProcResultFile. The profile paths fill these from fixed positions of the returned string
    ''' array: 0 response code, 2 reason code, 3 text, 4 approval code, 5 AVS, 6 transaction ID, 7
    ''' invoice, 8 description, 9 amount, 38 CVV and 51 card type.
    ''' </summary>
    Dim ResponseCode As String
    ''' <summary>
    ''' Used for the approval decisions and the Void messages only; ProcResultFile does not write
    ''' it.
    ''' </summary>
    Dim ResponseReasonCode As String
    Dim ResponseReasonText As String
    Dim AuthorizationCode As String
    Dim AVSResponse As String
    Dim TransactionID As String
    Dim InvoiceNumber As String
    Dim CVVResponse As String
    ''' <summary>
    ''' Card number as reported by the last path. ProcResultFile masks all but the last four
    ''' characters before writing it.
    ''' </summary>
    Dim CardNo As String
    ''' <summary>
    ''' The profile paths zero these and the IBizPay paths fill them from the control, but the
    ''' result file takes its expiry from the combo boxes instead.
    ''' </summary>
    Dim ExpMonth As Integer
    Dim ExpYear As Integer
    ''' <summary>
    ''' Set by cbExpYear_Validating from the selected year.
    ''' </summary>
    Dim valExpYear As Integer
    ''' <summary>
    ''' Decides whether most paths close the form after writing the result. It is written to the
    ''' result file as True or False.
    ''' </summary>
    Dim ResponseApproval As Boolean
    ''' <summary>
    ''' Assigned from the returned text, so it is converted implicitly and needs numeric text.
    ''' </summary>
    Dim TransactionAmount As Decimal
    Dim TransactionDesc As String
    Dim PassCreditCardType As String
    ''' <summary>
    ''' Starts as a single space so it never equals Y until the parameter file supplies a value.
    ''' From the file, Y together with processpreauth N makes type T run ProcAuthCapture rather than
    ''' ProcCapture.
    ''' </summary>
    Dim PassValidateFlag As String
    ''' <summary>
    ''' Written as VALIDATE USED. Pre-Auth sets N when it goes straight to ProcessPreAuth and Y when
    ''' it goes through ValidatePreAuth. The other paths leave it as it was, which is empty in the
    ''' file if it was never set.
    ''' </summary>
    Dim ResultValidateFlag As String


    ''' <summary>
    ''' The log opens in Load and closes in CloseMe, or in FormClosing when the window is closed
    ''' directly. The result writer is opened and closed inside each ProcResultFile call.
    ''' </summary>
    Dim IchargeRsltWriter As StreamWriter
    ''' <summary>
    ''' Load opens this as the result path plus .LOG. Every processing method writes to it without a
    ''' check, so each one depends on Load having opened it. CloseMe and FormClosing set it to
    ''' Nothing once closed, and that is how each of them tells whether closing work remains.
    ''' </summary>
    Dim IchargeLogWriter As StreamWriter


    ''' <summary>
    ''' Pre-Auth button. It clears earlier error marks, checks the required boxes unless the profile
    ''' status is C, then hands the request either straight to ProcessPreAuth or to ValidatePreAuth
    ''' according to processpreauth, and records which one ran in ResultValidateFlag.
    ''' </summary>
    Private Sub bPreAuth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bPreAuth.Click

        'reset the error provider
        ErrorProvider1.SetError(txtCardNumber, "")
        ErrorProvider1.SetError(txtCVV2, "")
        ErrorProvider1.SetError(txtFirstName, "")
        ErrorProvider1.SetError(txtLastName, "")
        ErrorProvider1.SetError(txtAddress, "")
        ErrorProvider1.SetError(txtZip, "")

        ' With status C a stored payment profile supplies the card, and Load has made the card
        ' controls read-only, so none of the box checks run for that status.
        If PassProfileStatus = "C" Then

        Else
            'perform data validations before executing the transacation
            If txtCardNumber.Text = "" Then
                txtCardNumber.Focus()
                ErrorProvider1.SetError(txtCardNumber, "Required Field!")
                Exit Sub
            End If

            If txtCVV2.Text = "" Then
                txtCVV2.Focus()
                ErrorProvider1.SetError(txtCVV2, "Required Field!")
                Exit Sub
            End If

            If txtFirstName.Text = "" Then
                txtFirstName.Focus()
                ErrorProvider1.SetError(txtFirstName, "Required Field!")
                Exit Sub
            End If

            If txtLastName.Text = "" Then
                txtLastName.Focus()
                ErrorProvider1.SetError(txtLastName, "Required Field!")
                Exit Sub
            End If

            ' Address and zip are required only when the config value is exactly Y; any other
            ' value, including empty, skips them.
            If INIAddressRequired = "Y" Then
                If txtAddress.Text = "" Then
                    txtAddress.Focus()
                    ErrorProvider1.SetError(txtAddress, "Required Field!")
                    Exit Sub
                End If
            End If

            If INIZipRequired = "Y" Then
                If txtZip.Text = "" Then
                    txtZip.Focus()
                    ErrorProvider1.SetError(txtZip, "Required Field!")
                    Exit Sub
                End If
            End If

            If txtFirstName.Text = "" Then
                MsgBox("ERROR: First and Last name must be entered", MsgBoxStyle.OkOnly, "Data Error")
                txtFirstName.ReadOnly = False
                txtFirstName.TabStop = True
                txtFirstName.Focus()
                Exit Sub
            End If

            If txtLastName.Text = "" Then
                MsgBox("ERROR: First and Last name must be entered", MsgBoxStyle.OkOnly, "Data Error")
                txtLastName.ReadOnly = False
                txtLastName.TabStop = True
                txtLastName.Focus()
                Exit Sub
            End If
        End If
        lblPromptMsg.Text = "Processing pre-auth payment"
        lblPromptMsg.Refresh()

        IchargeLogWriter.WriteLine("Pre-Auth Button pushed")

        ' Without an existing customer profile a new one will be built from the card, so card and
        ' CVV are checked again here with a log line. This matters on the status C path, where the
        ' box checks above were skipped.
        If PassCustomerProfileID = 0 Then

            'check values before creating new customer profile
            If txtCVV2.Text = "" Then
                IchargeLogWriter.WriteLine("Validation error: CVV data not entered")
                MsgBox("ERROR: CVV data not entered", MsgBoxStyle.OkOnly, "Authorization Error")
                txtCVV2.Focus()
                Exit Sub
            End If

            If txtCardNumber.Text = "" Then
                IchargeLogWriter.WriteLine("Validation error: Credit card not entered")
                MsgBox("ERROR: Credit card not entered", MsgBoxStyle.OkOnly, "Authorization Error")
                txtCardNumber.Focus()
                Exit Sub
            End If


        End If


        ' A processpreauth value other than Y, including N or empty, sends the request to
        ' ValidatePreAuth. That method writes the result and closes on approval only for N; for
        ' any other value it writes nothing and leaves the form open.
        If INIProcessPreAuth = "Y" Then

            'process the pre auth transaction
            ResultValidateFlag = "N"

            ProcessPreAuth()
            Exit Sub
        Else
            ' Y records that this pre-auth was settled by a validation of the payment profile
            ' rather than by a pre-auth transaction.
            ResultValidateFlag = "Y"

            ValidatePreAuth()
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Creates the customer and payment profiles when their IDs are zero, sends a pre-authorization
    ''' against them, and maps the returned array into the response fields. The outcome is shown and
    ''' written by ProcResultFile, and the form closes only on approval. After a decline the form
    ''' stays open, and another attempt reuses the profile IDs already set, so no profile is created
    ''' again.
    ''' </summary>
    Private Sub ProcessPreAuth()

        Dim NewParam As String()
        Dim PassStringBack As String

        If PassCustomerProfileID = 0 Then
            ' The first argument is the current tick count, so each new profile gets a different
            ' value. The name sent is the first and last name joined with no space, so Ann and Lee
            ' give AnnLee. A returned ID of zero is treated as failure just below.
            PassCustomerProfileID = CustomerProfileAPIXML.Program.CreateCustomerProfile(DateTime.Now.Ticks.ToString, txtEmail.Text, txtFirstName.Text + txtLastName.Text)
            IchargeLogWriter.WriteLine("Validation: " & PassCustomerProfileID)
        End If
        '
        If PassCustomerProfileID = 0 Then
            IchargeLogWriter.WriteLine("Validation error: Creating customer profile")
            MsgBox("Error creating customer profile", MsgBoxStyle.OkOnly, "Customer Profile Error")
            Exit Sub
        End If

        ' The card and expiry are read from the form at this point and replace the parameter-file
        ' values. Each combo box must have a selected item for these parses.
        PassCCNo = txtCardNumber.Text
        PassCCExpMM = Integer.Parse(cbExpMonth.SelectedItem.ToString)
        PassCCExpYR = Integer.Parse(cbExpYear.SelectedItem.ToString)

        If PassPaymentProfileID = 0 Then
            IchargeLogWriter.WriteLine("Validation: Creating payment profile")
            ' The expiry goes as year, dash, two-digit month, so year 2027 and month 5 give
            ' 2027-05. The second argument is False in every call to this method in this form.
            PassPaymentProfileID = CustomerProfileAPIXML.Program.CreateCustomerPaymentProfile(PassCustomerProfileID, False, PassCCNo, PassCCExpYR.ToString + "-" + PassCCExpMM.ToString("00"), txtCVV2.Text)
            IchargeLogWriter.WriteLine(PassPaymentProfileID)

            If PassPaymentProfileID = 0 Then
                IchargeLogWriter.WriteLine("Error creating Payment Profile")
                MsgBox("Error creating payment profile", MsgBoxStyle.OkOnly, "Payment Profile Error")
                Exit Sub
            End If
            'update the Customer Profile
            Dim customerProfile As customerProfileMaskedType = CustomerProfileAPIXML.Program.GetCustomerProfile(PassCustomerProfileID)
            Dim resultupdate As Boolean = False
            ' After a new payment profile is created, the customer profile is fetched and sent
            ' back, and the payment profile is updated with the same card and expiry. A missing
            ' profile, or one listing no payment profiles, stops here with an error box and no
            ' result file.
            If customerProfile IsNot Nothing Then
                IchargeLogWriter.WriteLine("Validation: Updating customer profile")
                resultupdate = CustomerProfileAPIXML.Program.UpdateCustomerProfile(customerProfile)

                If customerProfile.paymentProfiles.Length > 0 Then
                    ' Updates the payment profile just created, using the card number and expiry
                    ' from the form.
                    CustomerProfileAPIXML.Program.UpdateCustomerPaymentProfile(PassCustomerProfileID, PassPaymentProfileID, txtCardNumber.Text, PassCCExpYR.ToString + "-" + PassCCExpMM.ToString("00"))
                Else
                    IchargeLogWriter.WriteLine("Validation: Error updating customer profile")
                    MsgBox("Error updating Customer Profile", MsgBoxStyle.OkOnly, "Update Profile Error")
                    Exit Sub
                End If
            Else
                IchargeLogWriter.WriteLine("Validation: Error updating customer profile")
                MsgBox("Error updating Customer Profile", MsgBoxStyle.OkOnly, "Update Profile Error")
                Exit Sub
            End If

        End If


        ' The array is replaced by the call's return value. String.Join below reads elements 0 to
        ' 67, so the returned array must hold at least 68 entries.
        ReDim NewParam(68)

        'Process the transaction
        Try
            ' The invoice sent is the invoice box plus a dash and the current second, so invoice
            ' 1042 sent 37 seconds past the minute becomes 1042-37. Any exception is shown, stored
            ' as response code 2 with a fixed reason text, and written to the result file, and the
            ' form stays open.
            NewParam = CustomerProfileAPIXML.Program.PreAuthTransaction(PassCustomerProfileID, PassPaymentProfileID, txtAmount.Text, txtInvoice.Text + "-" + DateTime.Now.Second.ToString, txtDescription.Text)
        Catch ex As Exception
            IchargeLogWriter.WriteLine("Error creating transaction - Pre-Auth " & ex.GetType().ToString() & ": " & ex.Message)
            MsgBox(ex.GetType().ToString() & ": " & ex.Message, MsgBoxStyle.OkOnly, "Pre-Authorization Error")
            ResponseCode = "2"
            ResponseReasonCode = "2"
            ResponseApproval = False
            ResponseReasonText = "Pre-Authorization Error"
            ProcResultFile()
            Exit Sub
        End Try

        PassStringBack = Nothing
        ' The first 68 fields go to the log as one comma-separated line before they are picked
        ' apart into the response fields.
        PassStringBack = String.Join(",", NewParam, 0, 68)

        IchargeLogWriter.WriteLine(PassStringBack)

        AuthorizationCode = NewParam(4)
        AVSResponse = NewParam(5)

        ResponseCode = NewParam(0)
        ResponseReasonCode = NewParam(2)

        CVVResponse = NewParam(38)
        InvoiceNumber = NewParam(7)
        TransactionID = NewParam(6)
        ResponseReasonText = NewParam(3)

        ' Approval needs both the response code and the reason code to be 1; any other pair counts
        ' as a decline.
        If ResponseCode = "1" And ResponseReasonCode = "1" Then
            IchargeLogWriter.WriteLine("Pre-Auth approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = True
        Else
            IchargeLogWriter.WriteLine("Pre-Auth not approved: Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = False
        End If

        ' The profile paths report no expiry of their own, and the result file takes its expiry
        ' from the combo boxes.
        ExpMonth = 0
        ExpYear = 0

        TransactionAmount = NewParam(9)
        TransactionDesc = NewParam(8)
        PassCreditCardType = NewParam(51)
        ' CardNo holds the full number from the box here; ProcResultFile masks it before writing.
        CardNo = txtCardNumber.Text

        lblPromptMsg.Text = ""
        lblPromptMsg.Refresh()

        Dim Msg As String = "Approval Code: " & AuthorizationCode & vbCrLf & _
                            "Response AVS: " & AVSResponse & vbCrLf & _
                            "Response Code: " & ResponseCode & vbCrLf & _
                            "Response CVV2: " & CVVResponse & vbCrLf & _
                            "Invoice Number: " & InvoiceNumber & vbCrLf & _
                            "Transaction ID: " & TransactionID & vbCrLf & _
                            "Response Text: " & ResponseReasonText & vbCrLf & vbCrLf

        If ResponseApproval = False Then
            Msg = Msg & "Transaction Declined."
        End If
        ' The message box is modal, so the result file is written only after the user dismisses
        ' it.
        MessageBox.Show(Me, Msg)

        ' The result is written before any close so the calling program finds it. On a decline the
        ' form stays open, and the next write replaces the file.
        ProcResultFile()
        If ResponseApproval = True Then
            CloseMe()
        End If

    End Sub

    ''' <summary>
    ''' Auth button. It checks the boxes as Pre-Auth does, creates the profiles when needed, runs an
    ''' authorize-and-capture on them, writes the result and closes on approval. Unlike Pre-Auth,
    ''' the card number and names are always required, and status C waives only the CVV.
    ''' </summary>
    Private Sub bAuth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAuth.Click
        'reset the error provider
        ErrorProvider1.SetError(txtCardNumber, "")
        ErrorProvider1.SetError(txtCVV2, "")
        ErrorProvider1.SetError(txtFirstName, "")
        ErrorProvider1.SetError(txtLastName, "")
        ErrorProvider1.SetError(txtAddress, "")
        ErrorProvider1.SetError(txtZip, "")

        'perform data validations before executing the transacation
        If txtCardNumber.Text = "" Then
            txtCardNumber.Focus()
            ErrorProvider1.SetError(txtCardNumber, "Required Field!")
            Exit Sub
        End If

        ' Status C waives only the CVV; the card number box, which Load fills from the stored
        ' profile for that status, must still hold text.
        If txtCVV2.Text = "" And PassProfileStatus <> "C" Then
            txtCVV2.Focus()
            ErrorProvider1.SetError(txtCVV2, "Required Field!")
            Exit Sub
        End If

        If txtFirstName.Text = "" Then
            txtFirstName.Focus()
            ErrorProvider1.SetError(txtFirstName, "Required Field!")
            Exit Sub
        End If

        If txtLastName.Text = "" Then
            txtLastName.Focus()
            ErrorProvider1.SetError(txtLastName, "Required Field!")
            Exit Sub
        End If

        If INIAddressRequired = "Y" Then
            If txtAddress.Text = "" Then
                txtAddress.Focus()
                ErrorProvider1.SetError(txtAddress, "Required Field!")
                Exit Sub
            End If
        End If

        If INIZipRequired = "Y" Then
            If txtZip.Text = "" Then
                txtZip.Focus()
                ErrorProvider1.SetError(txtZip, "Required Field!")
                Exit Sub
            End If
        End If

        lblPromptMsg.Text = "Processing auth payment"
        lblPromptMsg.Refresh()

        IchargeLogWriter.WriteLine("Auth Button pushed")

        If txtFirstName.Text = "" Then
            MsgBox("ERROR: First and Last name must be entered", MsgBoxStyle.OkOnly, "Data Error")
            txtFirstName.ReadOnly = False
            txtFirstName.TabStop = True
            txtFirstName.Focus()
            Exit Sub
        End If

        If txtLastName.Text = "" Then
            MsgBox("ERROR: First and Last name must be entered", MsgBoxStyle.OkOnly, "Data Error")
            txtLastName.ReadOnly = False
            txtLastName.TabStop = True
            txtLastName.Focus()
            Exit Sub
        End If

        ' When a new profile will be created, the card data is checked again with a log line and a
        ' message box. This matters for status C with no customer profile, where the CVV was not
        ' required above.
        If PassCustomerProfileID = 0 Then

            'check values before creating new customer profile
            If txtCVV2.Text = "" Then
                IchargeLogWriter.WriteLine("Validation error: CVV data not entered")
                MsgBox("ERROR: CVV data not entered", MsgBoxStyle.OkOnly, "Authorization Error")
                txtCVV2.Focus()
                Exit Sub
            End If

            If txtCardNumber.Text = "" Then
                IchargeLogWriter.WriteLine("Validation error: Credit card not entered")
                MsgBox("ERROR: Credit card not entered", MsgBoxStyle.OkOnly, "Authorization Error")
                txtCardNumber.Focus()
                Exit Sub
            End If


        End If

        Dim NewParam As String()
        Dim PassStringBack As String

        If PassCustomerProfileID = 0 Then
            ' Same profile creation as ProcessPreAuth: the tick count as the first value, the
            ' names joined without a space, and zero treated as failure. Exceptions from this call
            ' are not caught here.
            PassCustomerProfileID = CustomerProfileAPIXML.Program.CreateCustomerProfile(DateTime.Now.Ticks.ToString, txtEmail.Text, txtFirstName.Text + txtLastName.Text)
            IchargeLogWriter.WriteLine("Validation: " & PassCustomerProfileID)
        End If
        '
        If PassCustomerProfileID = 0 Then
            IchargeLogWriter.WriteLine("Validation error: Creating customer profile")
            MsgBox("Error creating customer profile", MsgBoxStyle.OkOnly, "Customer Profile Error")
            Exit Sub
        End If

        PassCCNo = txtCardNumber.Text
        PassCCExpMM = Integer.Parse(cbExpMonth.SelectedItem.ToString)
        PassCCExpYR = Integer.Parse(cbExpYear.SelectedItem.ToString)

        ' A new payment profile is created and synced only when none was passed in. An existing
        ' payment profile ID is used as it is, whatever card is in the box.
        If PassPaymentProfileID = 0 Then
            IchargeLogWriter.WriteLine("Validation: Creating payment profile")
            PassPaymentProfileID = CustomerProfileAPIXML.Program.CreateCustomerPaymentProfile(PassCustomerProfileID, False, PassCCNo, PassCCExpYR.ToString + "-" + PassCCExpMM.ToString("00"), txtCVV2.Text)
            IchargeLogWriter.WriteLine(PassPaymentProfileID)

            If PassPaymentProfileID = 0 Then
                IchargeLogWriter.WriteLine("Error creating Payment Profile")
                MsgBox("Error creating payment profile", MsgBoxStyle.OkOnly, "Payment Profile Error")
                Exit Sub
            End If
            'update the Customer Profile
            Dim customerProfile As customerProfileMaskedType = CustomerProfileAPIXML.Program.GetCustomerProfile(PassCustomerProfileID)
            Dim resultupdate As Boolean = False
            If customerProfile IsNot Nothing Then
                IchargeLogWriter.WriteLine("Validation: Updating customer profile")

                resultupdate = CustomerProfileAPIXML.Program.UpdateCustomerProfile(customerProfile)

                If customerProfile.paymentProfiles.Length > 0 Then
                    CustomerProfileAPIXML.Program.UpdateCustomerPaymentProfile(PassCustomerProfileID, PassPaymentProfileID, txtCardNumber.Text, PassCCExpYR.ToString + "-" + PassCCExpMM.ToString("00"))
                Else
                    IchargeLogWriter.WriteLine("Validation: Error updating customer profile")
                    MsgBox("Error updating Customer Profile", MsgBoxStyle.OkOnly, "Update Profile Error")
                    Exit Sub
                End If
            Else
                IchargeLogWriter.WriteLine("Validation: Error updating customer profile")
                MsgBox("Error updating Customer Profile", MsgBoxStyle.OkOnly, "Update Profile Error")
                Exit Sub
            End If
        End If

        ReDim NewParam(68)
        IchargeLogWriter.WriteLine("Authorization button pushed")

        'Process the transaction
        Try
            ' Uses AuthCaptureTransaction, the same call ProcessCIMCapture and ProcAuthCapture
            ' use, with the invoice suffixed by the current second as in Pre-Auth.
            NewParam = CustomerProfileAPIXML.Program.AuthCaptureTransaction(PassCustomerProfileID, PassPaymentProfileID, txtAmount.Text, txtInvoice.Text + "-" + DateTime.Now.Second.ToString, txtDescription.Text)
        Catch ex As Exception
            IchargeLogWriter.WriteLine("Authorization error: " & ex.GetType().ToString() & ": " & ex.Message)
            MsgBox(ex.GetType().ToString() & ": " & ex.Message, MsgBoxStyle.OkOnly, "Authorization Error")
            ResponseCode = "2"
            ResponseReasonCode = "2"
            ResponseApproval = False
            ResponseReasonText = "Authorization Error"
            ProcResultFile()
            Exit Sub
        End Try

        PassStringBack = Nothing
        PassStringBack = String.Join(",", NewParam, 0, 68)

        IchargeLogWriter.WriteLine(PassStringBack)

        AuthorizationCode = NewParam(4)
        AVSResponse = NewParam(5)

        ResponseCode = NewParam(0)
        ResponseReasonCode = NewParam(2)

        CVVResponse = NewParam(38)
        InvoiceNumber = NewParam(7)
        TransactionID = NewParam(6)
        ResponseReasonText = NewParam(3)

        If ResponseCode = "1" And ResponseReasonCode = "1" Then
            IchargeLogWriter.WriteLine("Authorization approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = True
        Else
            IchargeLogWriter.WriteLine("Authorization not approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = False
        End If

        ExpMonth = 0
        ExpYear = 0

        TransactionAmount = NewParam(9)
        TransactionDesc = NewParam(8)
        PassCreditCardType = NewParam(51)
        CardNo = txtCardNumber.Text

        lblPromptMsg.Text = ""
        lblPromptMsg.Refresh()

        Dim Msg As String = "Approval Code: " & AuthorizationCode & vbCrLf & _
                            "Response AVS: " & AVSResponse & vbCrLf & _
                            "Response Code: " & ResponseCode & vbCrLf & _
                            "Response CVV2: " & CVVResponse & vbCrLf & _
                            "Invoice Number: " & InvoiceNumber & vbCrLf & _
                            "Transaction ID: " & TransactionID & vbCrLf & _
                            "Response Text: " & ResponseReasonText & vbCrLf & vbCrLf

        If ResponseApproval = False Then
            Msg = Msg & "Transaction Declined."
        End If
        MessageBox.Show(Me, Msg)

        ' The form closes only on approval. A declined auth leaves it open for another try on the
        ' same profile IDs, and the next result replaces this one.
        ProcResultFile()
        If ResponseApproval = True Then
            CloseMe()
        End If

    End Sub

    ''' <summary>
    ''' Capture button. It needs both profile IDs, from the parameter file or an earlier step.
    ''' Without them it writes a Profile Error result and returns with the form still open;
    ''' otherwise ProcessCIMCapture runs, and that method does not close the form either.
    ''' </summary>
    Private Sub bCapture_Click(sender As Object, e As EventArgs) Handles bCapture.Click

        IchargeLogWriter.WriteLine("Capture button pressed")

        'check values before processing the button action
        If PassCustomerProfileID = 0 Or PassPaymentProfileID = 0 Then
            ' The two IDs are concatenated with no separator, so IDs 0 and 55 log as 055.
            IchargeLogWriter.WriteLine("Capture - Invalid Customer or Payment profile ID: " & PassCustomerProfileID & PassPaymentProfileID)
            MsgBox("Invalid Customer or Payment Profile ID", MsgBoxStyle.OkOnly, "Profile Error")
            ResponseCode = "2"
            ResponseReasonCode = "2"
            ResponseApproval = False
            ResponseReasonText = "Profile Error"
            ProcResultFile()

            Exit Sub
        End If

        ProcessCIMCapture()
    End Sub

    ''' <summary>
    ''' Void button. It voids PassTrxID through the profile API, treats two reason codes other than
    ''' 1 as approved, writes the result and closes the form whatever the outcome.
    ''' </summary>
    Private Sub bVoid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bVoid.Click
        Dim NewParam As String()
        Dim PassStringBack As String
        Dim Msg As String = Nothing

        IchargeLogWriter.WriteLine("Void button pressed")

        ' No transaction ID to void is reported as an expired transaction with response code 2.
        ' The message shows the parameter-file invoice number, and the result is written and the
        ' form closed without calling the gateway.
        If PassTrxID = "" Then
            ResponseApproval = False
            ResponseCode = "2"
            ResponseReasonCode = "2"
            ResponseReasonText = "Transaction id expired"

            Dim Msgtemp As String = "Approval Code: " & AuthorizationCode & vbCrLf & _
                                    "Response AVS: " & AVSResponse & vbCrLf & _
                                    "Response CVV2: " & CVVResponse & vbCrLf & _
                                    "Response Code: " & ResponseCode & vbCrLf & _
                                    "Invoice Number: " & PassDocNo & vbCrLf & _
                                    "Transaction ID: " & TransactionID & vbCrLf & _
                                    "Response Text: " & ResponseReasonText & vbCrLf & vbCrLf

            Msg = Msgtemp

            Msg = Msg & "Transaction did not process due to expired transaction."
            MessageBox.Show(Me, Msg)

            ProcResultFile()
            CloseMe()
            Exit Sub
        End If


        ReDim NewParam(68)

        Try
            ' Any exception is written as a Void Error result, and the form still closes.
            NewParam = CustomerProfileAPIXML.Program.VoidTransaction(PassTrxID)
        Catch ex As Exception
            IchargeLogWriter.WriteLine("Void error: " & ex.GetType().ToString() & ": " & ex.Message)
            MsgBox(ex.GetType().ToString() & ": " & ex.Message, MsgBoxStyle.OkOnly, "Void Error")
            ResponseCode = "2"
            ResponseReasonCode = "2"
            ResponseApproval = False
            ResponseReasonText = "Void Error"
            ProcResultFile()
            CloseMe()
            Exit Sub
        End Try

        PassStringBack = Nothing
        PassStringBack = String.Join(",", NewParam, 0, 68)

        IchargeLogWriter.WriteLine(PassStringBack)

        'set approve flag to false before assigning returned values.
        If NewParam(0) = "E00051" Then
            ResponseCode = "2"
            ResponseReasonCode = "2"
            ResponseApproval = False
        End If
        AuthorizationCode = NewParam(4)
        AVSResponse = NewParam(5)

        ResponseCode = NewParam(0)
        ResponseReasonCode = NewParam(2)


        CVVResponse = NewParam(38)
        InvoiceNumber = NewParam(7)
        TransactionID = NewParam(6)
        ResponseReasonText = NewParam(3)

        If ResponseCode = "1" And ResponseReasonCode = "1" Then
            IchargeLogWriter.WriteLine("Void approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = True
        ElseIf ResponseCode = "3" And ResponseReasonCode = "16" Then
            'void is successful, but transaction expired
            IchargeLogWriter.WriteLine("Void not processed due to expired transaction:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response Reason Code: " & ResponseReasonCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ' Assigning the integer 1 to the string field stores "1", so the result file shows
            ' response code 1 for these accepted cases, while the reason code keeps the 16 or 310
            ' tested below.
            ResponseCode = 1
            ResponseApproval = True
        ElseIf ResponseCode = "1" And ResponseReasonCode = "310" Then
            'void already voided and is approved 
            IchargeLogWriter.WriteLine("Void not processed:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response Reason Code: " & ResponseReasonCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseCode = 1
            ResponseApproval = True
        Else
            IchargeLogWriter.WriteLine("Void not approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response Reason Code: " & ResponseReasonCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = False
        End If

        ExpMonth = 0
        ExpYear = 0

        TransactionAmount = NewParam(9)
        TransactionDesc = NewParam(8)
        PassCreditCardType = NewParam(51)
        CardNo = txtCardNumber.Text

        lblPromptMsg.Text = ""
        lblPromptMsg.Refresh()

        Dim Msgtemp2 As String = "Approval Code: " & AuthorizationCode & vbCrLf & _
                                 "Response AVS: " & AVSResponse & vbCrLf & _
                                 "Response CVV2: " & CVVResponse & vbCrLf & _
                                 "Response Code: " & ResponseCode & vbCrLf & _
                                 "Invoice Number: " & InvoiceNumber & vbCrLf & _
                                 "Transaction ID: " & TransactionID & vbCrLf & _
                                 "Response Text: " & ResponseReasonText & vbCrLf & vbCrLf

        Msg = Msgtemp2
        If ResponseApproval = False Then
            Msg = Msg & "Transaction Declined."
        End If
        ' These notes test the reason code kept from the response, which the branches above leave
        ' as 16 or 310 when they accept the void.
        If ResponseApproval = True And ResponseReasonCode = "16" Then
            Msg = Msg & "Transaction did not process due to expired transaction, but Void is approved."
        End If
        If ResponseApproval = True And ResponseReasonCode = "310" Then
            Msg = Msg & "Transaction has already been voided, but transaction is approved."
        End If

        MessageBox.Show(Me, Msg)

        ProcResultFile()

        ' Unlike Auth and Pre-Auth, a void closes the form even when it is declined.
        CloseMe()
    End Sub

    ''' <summary>
    ''' Voids the transaction ID in the box through the IBizPay control instead of the profile API.
    ''' The control gets the gateway number and URL from the config, the transaction key as a
    ''' special field and the merchant login. Approval rests on the response code alone, and only
    ''' IBizPayException is caught.
    ''' </summary>
    Private Sub ProcessAIMVoid()

        IchargeLogWriter.WriteLine("Processing AIM Void")

        Icharge1.Gateway() = INIGatewayNo
        Icharge1.GatewayURL() = INIGatewayURL

        'Test Transaction Request? Turned on by the test mode in the configuration.
        If INITestMode = "Y" Then
            Icharge1.AddSpecialField("x_test_request", "true")
        End If

        'This is used by the Gateway to authenticate you as a merchant.
        Icharge1.AddSpecialField("x_tran_key", INITransKey)

        Icharge1.MerchantLogin() = INIMerchLogin  'name allocated by the gateway

        Try

            ' The ID comes from the transaction ID box, which Load fills from the parameter file
            ' and makes read-only when one was passed.
            Icharge1.VoidTransaction(txtTrxID.Text)

        Catch ex As IBizPayException
            IchargeLogWriter.WriteLine("AIM Void error: " & ex.Message)
            MsgBox("ERROR: " & ex.Message, MsgBoxStyle.OkOnly, "Authorization Error")
            ResponseCode = "2"
            ResponseReasonCode = "2"
            ResponseApproval = False
            ResponseReasonText = "AIM Void Error"
            ProcResultFile()


            Exit Sub
        End Try

        ' The reason code is not read on this path, so ResponseReasonCode keeps whatever an
        ' earlier step left; the result file does not include it.
        AuthorizationCode = Icharge1.Response.ApprovalCode 'returned from the gateway.
        AVSResponse = Icharge1.Response.AVSResult         'AVS result from the gateway.
        ResponseCode = Icharge1.Response.Code             'Main response code from gateway.
        CVVResponse = Icharge1.Response.CVVResult         'CVV Result from the gateway.
        InvoiceNumber = Icharge1.Response.InvoiceNumber     'returned from the gateway.
        TransactionID = Icharge1.Response.TransactionId         'TrxString code from the gateway.
        ResponseReasonText = Icharge1.Response.Text                 'Response text code from gateway.

        If ResponseCode = "1" Then
            IchargeLogWriter.WriteLine("AIM Void approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = True
        Else
            IchargeLogWriter.WriteLine("AIM Void not approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = False
        End If

        Dim Msg As String = "Approval Code: " & AuthorizationCode & vbCrLf & _
                            "Response AVS: " & AVSResponse & vbCrLf & _
                            "Response Code: " & ResponseCode & vbCrLf & _
                            "Response CVV2: " & CVVResponse & vbCrLf & _
                            "Invoice Number: " & InvoiceNumber & vbCrLf & _
                            "Transaction ID: " & TransactionID & vbCrLf & _
                            "Response Text: " & ResponseReasonText & vbCrLf & vbCrLf

        If ResponseApproval = True Then
            Msg = Msg & "Transaction Approved."
        Else
            Msg = Msg & "Transaction Declined."
        End If
        MessageBox.Show(Me, Msg)
        ProcResultFile()
        ' Closes only on approval; a decline leaves the form open after the result file is
        ' written.
        If ResponseApproval = True Then
            CloseMe()
        End If


    End Sub

    ''' <summary>
    ''' Credit button. With no customer profile ID the credit goes through ProcessAIMCredit on the
    ''' card in the form; otherwise a refund of the amount against PassTrxID is sent through the
    ''' profile API. Either way the result is written and the form closes.
    ''' </summary>
    Private Sub bCredit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCredit.Click
        Dim NewParam As String()
        Dim PassStringBack As String

        IchargeLogWriter.WriteLine("Credit button pressed")

        lblPromptMsg.Text = "Processing Credit"
        lblPromptMsg.Refresh()


        If PassCustomerProfileID = 0 Then
            ProcessAIMCredit()
            Exit Sub
        End If

        ReDim NewParam(68)

        Try
            ' Long.Parse runs inside the Try, so an empty or non-numeric transaction ID is caught
            ' here and written as a Refund Error result before the form closes.
            NewParam = CustomerProfileAPIXML.Program.RefundTransaction(PassCustomerProfileID, PassPaymentProfileID, txtAmount.Text, Long.Parse(PassTrxID))

        Catch ex As Exception
            IchargeLogWriter.WriteLine("Credit error: " & ex.GetType().ToString() & ": " & ex.Message)
            MsgBox(ex.GetType().ToString() & ": " & ex.Message, MsgBoxStyle.OkOnly, "Refund Error, will try to process VOID")
            ResponseCode = "2"
            ResponseReasonCode = "2"
            ResponseApproval = False
            ResponseReasonText = "Refund Error"
            ProcResultFile()
            CloseMe()
            Exit Sub
        End Try

        PassStringBack = Nothing
        PassStringBack = String.Join(",", NewParam, 0, 68)

        IchargeLogWriter.WriteLine(PassStringBack)

        If NewParam(0) = "E00051" Then
            ResponseCode = "2"
            ResponseReasonCode = "2"
            ResponseApproval = False
        End If
        AuthorizationCode = NewParam(4)
        AVSResponse = NewParam(5)

        ResponseCode = NewParam(0)
        ResponseReasonCode = NewParam(2)

        CVVResponse = NewParam(38)
        InvoiceNumber = NewParam(7)
        TransactionID = NewParam(6)
        ResponseReasonText = NewParam(3)

        If ResponseCode = "1" And ResponseReasonCode = "1" Then
            IchargeLogWriter.WriteLine("Credit approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = True
        Else
            IchargeLogWriter.WriteLine("Credit not approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = False
        End If

        ExpMonth = 0
        ExpYear = 0

        TransactionAmount = NewParam(9)
        TransactionDesc = NewParam(8)
        PassCreditCardType = NewParam(51)
        CardNo = txtCardNumber.Text

        lblPromptMsg.Text = ""
        lblPromptMsg.Refresh()

        Dim Msg As String = "Approval Code: " & AuthorizationCode & vbCrLf & _
                            "Response AVS: " & AVSResponse & vbCrLf & _
                            "Response Code: " & ResponseCode & vbCrLf & _
                            "Response CVV2: " & CVVResponse & vbCrLf & _
                            "Invoice Number: " & InvoiceNumber & vbCrLf & _
                            "Transaction ID: " & TransactionID & vbCrLf & _
                            "Response Text: " & ResponseReasonText & vbCrLf & vbCrLf

        If ResponseApproval = False Then
            Msg = Msg & "Transaction Declined."
        End If
        MessageBox.Show(Me, Msg)

        ProcResultFile()
        ' Closes on approval and decline alike, so each credit attempt ends the run.
        CloseMe()

    End Sub

    ''' <summary>
    ''' Sends a credit through the IBizPay control for the card number and expiry in the form,
    ''' against the transaction ID in the box, with the gateway set up as in ProcessAIMVoid. Success
    ''' is response code 1. The expiry, amount, description and card number are read back from the
    ''' control afterwards, and the form closes in every case.
    ''' </summary>
    Private Sub ProcessAIMCredit()

        IchargeLogWriter.WriteLine("Processing AIM Credit")

        Icharge1.Gateway() = INIGatewayNo
        Icharge1.GatewayURL() = INIGatewayURL

        If INITestMode = "Y" Then
            Icharge1.AddSpecialField("x_test_request", "true")
        End If

        Icharge1.AddSpecialField("x_tran_key", INITransKey)

        Icharge1.MerchantLogin() = INIMerchLogin 'name allocated by the gateway

        Icharge1.Card.Number = txtCardNumber.Text
        ' The month and year combo items are parsed as integers here; the year is the four-digit
        ' value shown in the list.
        Icharge1.Card.ExpMonth() = Integer.Parse(cbExpMonth.SelectedItem.ToString)
        Icharge1.Card.ExpYear() = Integer.Parse(cbExpYear.SelectedItem.ToString)

        Try
            ' Only IBizPayException is caught. This error path sets no reason code, which the
            ' result file does not use.
            Icharge1.Credit(txtTrxID.Text, txtAmount.Text)
        Catch ex As IBizPayException
            IchargeLogWriter.WriteLine("AIM Credit error: " & ex.Message)
            MsgBox("ERROR: " & ex.Message, MsgBoxStyle.OkOnly, "Authorization Error")
            ResponseCode = "2"
            ResponseApproval = False
            ResponseReasonText = "AIM Credit Error"
            ProcResultFile()
            CloseMe()
            Exit Sub
        End Try

        Dim RawRequest As String = Icharge1.Config("RawRequest")
        Dim RawResponse As String = Icharge1.Response.Data

        AuthorizationCode = Icharge1.Response.ApprovalCode 'returned from the gateway.
        AVSResponse = Icharge1.Response.AVSResult         'AVS result from the gateway.
        ResponseCode = Icharge1.Response.Code             'Main response code from gateway.
        CVVResponse = Icharge1.Response.CVVResult         'CVV Result from the gateway.
        InvoiceNumber = Icharge1.Response.InvoiceNumber     'returned from the gateway.
        TransactionID = Icharge1.Response.TransactionId         'TrxString code from the gateway.
        ResponseReasonText = Icharge1.Response.Text                 'Response text code from gateway.

        If ResponseCode = "1" Then
            IchargeLogWriter.WriteLine("AIM Credit approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = True
        Else
            IchargeLogWriter.WriteLine("AIM Credit not approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = False
        End If

        ' Read back from the control after the call, so the result file's card number comes from
        ' the control rather than from the box.
        ExpMonth = Icharge1.Card.ExpMonth
        ExpYear = Icharge1.Card.ExpYear
        TransactionAmount = Icharge1.TransactionAmount
        TransactionDesc = Icharge1.TransactionDesc
        CardNo = Icharge1.Card.Number

        Dim Msg As String = "Approval Code: " & AuthorizationCode & vbCrLf & _
                            "Response AVS: " & AVSResponse & vbCrLf & _
                            "Response Code: " & ResponseCode & vbCrLf & _
                            "Response CVV2: " & CVVResponse & vbCrLf & _
                            "Invoice Number: " & InvoiceNumber & vbCrLf & _
                            "Transaction ID: " & TransactionID & vbCrLf & _
                            "Response Text: " & ResponseReasonText & vbCrLf & vbCrLf

        If ResponseApproval = True Then
            Msg = Msg & "Transaction Approved."
        Else
            Msg = Msg & "Transaction Declined."
        End If
        MessageBox.Show(Me, Msg)

        ProcResultFile()
        CloseMe()

    End Sub

    ''' <summary>
    ''' Validate button. It runs the same required-box checks as Auth, except that the CVV is always
    ''' required here, then hands off to ValidatePreAuth, which creates any missing profiles and
    ''' validates the payment profile.
    ''' </summary>
    Private Sub bValidate_Click(sender As Object, e As EventArgs) Handles bValidate.Click

        'make sure field is filled out
        'reset the error provider
        ErrorProvider1.SetError(txtCardNumber, "")
        ErrorProvider1.SetError(txtCVV2, "")
        ErrorProvider1.SetError(txtFirstName, "")
        ErrorProvider1.SetError(txtLastName, "")
        ErrorProvider1.SetError(txtAddress, "")
        ErrorProvider1.SetError(txtZip, "")

        'perform data validations before executing the transacation
        If txtCardNumber.Text = "" Then
            txtCardNumber.Focus()
            ErrorProvider1.SetError(txtCardNumber, "Required Field!")
            Exit Sub
        End If

        ' Status C does not waive the CVV here, unlike Auth.
        If txtCVV2.Text = "" Then
            txtCVV2.Focus()
            ErrorProvider1.SetError(txtCVV2, "Required Field!")
            Exit Sub
        End If

        If txtFirstName.Text = "" Then
            txtFirstName.Focus()
            ErrorProvider1.SetError(txtFirstName, "Required Field!")
            Exit Sub
        End If

        If txtLastName.Text = "" Then
            txtLastName.Focus()
            ErrorProvider1.SetError(txtLastName, "Required Field!")
            Exit Sub
        End If

        If INIAddressRequired = "Y" Then
            If txtAddress.Text = "" Then
                txtAddress.Focus()
                ErrorProvider1.SetError(txtAddress, "Required Field!")
                Exit Sub
            End If
        End If

        If INIZipRequired = "Y" Then
            If txtZip.Text = "" Then
                txtZip.Focus()
                ErrorProvider1.SetError(txtZip, "Required Field!")
                Exit Sub
            End If
        End If


        IchargeLogWriter.WriteLine("Validate button pressed")

        If txtFirstName.Text = "" Then
            MsgBox("ERROR: First and Last name must be entered", MsgBoxStyle.OkOnly, "Data Error")
            txtFirstName.ReadOnly = False
            txtFirstName.TabStop = True
            txtFirstName.Focus()
            Exit Sub
        End If

        If txtLastName.Text = "" Then
            MsgBox("ERROR: First and Last name must be entered", MsgBoxStyle.OkOnly, "Data Error")
            txtLastName.ReadOnly = False
            txtLastName.TabStop = True
            txtLastName.Focus()
            Exit Sub
        End If

        If PassCustomerProfileID = 0 Then

            'check values before creating new customer profile
            If txtCVV2.Text = "" Then
                IchargeLogWriter.WriteLine("Validation error: CVV data not entered")
                MsgBox("ERROR: CVV data not entered", MsgBoxStyle.OkOnly, "Authorization Error")
                txtCVV2.Focus()
                Exit Sub
            End If

            If txtCardNumber.Text = "" Then
                IchargeLogWriter.WriteLine("Validation error: Credit card not entered")
                MsgBox("ERROR: Credit card not entered", MsgBoxStyle.OkOnly, "Authorization Error")
                txtCardNumber.Focus()
                Exit Sub
            End If


        End If

        ValidatePreAuth()
        Exit Sub

    End Sub

    ''' <summary>
    ''' Creates missing customer and payment profiles, catching errors from both calls, then asks
    ''' the profile API to validate the payment profile with the CVV. On approval Validate is
    ''' disabled and Auth or Pre-Auth is enabled by transaction type; on a decline it is the
    ''' reverse. With processpreauth N the validation is the final answer: the result is written,
    ''' and the form closes if approved. With any other setting nothing is written yet, and the user
    ''' goes on with the enabled button.
    ''' </summary>
    Private Sub ValidatePreAuth()
        Dim NewParam As String()
        Dim PassStringBack As String
        Dim Msg As String

        If PassCustomerProfileID = 0 Then
            Try
                ' Unlike ProcessPreAuth and bAuth_Click, exceptions from profile creation are
                ' caught here and reported with a message box only, without a result file.
                PassCustomerProfileID = CustomerProfileAPIXML.Program.CreateCustomerProfile(DateTime.Now.Ticks.ToString, txtEmail.Text, txtFirstName.Text + txtLastName.Text)
                IchargeLogWriter.WriteLine("Validation: " & PassCustomerProfileID)
            Catch ex As Exception
                IchargeLogWriter.WriteLine("Validation error: Creating customer profile")

                MsgBox("Error creating customer profile", MsgBoxStyle.OkOnly, "Customer Profile Error")

                Exit Sub
            End Try
        End If
        '
        If PassCustomerProfileID = 0 Then
            ' A zero ID from a call that did not throw is also treated as failure.
            IchargeLogWriter.WriteLine("Validation error: Creating customer profile")
            MsgBox("Error creating customer profile", MsgBoxStyle.OkOnly, "Customer Profile Error")
            Exit Sub
        End If

        PassCCNo = txtCardNumber.Text
        PassCCExpMM = Integer.Parse(cbExpMonth.SelectedItem.ToString)
        PassCCExpYR = Integer.Parse(cbExpYear.SelectedItem.ToString)

        ' Skipped when a payment profile ID was passed in or was created by an earlier attempt on
        ' this form.
        If PassPaymentProfileID = 0 Then
            IchargeLogWriter.WriteLine("Validation: Creating payment profile")
            Try

                PassPaymentProfileID = CustomerProfileAPIXML.Program.CreateCustomerPaymentProfile(PassCustomerProfileID, False, PassCCNo, PassCCExpYR.ToString + "-" + PassCCExpMM.ToString("00"), txtCVV2.Text)

                IchargeLogWriter.WriteLine(PassPaymentProfileID)
            Catch ex As Exception
                IchargeLogWriter.WriteLine("Error creating Payment Profile")
                MsgBox("Error creating payment profile", MsgBoxStyle.OkOnly, "Payment Profile Error")
                Exit Sub
            End Try
            If PassPaymentProfileID = 0 Then
                IchargeLogWriter.WriteLine("Error creating Payment Profile")
                MsgBox("Error creating payment profile", MsgBoxStyle.OkOnly, "Payment Profile Error")
                Exit Sub
            End If
            'update the Customer Profile
            Dim customerProfile As customerProfileMaskedType = CustomerProfileAPIXML.Program.GetCustomerProfile(PassCustomerProfileID)
            Dim resultupdate As Boolean = False
            If customerProfile IsNot Nothing Then
                IchargeLogWriter.WriteLine("Validation: Updating customer profile")

                resultupdate = CustomerProfileAPIXML.Program.UpdateCustomerProfile(customerProfile)

                If customerProfile.paymentProfiles.Length > 0 Then
                    CustomerProfileAPIXML.Program.UpdateCustomerPaymentProfile(PassCustomerProfileID, PassPaymentProfileID, txtCardNumber.Text, PassCCExpYR.ToString + "-" + PassCCExpMM.ToString("00"))
                Else
                    IchargeLogWriter.WriteLine("Validation: Error updating customer profile")
                    MsgBox("Error updating Customer Profile", MsgBoxStyle.OkOnly, "Update Profile Error")
                    Exit Sub
                End If
            Else
                IchargeLogWriter.WriteLine("Validation: Error updating customer profile")
                MsgBox("Error updating Customer Profile", MsgBoxStyle.OkOnly, "Update Profile Error")
                Exit Sub
            End If

        End If

        lblPromptMsg.Text = "Processing validations"
        lblPromptMsg.Refresh()

        Dim Valcode As Boolean = True

        ReDim NewParam(68)

        ' On an exception the error is logged, shown and written to the result file, and the form
        ' stays open with Validate enabled.
        Try
            ' The CVV is sent with the profile IDs, and the reply uses the same array layout as
            ' the transaction calls, so the indices below match theirs.
            NewParam = CustomerProfileAPIXML.Program.ValidateCustomerPaymentProfile(PassCustomerProfileID, PassPaymentProfileID, txtCVV2.Text, Valcode)
        Catch ex As Exception
            IchargeLogWriter.WriteLine("Validation error: " & ex.GetType().ToString() & ": " & ex.Message)
            lblPromptMsg.Text = ""
            lblPromptMsg.Refresh()
            MsgBox(ex.GetType().ToString() & ": " & ex.Message, MsgBoxStyle.OkOnly, "Validation Error")
            ResponseCode = "2"
            ResponseReasonCode = "2"
            ResponseApproval = False
            ResponseReasonText = "Validation Error"
            ProcResultFile()
            Exit Sub
        End Try

        PassStringBack = Nothing
        PassStringBack = String.Join(",", NewParam, 0, 68)

        IchargeLogWriter.WriteLine(PassStringBack)

        AuthorizationCode = NewParam(4)
        AVSResponse = NewParam(5)

        ResponseCode = NewParam(0)
        ResponseReasonCode = NewParam(2)

        CVVResponse = NewParam(38)
        InvoiceNumber = NewParam(7)
        TransactionID = NewParam(6)
        ResponseReasonText = NewParam(3)

        If ResponseCode = "1" And ResponseReasonCode = "1" Then
            IchargeLogWriter.WriteLine("Validation approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = True
        Else
            IchargeLogWriter.WriteLine("Validation not approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = False
        End If

        ExpMonth = 0
        ExpYear = 0

        TransactionAmount = NewParam(9)
        TransactionDesc = NewParam(8)
        PassCreditCardType = NewParam(51)

        CardNo = txtCardNumber.Text

        Dim Msgtemp2 As String = "Approval Code: " & AuthorizationCode & vbCrLf & _
                                 "Response AVS: " & AVSResponse & vbCrLf & _
                                 "Response Code: " & ResponseCode & vbCrLf & _
                                 "Response CVV2: " & CVVResponse & vbCrLf & _
                                 "Invoice Number: " & InvoiceNumber & vbCrLf & _
                                 "Transaction ID: " & TransactionID & vbCrLf & _
                                 "Response Text: " & ResponseReasonText & vbCrLf & vbCrLf

        Msg = Msgtemp2

        ' After a decline the transaction button is turned off and Validate stays on, so the only
        ' next steps are another validation or Exit. Type A switches the Auth button; every other
        ' type switches Pre-Auth.
        If ResponseApproval = False Then
            Msg = Msg & "Validation declined."
            If PassTrxTyp = "A" Then
                bAuth.Enabled = False
            Else
                bPreAuth.Enabled = False
            End If

            bValidate.Enabled = True
        Else
            Msg = Msg & "Validation approved."
            bValidate.Enabled = False
            If PassTrxTyp = "A" Then
                bAuth.Enabled = True
            Else
                bPreAuth.Enabled = True
            End If

        End If

        MessageBox.Show(Me, Msg)

        ' Only N ends the flow here. With any other setting the result file stays unwritten until
        ' the user presses the Pre-Auth or Auth button, which then reuses the profile IDs set
        ' above. Pre-Auth records ResultValidateFlag as N or Y by processpreauth, and Auth leaves
        ' it unset.
        If INIProcessPreAuth = "N" Then

            ProcResultFile()

            If ResponseApproval = True Then
                CloseMe()
            End If
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Exit writes a not-approved result with response code 2, so the calling program finds a
    ''' result file even when nothing was processed, then closes the log and the form. Because
    ''' CloseMe clears the log writer first, the FormClosing handler does not write this result a
    ''' second time.
    ''' </summary>
    Private Sub bExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bExit.Click

        ResponseCode = "2"
        ResponseApproval = False

        ResponseReasonText = "Exit button pushed"

        ProcResultFile()

        CloseMe()


    End Sub
    ''' <summary>
    ''' Reads the parameter file named by the first command-line argument, opens the log, and reads
    ''' the gateway config. It then either finishes at once, with status D deleting the profile and
    ''' type T capturing, or fills the boxes and enables the one button that fits the transaction
    ''' type. A failure while reading either file shows a message and closes the form without
    ''' writing a result file.
    ''' </summary>
    Private Sub frmAuthorize_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'pass the runtime license to the payment control
        Icharge1.RuntimeLicense = "<RUNTIME_LICENSE>"

        PassValidateFlag = " "

        Dim passparamFilNam As String


        Try
            ' Element 0 of GetCommandLineArgs is the program itself, so index 1 is the first real
            ' argument. With no argument the index is out of range, and the catch leaves the name
            ' empty.
            passparamFilNam = Environment.GetCommandLineArgs(1).ToString()
        Catch ex2 As Exception
            passparamFilNam = ""
        End Try

        If Not passparamFilNam = "" Then
            Try

                'Reload original file
                Dim Model2Reader As XmlDocument

                Model2Reader = New XmlDocument()
                ' Setting XmlResolver to Nothing stops the document from loading external DTDs or
                ' entities while it is parsed.
                Model2Reader.XmlResolver = Nothing
                Model2Reader.Load(passparamFilNam)

                ' GetElementsByTagName searches the whole document, so these tags may sit at any
                ' depth and only the first match of each is used.
                Dim TrxTyp As XmlNodeList = Model2Reader.GetElementsByTagName("TrxTyp")
                Dim TrxAmt As XmlNodeList = Model2Reader.GetElementsByTagName("TrxAmt")
                Dim TrxDesc As XmlNodeList = Model2Reader.GetElementsByTagName("TrxDesc")
                Dim TrxDocNo As XmlNodeList = Model2Reader.GetElementsByTagName("TrxDocNo")
                Dim CCNo As XmlNodeList = Model2Reader.GetElementsByTagName("CCNo")
                Dim CCExpMM As XmlNodeList = Model2Reader.GetElementsByTagName("CCExpMM")
                Dim CCExpYR As XmlNodeList = Model2Reader.GetElementsByTagName("CCExpYR")
                Dim TrxID As XmlNodeList = Model2Reader.GetElementsByTagName("TrxID")
                Dim ApprvCod As XmlNodeList = Model2Reader.GetElementsByTagName("ApprvCod")
                Dim ResponseCod As XmlNodeList = Model2Reader.GetElementsByTagName("ResponseCod")
                Dim ResponseTxt As XmlNodeList = Model2Reader.GetElementsByTagName("ResponseTxt")
                ' Several tag names differ from the field names, such as AvsResult, CCPmtLog and
                ' ResultFilName. XML names are case-sensitive, so the file must use exactly these
                ' spellings.
                Dim AVSResult As XmlNodeList = Model2Reader.GetElementsByTagName("AvsResult")
                Dim CVVResult As XmlNodeList = Model2Reader.GetElementsByTagName("CvvResult")
                Dim ApprvStat As XmlNodeList = Model2Reader.GetElementsByTagName("ApprvStat")
                Dim CustFirstName As XmlNodeList = Model2Reader.GetElementsByTagName("CustFirstName")
                Dim CustLastName As XmlNodeList = Model2Reader.GetElementsByTagName("CustLastName")
                Dim CustAdrs As XmlNodeList = Model2Reader.GetElementsByTagName("CustAdrs")
                Dim CustCity As XmlNodeList = Model2Reader.GetElementsByTagName("CustCity")
                Dim CustState As XmlNodeList = Model2Reader.GetElementsByTagName("CustState")
                Dim CustZip As XmlNodeList = Model2Reader.GetElementsByTagName("CustZip")
                Dim CustPhone As XmlNodeList = Model2Reader.GetElementsByTagName("CustPhone")
                Dim CustEmail As XmlNodeList = Model2Reader.GetElementsByTagName("CustEmail")
                Dim CustNo As XmlNodeList = Model2Reader.GetElementsByTagName("CustNo")
                Dim UsePmtLog As XmlNodeList = Model2Reader.GetElementsByTagName("CCPmtLog")
                Dim RsltFilNam As XmlNodeList = Model2Reader.GetElementsByTagName("ResultFilName")

                Dim Custprofileno As XmlNodeList = Model2Reader.GetElementsByTagName("CustProfileNo")
                Dim Pmtprofileno As XmlNodeList = Model2Reader.GetElementsByTagName("PmtProfileNo")
                Dim Profilestatus As XmlNodeList = Model2Reader.GetElementsByTagName("ProfileStatus")
                Dim ValidateFlag As XmlNodeList = Model2Reader.GetElementsByTagName("ValidateFlag")

                ' A missing element makes (0) return Nothing, and .InnerXml then throws. The catch
                ' below closes the form, so every tag read here must be present even when empty.
                ' InnerXml keeps entity escapes, so a value containing & arrives as &amp;.
                PassTrxTyp = TrxTyp(0).InnerXml
                PassTrxAmt = TrxAmt(0).InnerXml
                PassTrxDesc = TrxDesc(0).InnerXml
                PassDocNo = TrxDocNo(0).InnerXml
                PassCCNo = CCNo(0).InnerXml
                ' The month and year must be whole numbers. The year arrives as two digits and
                ' gets 2000 added further down.
                PassCCExpMM = Integer.Parse(CCExpMM(0).InnerXml)
                PassCCExpYR = Integer.Parse(CCExpYR(0).InnerXml)
                PassTrxID = TrxID(0).InnerXml
                PassApprvCod = ApprvCod(0).InnerXml
                PassResponseCod = ResponseCod(0).InnerXml
                PassResponseTxt = ResponseTxt(0).InnerXml
                PassAVSResult = AVSResult(0).InnerXml
                PassCVVResult = CVVResult(0).InnerXml
                PassApprvStat = Integer.Parse(ApprvStat(0).InnerXml)
                PassCustFirstName = CustFirstName(0).InnerXml
                PassCustLastName = CustLastName(0).InnerXml
                PassCustAdrs = CustAdrs(0).InnerXml
                PassCustCity = CustCity(0).InnerXml
                PassCustSt = CustState(0).InnerXml
                PassCustZip = CustZip(0).InnerXml
                PassCustPhone = CustPhone(0).InnerXml
                PassCustEmail = CustEmail(0).InnerXml
                PassCustNo = CustNo(0).InnerXml
                PassUsePmtLog = UsePmtLog(0).InnerXml
                PassRsltFilNam = RsltFilNam(0).InnerXml

                ' An empty result path leaves nowhere to report the outcome, so Load stops here
                ' before any log is opened.
                If PassRsltFilNam = "" Then
                    MsgBox("Error: ", MsgBoxStyle.OkOnly, "Result File error")
                    CloseMe()

                    Exit Sub
                End If

                ' These assign text to Long fields, so the implicit conversion needs numeric text.
                ' An empty CustProfileNo or PmtProfileNo throws, and the catch closes the form, so
                ' the calling program must send 0 for no profile.
                PassCustomerProfileID = Custprofileno(0).InnerXml
                PassPaymentProfileID = Pmtprofileno(0).InnerXml
                PassProfileStatus = Profilestatus(0).InnerXml
                PassValidateFlag = ValidateFlag(0).InnerXml

            Catch ex As Exception
                ' Any read or conversion error in the parameter file lands here, before the log
                ' exists, so only a message box reports it.
                MsgBox("ERROR: " & ex.Message, MsgBoxStyle.OkOnly, "Parameter file error")
                CloseMe()

                Exit Sub
            End Try
        Else
            ' With no argument there is no parameter file and no result path, so the form closes
            ' without writing anything.
            MsgBox("ERROR: ", MsgBoxStyle.OkOnly, "Parameter file error")
            CloseMe()
            Exit Sub
        End If

        Dim response2 As DialogResult

        Try
            ' The log sits beside the result file, so R1.TXT logs to R1.TXT.LOG. This StreamWriter
            ' constructor replaces an existing log rather than appending to it.
            IchargeLogWriter = New StreamWriter(PassRsltFilNam & ".LOG")

        Catch ex As Exception
            ' If the log cannot be opened the form closes, and no result file is written either.
            response2 = MessageBox.Show("Can not open file " & PassRsltFilNam & ".LOG")
            CloseMe()
            Exit Sub
        End Try

        'only the last four digits of the card number go to the log
        Dim LogCCNo As String = PassCCNo
        ' A 16-digit number logs as twelve asterisks followed by the last four digits. A number of
        ' four digits or fewer, or Nothing, is logged as it is.
        If LogCCNo IsNot Nothing AndAlso LogCCNo.Length > 4 Then
            LogCCNo = New String("*"c, LogCCNo.Length - 4) & LogCCNo.Substring(LogCCNo.Length - 4)
        End If

        IchargeLogWriter.WriteLine("VB Icharge loding")
        IchargeLogWriter.WriteLine("XML Parameter Values: " & PassTrxTyp & ", " & PassTrxAmt & ", " & PassTrxDesc & ", " & PassDocNo & ", " & LogCCNo & ", " & PassCCExpMM & ", " & PassCCExpYR & ", " & PassTrxID & ", " & PassApprvCod & ", " & PassResponseCod & ", " & PassResponseTxt & ", " & PassAVSResult & ", " & PassCVVResult & ", " & PassApprvStat & ", " & PassCustFirstName & ", " & PassCustLastName & ", " & PassCustAdrs & ", " & PassCustCity & ", " & PassCustSt & ", " & PassCustZip & ", " & PassCustPhone & ", " & PassCustEmail & ", " & PassCustNo & ", " & PassUsePmtLog & ", " & PassRsltFilNam & ", " & PassCustomerProfileID & ", " & PassPaymentProfileID & ", " & PassProfileStatus)

        Try
            'Load config file
            Dim IChargeConfigReader As XmlDocument

            IChargeConfigReader = New XmlDocument()
            IChargeConfigReader.XmlResolver = Nothing
            ' The path is relative, so it resolves against the current working directory, which
            ' the calling program sets, not necessarily the program's own folder.
            IChargeConfigReader.Load("ICHARGE\IchargeConfig.xml")

            Dim igate As XmlNodeList = IChargeConfigReader.GetElementsByTagName("gateway")
            Dim igateurl As XmlNodeList = IChargeConfigReader.GetElementsByTagName("gatewayurl")
            Dim izparam As XmlNodeList = IChargeConfigReader.GetElementsByTagName("validateparam")
            Dim iAddressRequired As XmlNodeList = IChargeConfigReader.GetElementsByTagName("addressrequired")
            Dim iZipRequired As XmlNodeList = IChargeConfigReader.GetElementsByTagName("ziprequired")
            Dim iProcessPreAuth As XmlNodeList = IChargeConfigReader.GetElementsByTagName("processpreauth")


            ' A missing element makes the indexing throw, and the form closes, so all six tags
            ' must be present in the config file.
            INIGatewayNo = igate(0).InnerXml
            INIGatewayURL = igateurl(0).InnerXml
            INIValidateParam = izparam(0).InnerXml
            INIAddressRequired = iAddressRequired(0).InnerXml
            INIZipRequired = iZipRequired(0).InnerXml
            INIProcessPreAuth = iProcessPreAuth(0).InnerXml

        Catch ex As Exception
            MsgBox("ERROR: " & ex.Message, MsgBoxStyle.OkOnly, "IChargeConfig file error")
            CloseMe()
            Exit Sub
        End Try

        Me.Text = "Belnorex's Credit Card Proccessing"
        ' The key and login come from the application configuration, not from IchargeConfig.xml; a
        ' missing setting leaves Nothing.
        INITransKey = System.Configuration.ConfigurationManager.AppSettings("TransactionKey")
        INIMerchLogin = System.Configuration.ConfigurationManager.AppSettings("ApiLoginId")
        INIMerchPasswd = Nothing


        ' Status D only deletes, whatever the transaction type. The result file is written only if
        ' the delete fails, and the form closes either way before any box is filled.
        If PassProfileStatus = "D" Then
            IchargeLogWriter.WriteLine("Load - Deleteing Customer profile")
            ' Deletion uses the customer profile ID that was passed in, and only a False return is
            ' treated as failure here.
            Dim CustomerDelete As Boolean = CustomerProfileAPIXML.Program.DeleteCustomerProfile(PassCustomerProfileID)

            If CustomerDelete = False Then
                IchargeLogWriter.WriteLine("Load - Error deleteing Customer profile" & PassCustomerProfileID)
                MsgBox("There was an error deleting Customer Profile ID: " & PassCustomerProfileID & vbLf _
                & "Contact CIM administrator before continuing!", MsgBoxStyle.OkOnly, "Delete Profile Error")
                ResponseCode = "2"
                ResponseApproval = False
                ResponseReasonText = "CIM Delete Error"
                ProcResultFile()
            End If
            CloseMe()
            Exit Sub
        End If

        Dim xcExpMonthVal As Integer = 0
        Dim xcExpYearVal As Integer = 0
        Dim Todays As Date = Date.Now
        Dim ExpearYear As Integer = 0
        Dim ExpearMonth As Integer = 0
        Dim iloop As Integer
        ExpearYear = Todays.Year
        ExpearMonth = Todays.Month

        ' The year list holds twelve years starting with the current one, so a run in year Y lists
        ' Y to Y+11. The month defaults to the current month.
        For iloop = 0 To 11
            cbExpYear.Items.Add(ExpearYear)
            ExpearYear = ExpearYear + 1
        Next iloop
        cbExpMonth.SelectedIndex = ExpearMonth - 1
        cbExpYear.SelectedIndex = 0

        'check calling program for MM and YY values
        If PassCCExpMM > 0 Then
            ' FindString matches the start of an item's text, so the month is searched for as two
            ' digits, with 5 becoming 05.
            xcExpMonthVal = cbExpMonth.FindString(PassCCExpMM.ToString("00"))
            cbExpMonth.SelectedIndex = xcExpMonthVal ' to select a combo box item
        End If
        If PassCCExpYR > 0 Then
            'make the year a 4 digit number
            PassCCExpYR = PassCCExpYR + 2000
            ' The parameter file gives two digits, so 27 becomes 2027. A year outside the 12
            ' listed above is added to the list so that it can be selected.
            xcExpYearVal = cbExpYear.FindString(PassCCExpYR.ToString)
            If xcExpYearVal < 0 Then xcExpYearVal = cbExpYear.Items.Add(PassCCExpYR)
            cbExpYear.SelectedIndex = xcExpYearVal ' to select a combo box item

        End If
        txtCardNumber.Text = PassCCNo
        ' Type T and status C take the card from the parameter file or the stored profile, so the
        ' card number, expiry, CVV and transaction ID controls are locked.
        If PassTrxTyp = "T" Or PassProfileStatus = "C" Then
            txtCardNumber.ReadOnly = True
            txtCardNumber.TabStop = False
            cbExpMonth.Enabled = False
            cbExpMonth.TabStop = False
            cbExpYear.Enabled = False
            cbExpYear.TabStop = False
            txtCVV2.ReadOnly = True
            txtCVV2.TabStop = False
            txtTrxID.ReadOnly = True
            txtTrxID.TabStop = False

        End If
        txtAmount.Text = PassTrxAmt
        txtDescription.Text = PassTrxDesc
        txtInvoice.Text = PassDocNo

        ' If either name is missing both boxes are cleared, so the user must enter the full name
        ' before the button checks pass.
        If PassCustFirstName = "" Or PassCustLastName = "" Then
            txtFirstName.Text = ""
            txtLastName.Text = ""
        Else
            txtFirstName.Text = PassCustFirstName
            txtLastName.Text = PassCustLastName
        End If
        txtAddress.Text = PassCustAdrs
        txtCity.Text = PassCustCity
        txtState.Text = PassCustSt
        txtZip.Text = PassCustZip
        txtPhone.Text = PassCustPhone
        txtEmail.Text = PassCustEmail
        txtCustID.Text = PassCustNo

        ' A passed transaction ID is shown and locked, and the card number, CVV and expiry are
        ' locked with it.
        If PassTrxID <> "" Then
            txtTrxID.Text = PassTrxID
            txtTrxID.ReadOnly = True
            txtTrxID.TabStop = False

            txtCardNumber.ReadOnly = True
            txtCardNumber.TabStop = False
            txtCVV2.ReadOnly = True
            txtCVV2.TabStop = False

            cbExpMonth.Enabled = False
            cbExpYear.Enabled = False


        End If

        ' Every action button starts disabled and the type letter below turns one back on. A type
        ' other than P, A, T, C or V leaves only Exit usable.
        bPreAuth.Enabled = False
        bAuth.Enabled = False

        bCapture.Enabled = False
        bCredit.Enabled = False
        bVoid.Enabled = False
        bValidate.Enabled = False

        IchargeLogWriter.WriteLine("Load - Transaction type: " & PassTrxTyp)

        Dim rstr2 As customerPaymentProfileMaskedType = Nothing

        If PassTrxTyp = "P" Then
            'create the Customer Profile
            If PassCustomerProfileID <> 0 And PassPaymentProfileID <> 0 And PassProfileStatus = "C" Then
                ' With both profile IDs known and status C, the card number box is filled from the
                ' stored payment profile, replacing the parameter value.
                rstr2 = CustomerProfileAPIXML.Program.GetCustomerPaymentProfile(PassCustomerProfileID, PassPaymentProfileID)
                txtCardNumber.Text = rstr2.payment.Item.cardnumber
            End If
            ' validateparam Y makes Validate the first step, and ValidatePreAuth enables Pre-Auth
            ' after an approval. AcceptButton makes the Enter key press the chosen button.
            If INIValidateParam = "Y" Then
                bValidate.Enabled = True
                Me.AcceptButton = bValidate
            Else
                bPreAuth.Enabled = True
                Me.AcceptButton = bPreAuth

            End If
            ' Focus goes to the card box, which is read-only for status C or when a transaction ID
            ' was passed.
            txtCardNumber.Focus()
        End If

        If PassTrxTyp = "A" Then
            'create the Customer Profile
            If PassCustomerProfileID <> 0 And PassPaymentProfileID <> 0 And PassProfileStatus = "C" Then
                rstr2 = CustomerProfileAPIXML.Program.GetCustomerPaymentProfile(PassCustomerProfileID, PassPaymentProfileID)
                txtCardNumber.Text = rstr2.payment.Item.cardnumber
            End If
            ' Same choice for type A, with Auth as the step that follows an approved validation.
            If INIValidateParam = "Y" Then
                bValidate.Enabled = True
                Me.AcceptButton = bValidate
            Else
                bAuth.Enabled = True
                Me.AcceptButton = bAuth
            End If
            txtCardNumber.Focus()

        End If
        ' Type T needs no input. With processpreauth N and ValidateFlag Y an auth-capture is
        ' charged to the profiles; otherwise the earlier transaction is captured. The form closes
        ' afterwards whatever the outcome.
        If PassTrxTyp = "T" Then
            If INIProcessPreAuth = "N" And PassValidateFlag = "Y" Then
                ProcAuthCapture()
            Else
                ProcCapture()
            End If
            ' When ProcAuthCapture has already closed on approval, this second call finds the log
            ' cleared and only closes the form again.
            CloseMe()
            Exit Sub
        End If
        ' Type C enables Credit, and bCredit_Click picks the profile refund or the IBizPay credit
        ' by whether a customer profile ID exists.
        If PassTrxTyp = "C" Then
            'create the Customer Profile
            If PassCustomerProfileID <> 0 And PassPaymentProfileID <> 0 And PassProfileStatus = "C" Then
                rstr2 = CustomerProfileAPIXML.Program.GetCustomerPaymentProfile(PassCustomerProfileID, PassPaymentProfileID)
                txtCardNumber.Text = rstr2.payment.Item.cardnumber
            End If
            bCredit.Enabled = True
            Me.AcceptButton = bCredit
        End If
        ' Type V enables Void, which acts on the transaction ID from the parameter file.
        If PassTrxTyp = "V" Then
            bVoid.Enabled = True
            Me.AcceptButton = bVoid
        End If
    End Sub



    ''' <summary>
    ''' Status C charges the stored profiles with a new auth-capture; any other status captures the
    ''' earlier transaction PassTrxID for the form's amount. The reply is mapped as in the other
    ''' profile calls, a message appears only on a decline, and the result is written. Closing is
    ''' left to the caller.
    ''' </summary>
    Private Sub ProcessCIMCapture()

        Dim NewParam As String()
        Dim PassStringBack As String
        Dim Msg As String = Nothing

        ReDim NewParam(68)
        If PassProfileStatus = "C" Then
            IchargeLogWriter.WriteLine("Processing CIM Auth-Capture")

            'process the capture transaction
            Try
                NewParam = CustomerProfileAPIXML.Program.AuthCaptureTransaction(PassCustomerProfileID, PassPaymentProfileID, txtAmount.Text, txtInvoice.Text + "-" + DateTime.Now.Second.ToString, txtDescription.Text)
            Catch ex As Exception
                IchargeLogWriter.WriteLine("CIM Auth-Capture Error: " & ex.Message)
                MsgBox("ERROR: " & ex.Message, MsgBoxStyle.OkOnly, "Capture Error")
                ResponseCode = "2"
                ResponseReasonCode = "2"
                ResponseApproval = False
                ResponseReasonText = "Capture Error - 1"
                ProcResultFile()

                Exit Sub
            End Try
        Else

            IchargeLogWriter.WriteLine("Processing CIM Capture")

            'process the capture transaction
            Try
                ' Long.Parse of the transaction ID runs inside the Try, so an empty or non-numeric
                ' ID ends as a Capture Error - 2 result.
                NewParam = CustomerProfileAPIXML.Program.CaptureTransaction(PassCustomerProfileID, PassPaymentProfileID, txtAmount.Text, txtInvoice.Text + "-" + DateTime.Now.Second.ToString, txtDescription.Text, Long.Parse(PassTrxID))

            Catch ex As Exception
                IchargeLogWriter.WriteLine("CIM Capture Error: " & ex.Message)
                MsgBox("ERROR: " & ex.Message, MsgBoxStyle.OkOnly, "Capture Error")
                ResponseCode = "2"
                ResponseApproval = False
                ResponseReasonText = "Capture Error - 2"
                ProcResultFile()

                Exit Sub
            End Try
        End If
        PassStringBack = Nothing
        PassStringBack = String.Join(",", NewParam, 0, 68)

        IchargeLogWriter.WriteLine(PassStringBack)

        If NewParam(0) = "E00051" Then
            ResponseCode = "2"
            ResponseReasonCode = "2"
            ResponseApproval = False
        End If
        AuthorizationCode = NewParam(4)
        AVSResponse = NewParam(5)

        ResponseCode = NewParam(0)
        ResponseReasonCode = NewParam(2)

        CVVResponse = NewParam(38)
        InvoiceNumber = NewParam(7)
        TransactionID = NewParam(6)
        ResponseReasonText = NewParam(3)

        If ResponseCode = "1" And ResponseReasonCode = "1" Then
            IchargeLogWriter.WriteLine("CIM Capture approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = True
        Else
            IchargeLogWriter.WriteLine("CIM Capture not approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = False
        End If

        ExpMonth = 0
        ExpYear = 0

        TransactionAmount = NewParam(9)
        TransactionDesc = NewParam(8)
        PassCreditCardType = NewParam(51)
        ' A capture has no card number here. The empty CardNo has length zero, so ProcResultFile
        ' writes it as empty without masking.
        CardNo = ""

        Dim Msgtemp As String = "Approval Code: " & AuthorizationCode & vbCrLf & _
                                "Response AVS: " & AVSResponse & vbCrLf & _
                                "Response Code: " & ResponseCode & vbCrLf & _
                                "Response CVV2: " & CVVResponse & vbCrLf & _
                                "Invoice Number: " & InvoiceNumber & vbCrLf & _
                                "Transaction ID: " & TransactionID & vbCrLf & _
                                "Response Text: " & ResponseReasonText & vbCrLf & vbCrLf

        Msg = Msgtemp
        If ResponseApproval = True Then
            Msg = Msg & "Transaction Approved."
        Else
            Msg = Msg & "Transaction Declined."
            ' Only a decline is shown, so an approved type T run finishes without any dialog.
            MessageBox.Show(Me, Msg)
        End If
        ProcResultFile()

    End Sub
    ''' <summary>
    ''' Used by type T when the earlier step was only a validation. It creates profiles if needed
    ''' and charges them with an auth-capture. Unlike bAuth_Click it runs no box checks, and only a
    ''' decline is shown. The result is written and the form closes on approval, and Load closes it
    ''' afterwards in any case.
    ''' </summary>
    Private Sub ProcAuthCapture()
        IchargeLogWriter.WriteLine("Processing ProcAuthCapture")
        Dim NewParam As String()
        Dim PassStringBack As String

        'create the Customer Profile
        If PassCustomerProfileID = 0 Then
            PassCustomerProfileID = CustomerProfileAPIXML.Program.CreateCustomerProfile(DateTime.Now.Ticks.ToString, txtEmail.Text, txtFirstName.Text + txtLastName.Text)
            IchargeLogWriter.WriteLine("ProcAuthCapture: create customer profile: " & PassCustomerProfileID)
        End If
        '
        If PassCustomerProfileID = 0 Then
            IchargeLogWriter.WriteLine("ProcAuthCapture Error: Creating customer profile")
            MsgBox("Error creating customer profile", MsgBoxStyle.OkOnly, "Customer Profile Error")
            Exit Sub
        End If

        ' The card and expiry come from the controls Load filled from the parameter file; the year
        ' combo holds the parameter year plus 2000.
        PassCCNo = txtCardNumber.Text
        PassCCExpMM = Integer.Parse(cbExpMonth.SelectedItem.ToString)
        PassCCExpYR = Integer.Parse(cbExpYear.SelectedItem.ToString)

        If PassPaymentProfileID = 0 Then
            IchargeLogWriter.WriteLine("ProcAuthCapture: Creating payment profile")
            PassPaymentProfileID = CustomerProfileAPIXML.Program.CreateCustomerPaymentProfile(PassCustomerProfileID, False, PassCCNo, PassCCExpYR.ToString + "-" + PassCCExpMM.ToString("00"), txtCVV2.Text)
            IchargeLogWriter.WriteLine(PassPaymentProfileID)

            If PassPaymentProfileID = 0 Then
                IchargeLogWriter.WriteLine("Error creating Payment Profile")
                MsgBox("Error creating payment profile", MsgBoxStyle.OkOnly, "Payment Profile Error")
                Exit Sub
            End If
            'update the Customer Profile
            Dim customerProfile As customerProfileMaskedType = CustomerProfileAPIXML.Program.GetCustomerProfile(PassCustomerProfileID)
            Dim resultupdate As Boolean = False
            If customerProfile IsNot Nothing Then
                IchargeLogWriter.WriteLine("ProcAuthCapture: Updating customer profile")

                resultupdate = CustomerProfileAPIXML.Program.UpdateCustomerProfile(customerProfile)

                If customerProfile.paymentProfiles.Length > 0 Then
                    CustomerProfileAPIXML.Program.UpdateCustomerPaymentProfile(PassCustomerProfileID, PassPaymentProfileID, txtCardNumber.Text, PassCCExpYR.ToString + "-" + PassCCExpMM.ToString("00"))
                Else
                    IchargeLogWriter.WriteLine("ProcAuthCapture: Error updating customer profile")
                    MsgBox("Error updating Customer Profile", MsgBoxStyle.OkOnly, "Update Profile Error")
                    Exit Sub
                End If
            Else
                IchargeLogWriter.WriteLine("ProcAuthCapture: Error updating customer profile")
                MsgBox("Error updating Customer Profile", MsgBoxStyle.OkOnly, "Update Profile Error")
                Exit Sub
            End If

        End If

        ReDim NewParam(68)
        IchargeLogWriter.WriteLine("Authorization ProcAuthCapture")
        'Process the transaction
        Try
            ' Same call and invoice suffix as bAuth_Click; the current second is appended to the
            ' invoice box text.
            NewParam = CustomerProfileAPIXML.Program.AuthCaptureTransaction(PassCustomerProfileID, PassPaymentProfileID, txtAmount.Text, txtInvoice.Text + "-" + DateTime.Now.Second.ToString, txtDescription.Text)
        Catch ex As Exception
            IchargeLogWriter.WriteLine("ProcAuthCapture error: " & ex.GetType().ToString() & ": " & ex.Message)
            MsgBox(ex.GetType().ToString() & ": " & ex.Message, MsgBoxStyle.OkOnly, "Authorization Error")
            ResponseCode = "2"
            ResponseReasonCode = "2"
            ResponseApproval = False
            ResponseReasonText = "Authorization Error"
            ProcResultFile()
            Exit Sub
        End Try

        PassStringBack = Nothing
        PassStringBack = String.Join(",", NewParam, 0, 68)

        IchargeLogWriter.WriteLine(PassStringBack)

        AuthorizationCode = NewParam(4)
        AVSResponse = NewParam(5)

        ResponseCode = NewParam(0)
        ResponseReasonCode = NewParam(2)

        CVVResponse = NewParam(38)
        InvoiceNumber = NewParam(7)
        TransactionID = NewParam(6)
        ResponseReasonText = NewParam(3)

        If ResponseCode = "1" And ResponseReasonCode = "1" Then
            IchargeLogWriter.WriteLine("ProcAuthCapture approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = True
        Else
            IchargeLogWriter.WriteLine("ProcAuthCapture not approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = False
        End If

        ExpMonth = 0
        ExpYear = 0

        TransactionAmount = NewParam(9)
        TransactionDesc = NewParam(8)
        PassCreditCardType = NewParam(51)
        CardNo = txtCardNumber.Text

        lblPromptMsg.Text = ""
        lblPromptMsg.Refresh()

        Dim Msgtemp2 As String = "Approval Code: " & AuthorizationCode & vbCrLf & _
                                 "Response AVS: " & AVSResponse & vbCrLf & _
                                 "Response Code: " & ResponseCode & vbCrLf & _
                                 "Response CVV2: " & CVVResponse & vbCrLf & _
                                 "Invoice Number: " & InvoiceNumber & vbCrLf & _
                                 "Transaction ID: " & TransactionID & vbCrLf & _
                                 "Response Text: " & ResponseReasonText & vbCrLf & vbCrLf

        Dim Msg As String = Msgtemp2
        If ResponseApproval = False Then
            Msg = Msg & "Transaction Declined."
            MessageBox.Show(Me, Msg)
        End If

        ProcResultFile()
        If ResponseApproval = True Then
            CloseMe()
        End If

    End Sub
    ''' <summary>
    ''' Guard for type T captures. Both profile IDs must be set, or a not-approved result is written
    ''' and Load then closes the form; otherwise ProcessCIMCapture does the work.
    ''' </summary>
    Private Sub ProcCapture()
        IchargeLogWriter.WriteLine("Processing Capture")
        'check values before processing the button action
        If PassCustomerProfileID = 0 Or PassPaymentProfileID = 0 Then
            IchargeLogWriter.WriteLine("ProcCapture error: Invalid Customer or Payment Profile ID")
            MsgBox("Invalid Customer or Payment Profile ID", MsgBoxStyle.OkOnly, "Profile Error")
            ResponseCode = "2"
            ResponseReasonCode = "2"
            ResponseApproval = False
            ResponseReasonText = "AIM Authorization Error"
            ProcResultFile()

            Exit Sub
        End If

        ProcessCIMCapture()

    End Sub

    ''' <summary>
    ''' Captures PassTrxID for the amount in the form through the IBizPay control, set up as in
    ''' ProcessAIMVoid, and writes the result. Approval rests on response code 1, only a decline is
    ''' shown, and the form stays open.
    ''' </summary>
    Private Sub ProcessAIMCapture()
        IchargeLogWriter.WriteLine("Processing AIM Capture")
        Icharge1.Gateway() = INIGatewayNo
        Icharge1.GatewayURL() = INIGatewayURL


        If INITestMode = "Y" Then
            Icharge1.AddSpecialField("x_test_request", "true")
        End If

        Icharge1.AddSpecialField("x_tran_key", INITransKey)


        Icharge1.MerchantLogin() = INIMerchLogin  'name allocated by the gateway

        Try
            ' Only IBizPayException is caught, and this error result sets no reason code.
            Icharge1.Capture(PassTrxID, txtAmount.Text)

        Catch ex As IBizPayException
            IchargeLogWriter.WriteLine("AIM Capture error: " & ex.Message)
            MsgBox("ERROR: " & ex.Message, MsgBoxStyle.OkOnly, "Authorization Error")
            ResponseCode = "2"
            ResponseApproval = False
            ResponseReasonText = "AIM Authorization Error"
            ProcResultFile()

            Exit Sub
        End Try

        AuthorizationCode = Icharge1.Response.ApprovalCode
        AVSResponse = Icharge1.Response.AVSResult
        ResponseCode = Icharge1.Response.Code
        CVVResponse = Icharge1.Response.CVVResult
        InvoiceNumber = Icharge1.Response.InvoiceNumber
        TransactionID = Icharge1.Response.TransactionId
        ResponseReasonText = Icharge1.Response.Text

        If ResponseCode = "1" Then
            IchargeLogWriter.WriteLine("AIM Capture approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = True
        Else
            IchargeLogWriter.WriteLine("AIM Capture not approved:  Approval Code: " & AuthorizationCode & " Response AVS: " & AVSResponse & " Response Code: " & ResponseCode & " Response CVV2: " & CVVResponse & " Invoice Number: " & InvoiceNumber & " Transaction ID: " & TransactionID & " Response Text: " & ResponseReasonText)
            ResponseApproval = False
        End If

        ' The expiry, amount, description and card number are read back from the control after the
        ' capture.
        ExpMonth = Icharge1.Card.ExpMonth
        ExpYear = Icharge1.Card.ExpYear
        TransactionAmount = Icharge1.TransactionAmount
        TransactionDesc = Icharge1.TransactionDesc
        CardNo = Icharge1.Card.Number

        Dim Msg As String = "Approval Code: " & AuthorizationCode & vbCrLf & _
                            "Response AVS: " & AVSResponse & vbCrLf & _
                            "Response Code: " & ResponseCode & vbCrLf & _
                            "Response CVV2: " & CVVResponse & vbCrLf & _
                            "Invoice Number: " & InvoiceNumber & vbCrLf & _
                            "Transaction ID: " & TransactionID & vbCrLf & _
                            "Response Text: " & ResponseReasonText & vbCrLf & vbCrLf

        If ResponseApproval = True Then
            Msg = Msg & "Transaction Approved."
        Else
            Msg = Msg & "Transaction Declined."
            MessageBox.Show(Me, Msg)
        End If
        ProcResultFile()

    End Sub
    ''' <summary>
    ''' Writes the current response fields, the masked card number, the expiry, the profile IDs, the
    ''' customer boxes and ResultValidateFlag as NAME=value lines to the result file, and echoes
    ''' most of them to the log. The file is recreated on each call, so after several calls it holds
    ''' only the last outcome. The log must already be open when this runs.
    ''' </summary>
    Private Sub ProcResultFile()

        IchargeLogWriter.WriteLine("Processing result file")
        Try
            ' If the result file cannot be opened, the failure is logged and shown, and nothing is
            ' written.
            IchargeRsltWriter = New StreamWriter(PassRsltFilNam)
        Catch
            IchargeLogWriter.WriteLine("Can not open result file")
            Dim response2 As DialogResult = MessageBox.Show("Can not open file " & PassRsltFilNam)
            Exit Sub
        End Try
        Dim ExpMonthVal As String = Nothing
        Dim ExpYearVal As String = Nothing

        ' The expiry comes from the combo selections, not from ExpMonth and ExpYear, and the
        ' selected items are converted to text implicitly.
        ExpMonthVal = cbExpMonth.SelectedItem
        ExpYearVal = cbExpYear.SelectedItem

        Dim firstCardNum As String
        firstCardNum = CardNo

        ' The value CIM PreAuthorization passes through unmasked and is renamed CIM Interface
        ' below; every other value goes to the masking branch.
        Select Case firstCardNum
            Case "CIM PreAuthorization"

            Case Else
                Dim cardlen As Integer
                Try
                    ' A Nothing CardNo throws on Length and counts as length zero, so it is
                    ' written as empty.
                    cardlen = firstCardNum.Length
                Catch ex3 As Exception
                    cardlen = 0
                End Try

                ' Removes all but the last four characters, then pads with asterisks to the length
                ' minus four. A 16-digit number loses twelve characters and is padded to twelve,
                ' giving eight asterisks and the last four digits; a four-character value is left
                ' as it is.
                If cardlen > 0 Then
                    cardlen = cardlen - 4
                    firstCardNum = firstCardNum.Remove(0, cardlen)
                    firstCardNum = firstCardNum.PadLeft(cardlen, "*"c)

                End If
        End Select


        If firstCardNum = "CIM PreAuthorization" Then
            firstCardNum = "CIM Interface"
        End If
        IchargeLogWriter.WriteLine("Writing data to result file")

        IchargeLogWriter.WriteLine("APPRV CODE=" & AuthorizationCode)
        IchargeLogWriter.WriteLine("RESPONSE CODE=" & ResponseCode)
        IchargeLogWriter.WriteLine("RESPONSE TXT=" & ResponseReasonText)
        IchargeLogWriter.WriteLine("AVS RESUTL=" & AVSResponse)
        IchargeLogWriter.WriteLine("CVV RESULT=" & CVVResponse)
        IchargeLogWriter.WriteLine("APPRV STAT=" & ResponseApproval)
        IchargeLogWriter.WriteLine("TRX AMOUNT=" & TransactionAmount)
        IchargeLogWriter.WriteLine("TRX DESC=" & TransactionDesc)
        IchargeLogWriter.WriteLine("CC Name=" & PassCreditCardType)
        IchargeLogWriter.WriteLine("TRX CC NO=" & firstCardNum)
        ' Status C writes a fixed six-zero expiry instead of the locked combo values.
        If PassProfileStatus = "C" Then
            IchargeLogWriter.WriteLine("TRX CC EXP=000000")
        Else
            IchargeLogWriter.WriteLine("TRX CC EXP=" & ExpMonthVal & ExpYearVal)
        End If

        IchargeLogWriter.WriteLine("TRX ID=" & TransactionID)

        IchargeLogWriter.WriteLine("CUST PROFILE=" & PassCustomerProfileID)
        IchargeLogWriter.WriteLine("PMT PROFILE=" & PassPaymentProfileID)

        IchargeLogWriter.WriteLine("CREDIT CARD TYPE=" & PassCreditCardType)

        IchargeLogWriter.WriteLine("Writing data to result file complete")

        ' The result file gets the same lines as the log, plus the customer's name, address, city,
        ' state, zip and email and the VALIDATE USED flag. The reason code is not among them.
        IchargeRsltWriter.WriteLine("APPRV CODE=" & AuthorizationCode)
        IchargeRsltWriter.WriteLine("RESPONSE CODE=" & ResponseCode)
        IchargeRsltWriter.WriteLine("RESPONSE TXT=" & ResponseReasonText)
        IchargeRsltWriter.WriteLine("AVS RESUTL=" & AVSResponse)
        IchargeRsltWriter.WriteLine("CVV RESULT=" & CVVResponse)
        ' The Boolean is written as True or False.
        IchargeRsltWriter.WriteLine("APPRV STAT=" & ResponseApproval)
        IchargeRsltWriter.WriteLine("TRX AMOUNT=" & TransactionAmount)
        IchargeRsltWriter.WriteLine("TRX DESC=" & TransactionDesc)
        IchargeRsltWriter.WriteLine("CC Name=" & PassCreditCardType)
        IchargeRsltWriter.WriteLine("TRX CC NO=" & firstCardNum)
        If PassProfileStatus = "C" Then
            IchargeRsltWriter.WriteLine("TRX CC EXP=000000")
        Else
            IchargeRsltWriter.WriteLine("TRX CC EXP=" & ExpMonthVal & ExpYearVal)
        End If

        IchargeRsltWriter.WriteLine("TRX ID=" & TransactionID)
        IchargeRsltWriter.WriteLine("CUST PROFILE=" & PassCustomerProfileID)
        IchargeRsltWriter.WriteLine("PMT PROFILE=" & PassPaymentProfileID)
        IchargeRsltWriter.WriteLine("FIRST NAME=" & txtFirstName.Text)
        IchargeRsltWriter.WriteLine("LAST NAME=" & txtLastName.Text)
        IchargeRsltWriter.WriteLine("ADDRESS=" & txtAddress.Text)
        IchargeRsltWriter.WriteLine("CITY=" & txtCity.Text)
        IchargeRsltWriter.WriteLine("STATE=" & txtState.Text)
        IchargeRsltWriter.WriteLine("ZIP=" & txtZip.Text)
        IchargeRsltWriter.WriteLine("EMAIL=" & txtEmail.Text)
        IchargeRsltWriter.WriteLine("CREDIT CARD TYPE=" & PassCreditCardType)
        IchargeRsltWriter.WriteLine("VALIDATE USED=" & ResultValidateFlag)
        IchargeLogWriter.WriteLine("Closing result file")
        ' The file is closed within this call, so each call flushes and releases it before the
        ' calling program reads it.
        IchargeRsltWriter.Close()


    End Sub
    ''' <summary>
    ''' Closes the log, if it is open, and then the form. Clearing the writer before Me.Close means
    ''' the FormClosing handler, which tests it, writes no second result, and calling CloseMe again
    ''' only repeats the close.
    ''' </summary>
    Private Sub CloseMe()
        'the log may not be open yet, or already closed
        If IchargeLogWriter IsNot Nothing Then
            IchargeLogWriter.WriteLine("Closing log file")
            IchargeLogWriter.Close()
            IchargeLogWriter = Nothing
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancelling Validating keeps focus in the card box until it holds text, and the error mark
    ''' shows why.
    ''' </summary>
    Private Sub txtCardNumber_Validating(sender As Object, e As CancelEventArgs) Handles txtCardNumber.Validating
        ErrorProvider1.SetError(txtCardNumber, "")
        If txtCardNumber.Text = "" Then
            e.Cancel = True
            ErrorProvider1.SetError(txtCardNumber, "Required Field!")
        End If
    End Sub

    ''' <summary>
    ''' Unlike bAuth_Click, this check does not waive the CVV for status C; Load makes the CVV box
    ''' read-only and takes it out of the tab order for that status.
    ''' </summary>
    Private Sub txtCVV2_Validating(sender As Object, e As CancelEventArgs) Handles txtCVV2.Validating
        ErrorProvider1.SetError(txtCVV2, "")
        If txtCVV2.Text = "" Then
            e.Cancel = True
            ErrorProvider1.SetError(txtCVV2, "Required Field!")
        End If
    End Sub


    ''' <summary>
    ''' Same rule as the button checks: first and last name are both required, and the last-name
    ''' handler below works the same way.
    ''' </summary>
    Private Sub txtFirstName_Validating(sender As Object, e As CancelEventArgs) Handles txtFirstName.Validating
        ErrorProvider1.SetError(txtFirstName, "")
        If txtFirstName.Text = "" Then
            e.Cancel = True
            ErrorProvider1.SetError(txtFirstName, "Required Field!")
        End If
    End Sub

    Private Sub txtLastName_Validating(sender As Object, e As CancelEventArgs) Handles txtLastName.Validating
        ErrorProvider1.SetError(txtLastName, "")
        If txtLastName.Text = "" Then
            e.Cancel = True
            ErrorProvider1.SetError(txtLastName, "Required Field!")
        End If
    End Sub

    ''' <summary>
    ''' The address is required only when addressrequired is Y, matching the button checks; zip
    ''' below follows ziprequired in the same way.
    ''' </summary>
    Private Sub txtAddress_Validating(sender As Object, e As CancelEventArgs) Handles txtAddress.Validating
        ErrorProvider1.SetError(txtAddress, "")
        If INIAddressRequired = "Y" Then
            If txtAddress.Text = "" Then
                e.Cancel = True
                ErrorProvider1.SetError(txtAddress, "Required Field!")
            End If
        End If
    End Sub

    Private Sub txtZip_Validating(sender As Object, e As CancelEventArgs) Handles txtZip.Validating
        ErrorProvider1.SetError(txtZip, "")
        If INIZipRequired = "Y" Then
            If txtZip.Text = "" Then
                e.Cancel = True
                ErrorProvider1.SetError(txtZip, "Required Field!")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Windows Forms starts FormClosing with Cancel already True when a Validating handler has
    ''' cancelled. That would stop CloseMe from closing the form while a required box is empty.
    ''' Clearing it lets every close go through. A close from the title bar writes the same result
    ''' as Exit and closes the log.
    ''' </summary>
    Private Sub frmAuthorize_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        e.Cancel = False
        If e.CloseReason = CloseReason.UserClosing And IchargeLogWriter IsNot Nothing Then
            ResponseCode = "2"
            ResponseApproval = False
            ResponseReasonText = "Exit button pushed"
            ProcResultFile()
            IchargeLogWriter.WriteLine("Closing log file")
            IchargeLogWriter.Close()
            IchargeLogWriter = Nothing
        End If


    End Sub
    ''' <summary>
    ''' Parses the selected year, and a year below 2017 cancels and marks the box. The list starts
    ''' at the current year, so only a parameter year that Load added can fail here, as when 15
    ''' becomes 2015 and is added and selected.
    ''' </summary>
    Private Sub cbExpYear_Validating(sender As Object, e As CancelEventArgs) Handles cbExpYear.Validating
        valExpYear = Integer.Parse(cbExpYear.SelectedItem.ToString)
        If valExpYear < 2017 Then
            e.Cancel = True
            ErrorProvider1.SetError(cbExpYear, "Required Field")
        End If
    End Sub

End Class
