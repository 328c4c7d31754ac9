Partial Class frmAuthorize
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cbExpMonth As System.Windows.Forms.ComboBox
    Friend WithEvents cbExpYear As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtFirstName As System.Windows.Forms.TextBox
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents txtState As System.Windows.Forms.TextBox
    Friend WithEvents txtZip As System.Windows.Forms.TextBox
    Friend WithEvents txtPhone As System.Windows.Forms.TextBox
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents txtCustID As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtCardNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtCVV2 As System.Windows.Forms.TextBox
    Friend WithEvents txtAmount As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents txtInvoice As System.Windows.Forms.TextBox
    Friend WithEvents bPreAuth As System.Windows.Forms.Button
    Friend WithEvents bAuth As System.Windows.Forms.Button
    Friend WithEvents Cardvalidator1 As nsoftware.IBizPay.Cardvalidator
    Friend WithEvents bExit As System.Windows.Forms.Button
    Friend WithEvents bVoid As System.Windows.Forms.Button
    Friend WithEvents bCredit As System.Windows.Forms.Button
    Friend WithEvents bCapture As System.Windows.Forms.Button
    Friend WithEvents txtCountry As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtTrxID As System.Windows.Forms.TextBox
    Friend WithEvents txtLastName As System.Windows.Forms.TextBox
    Friend WithEvents lblPromptMsg As System.Windows.Forms.Label
    Friend WithEvents bValidate As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Icharge1 As nsoftware.IBizPay.Icharge

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAuthorize))
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.txtTrxID = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbExpYear = New System.Windows.Forms.ComboBox()
        Me.cbExpMonth = New System.Windows.Forms.ComboBox()
        Me.txtCVV2 = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtCardNumber = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.bValidate = New System.Windows.Forms.Button()
        Me.bExit = New System.Windows.Forms.Button()
        Me.bVoid = New System.Windows.Forms.Button()
        Me.bCredit = New System.Windows.Forms.Button()
        Me.bCapture = New System.Windows.Forms.Button()
        Me.bAuth = New System.Windows.Forms.Button()
        Me.bPreAuth = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.txtInvoice = New System.Windows.Forms.TextBox()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.txtAmount = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtLastName = New System.Windows.Forms.TextBox()
        Me.txtCountry = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtCustID = New System.Windows.Forms.TextBox()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.txtPhone = New System.Windows.Forms.TextBox()
        Me.txtZip = New System.Windows.Forms.TextBox()
        Me.txtState = New System.Windows.Forms.TextBox()
        Me.txtCity = New System.Windows.Forms.TextBox()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.txtFirstName = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Icharge1 = New nsoftware.IBizPay.Icharge(Me.components)
        Me.Cardvalidator1 = New nsoftware.IBizPay.Cardvalidator(Me.components)
        Me.lblPromptMsg = New System.Windows.Forms.Label()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.txtTrxID)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.cbExpYear)
        Me.GroupBox3.Controls.Add(Me.cbExpMonth)
        Me.GroupBox3.Controls.Add(Me.txtCVV2)
        Me.GroupBox3.Controls.Add(Me.Label15)
        Me.GroupBox3.Controls.Add(Me.txtCardNumber)
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.ForeColor = System.Drawing.SystemColors.Highlight
        Me.GroupBox3.Location = New System.Drawing.Point(7, 63)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(251, 127)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Credit Card Information"
        '
        'txtTrxID
        '
        Me.txtTrxID.Location = New System.Drawing.Point(89, 97)
        Me.txtTrxID.Name = "txtTrxID"
        Me.txtTrxID.ReadOnly = True
        Me.txtTrxID.Size = New System.Drawing.Size(136, 20)
        Me.txtTrxID.TabIndex = 18
        Me.txtTrxID.TabStop = False
        '
        'Label2
        '
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(19, 102)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(65, 13)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "Trx ID:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbExpYear
        '
        Me.cbExpYear.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cbExpYear.Location = New System.Drawing.Point(142, 48)
        Me.cbExpYear.Name = "cbExpYear"
        Me.cbExpYear.Size = New System.Drawing.Size(61, 21)
        Me.cbExpYear.TabIndex = 3
        '
        'cbExpMonth
        '
        Me.cbExpMonth.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cbExpMonth.Items.AddRange(New Object() {"01", "02", "03", "04", "05", "06", "07", "08", "09", "10", "11", "12"})
        Me.cbExpMonth.Location = New System.Drawing.Point(89, 48)
        Me.cbExpMonth.Name = "cbExpMonth"
        Me.cbExpMonth.Size = New System.Drawing.Size(46, 21)
        Me.cbExpMonth.TabIndex = 2
        '
        'txtCVV2
        '
        Me.txtCVV2.Location = New System.Drawing.Point(89, 73)
        Me.txtCVV2.Name = "txtCVV2"
        Me.txtCVV2.Size = New System.Drawing.Size(53, 20)
        Me.txtCVV2.TabIndex = 4
        '
        'Label15
        '
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(19, 77)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(65, 13)
        Me.Label15.TabIndex = 11
        Me.Label15.Text = "CVV2 Data:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCardNumber
        '
        Me.txtCardNumber.Location = New System.Drawing.Point(89, 22)
        Me.txtCardNumber.Name = "txtCardNumber"
        Me.txtCardNumber.Size = New System.Drawing.Size(136, 20)
        Me.txtCardNumber.TabIndex = 1
        '
        'Label13
        '
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(28, 52)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(56, 12)
        Me.Label13.TabIndex = 7
        Me.Label13.Text = "Expiration:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(10, 26)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(74, 13)
        Me.Label14.TabIndex = 6
        Me.Label14.Text = "Card Number:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.bValidate)
        Me.GroupBox4.Controls.Add(Me.bExit)
        Me.GroupBox4.Controls.Add(Me.bVoid)
        Me.GroupBox4.Controls.Add(Me.bCredit)
        Me.GroupBox4.Controls.Add(Me.bCapture)
        Me.GroupBox4.Controls.Add(Me.bAuth)
        Me.GroupBox4.Controls.Add(Me.bPreAuth)
        Me.GroupBox4.ForeColor = System.Drawing.SystemColors.Highlight
        Me.GroupBox4.Location = New System.Drawing.Point(7, 9)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(545, 48)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Actions"
        '
        'bValidate
        '
        Me.bValidate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.bValidate.Location = New System.Drawing.Point(13, 15)
        Me.bValidate.Name = "bValidate"
        Me.bValidate.Size = New System.Drawing.Size(69, 25)
        Me.bValidate.TabIndex = 12
        Me.bValidate.Text = "Validate"
        Me.bValidate.UseVisualStyleBackColor = True
        '
        'bExit
        '
        Me.bExit.CausesValidation = False
        Me.bExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bExit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.bExit.Location = New System.Drawing.Point(465, 15)
        Me.bExit.Name = "bExit"
        Me.bExit.Size = New System.Drawing.Size(69, 25)
        Me.bExit.TabIndex = 18
        Me.bExit.Text = "E&xit"
        '
        'bVoid
        '
        Me.bVoid.ForeColor = System.Drawing.SystemColors.ControlText
        Me.bVoid.Location = New System.Drawing.Point(390, 15)
        Me.bVoid.Name = "bVoid"
        Me.bVoid.Size = New System.Drawing.Size(69, 25)
        Me.bVoid.TabIndex = 17
        Me.bVoid.Text = "&Void Trx"
        '
        'bCredit
        '
        Me.bCredit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.bCredit.Location = New System.Drawing.Point(314, 15)
        Me.bCredit.Name = "bCredit"
        Me.bCredit.Size = New System.Drawing.Size(69, 25)
        Me.bCredit.TabIndex = 16
        Me.bCredit.Text = "&Credit"
        '
        'bCapture
        '
        Me.bCapture.ForeColor = System.Drawing.SystemColors.ControlText
        Me.bCapture.Location = New System.Drawing.Point(164, 15)
        Me.bCapture.Name = "bCapture"
        Me.bCapture.Size = New System.Drawing.Size(69, 25)
        Me.bCapture.TabIndex = 14
        Me.bCapture.Text = "Cap&ture"
        '
        'bAuth
        '
        Me.bAuth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.bAuth.Location = New System.Drawing.Point(239, 15)
        Me.bAuth.Name = "bAuth"
        Me.bAuth.Size = New System.Drawing.Size(69, 25)
        Me.bAuth.TabIndex = 15
        Me.bAuth.Text = "&Authorize"
        '
        'bPreAuth
        '
        Me.bPreAuth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.bPreAuth.Location = New System.Drawing.Point(90, 15)
        Me.bPreAuth.Name = "bPreAuth"
        Me.bPreAuth.Size = New System.Drawing.Size(69, 25)
        Me.bPreAuth.TabIndex = 13
        Me.bPreAuth.Text = "&Pre Auth"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.txtInvoice)
        Me.GroupBox5.Controls.Add(Me.txtDescription)
        Me.GroupBox5.Controls.Add(Me.txtAmount)
        Me.GroupBox5.Controls.Add(Me.Label19)
        Me.GroupBox5.Controls.Add(Me.Label17)
        Me.GroupBox5.Controls.Add(Me.Label16)
        Me.GroupBox5.ForeColor = System.Drawing.SystemColors.Highlight
        Me.GroupBox5.Location = New System.Drawing.Point(7, 196)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(251, 101)
        Me.GroupBox5.TabIndex = 28
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Transaction Information"
        '
        'txtInvoice
        '
        Me.txtInvoice.ForeColor = System.Drawing.Color.Black
        Me.txtInvoice.Location = New System.Drawing.Point(89, 72)
        Me.txtInvoice.Name = "txtInvoice"
        Me.txtInvoice.ReadOnly = True
        Me.txtInvoice.Size = New System.Drawing.Size(53, 20)
        Me.txtInvoice.TabIndex = 21
        Me.txtInvoice.TabStop = False
        '
        'txtDescription
        '
        Me.txtDescription.BackColor = System.Drawing.SystemColors.Control
        Me.txtDescription.ForeColor = System.Drawing.Color.Black
        Me.txtDescription.Location = New System.Drawing.Point(89, 46)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ReadOnly = True
        Me.txtDescription.Size = New System.Drawing.Size(140, 20)
        Me.txtDescription.TabIndex = 20
        Me.txtDescription.TabStop = False
        '
        'txtAmount
        '
        Me.txtAmount.BackColor = System.Drawing.SystemColors.Control
        Me.txtAmount.ForeColor = System.Drawing.Color.Black
        Me.txtAmount.Location = New System.Drawing.Point(89, 20)
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.ReadOnly = True
        Me.txtAmount.Size = New System.Drawing.Size(46, 20)
        Me.txtAmount.TabIndex = 19
        Me.txtAmount.TabStop = False
        '
        'Label19
        '
        Me.Label19.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label19.Location = New System.Drawing.Point(6, 75)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(78, 16)
        Me.Label19.TabIndex = 3
        Me.Label19.Text = "Invc/Ord #:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label17
        '
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label17.Location = New System.Drawing.Point(20, 48)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(64, 16)
        Me.Label17.TabIndex = 1
        Me.Label17.Text = "Description:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(36, 22)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(48, 16)
        Me.Label16.TabIndex = 0
        Me.Label16.Text = "Amount:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtLastName)
        Me.GroupBox2.Controls.Add(Me.txtCountry)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.txtCustID)
        Me.GroupBox2.Controls.Add(Me.txtEmail)
        Me.GroupBox2.Controls.Add(Me.txtPhone)
        Me.GroupBox2.Controls.Add(Me.txtZip)
        Me.GroupBox2.Controls.Add(Me.txtState)
        Me.GroupBox2.Controls.Add(Me.txtCity)
        Me.GroupBox2.Controls.Add(Me.txtAddress)
        Me.GroupBox2.Controls.Add(Me.txtFirstName)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.ForeColor = System.Drawing.SystemColors.Highlight
        Me.GroupBox2.Location = New System.Drawing.Point(264, 63)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(288, 234)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Customer Information"
        '
        'txtLastName
        '
        Me.txtLastName.ForeColor = System.Drawing.Color.Black
        Me.txtLastName.Location = New System.Drawing.Point(177, 19)
        Me.txtLastName.Name = "txtLastName"
        Me.txtLastName.Size = New System.Drawing.Size(97, 20)
        Me.txtLastName.TabIndex = 6
        '
        'txtCountry
        '
        Me.txtCountry.ForeColor = System.Drawing.Color.Black
        Me.txtCountry.Location = New System.Drawing.Point(69, 127)
        Me.txtCountry.Name = "txtCountry"
        Me.txtCountry.ReadOnly = True
        Me.txtCountry.Size = New System.Drawing.Size(109, 20)
        Me.txtCountry.TabIndex = 22
        Me.txtCountry.TabStop = False
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(19, 131)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 13)
        Me.Label1.TabIndex = 31
        Me.Label1.Text = "Country:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCustID
        '
        Me.txtCustID.BackColor = System.Drawing.SystemColors.Control
        Me.txtCustID.ForeColor = System.Drawing.Color.Black
        Me.txtCustID.Location = New System.Drawing.Point(69, 208)
        Me.txtCustID.Name = "txtCustID"
        Me.txtCustID.ReadOnly = True
        Me.txtCustID.Size = New System.Drawing.Size(110, 20)
        Me.txtCustID.TabIndex = 25
        Me.txtCustID.TabStop = False
        '
        'txtEmail
        '
        Me.txtEmail.ForeColor = System.Drawing.Color.Black
        Me.txtEmail.Location = New System.Drawing.Point(69, 181)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(197, 20)
        Me.txtEmail.TabIndex = 11
        '
        'txtPhone
        '
        Me.txtPhone.ForeColor = System.Drawing.Color.Black
        Me.txtPhone.Location = New System.Drawing.Point(69, 154)
        Me.txtPhone.Name = "txtPhone"
        Me.txtPhone.ReadOnly = True
        Me.txtPhone.Size = New System.Drawing.Size(109, 20)
        Me.txtPhone.TabIndex = 23
        Me.txtPhone.TabStop = False
        '
        'txtZip
        '
        Me.txtZip.ForeColor = System.Drawing.Color.Black
        Me.txtZip.Location = New System.Drawing.Point(143, 100)
        Me.txtZip.Name = "txtZip"
        Me.txtZip.Size = New System.Drawing.Size(55, 20)
        Me.txtZip.TabIndex = 10
        '
        'txtState
        '
        Me.txtState.ForeColor = System.Drawing.Color.Black
        Me.txtState.Location = New System.Drawing.Point(69, 100)
        Me.txtState.Name = "txtState"
        Me.txtState.Size = New System.Drawing.Size(32, 20)
        Me.txtState.TabIndex = 9
        '
        'txtCity
        '
        Me.txtCity.ForeColor = System.Drawing.Color.Black
        Me.txtCity.Location = New System.Drawing.Point(69, 73)
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(205, 20)
        Me.txtCity.TabIndex = 8
        '
        'txtAddress
        '
        Me.txtAddress.ForeColor = System.Drawing.Color.Black
        Me.txtAddress.Location = New System.Drawing.Point(69, 46)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(205, 20)
        Me.txtAddress.TabIndex = 7
        '
        'txtFirstName
        '
        Me.txtFirstName.ForeColor = System.Drawing.Color.Black
        Me.txtFirstName.Location = New System.Drawing.Point(69, 19)
        Me.txtFirstName.Name = "txtFirstName"
        Me.txtFirstName.Size = New System.Drawing.Size(94, 20)
        Me.txtFirstName.TabIndex = 5
        '
        'Label12
        '
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(1, 210)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(68, 13)
        Me.Label12.TabIndex = 34
        Me.Label12.Text = "Customer ID:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(29, 185)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(36, 13)
        Me.Label11.TabIndex = 33
        Me.Label11.Text = "Email:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(25, 158)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(40, 13)
        Me.Label10.TabIndex = 32
        Me.Label10.Text = "Phone:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(114, 104)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(23, 13)
        Me.Label9.TabIndex = 30
        Me.Label9.Text = "Zip:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(31, 104)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(34, 13)
        Me.Label8.TabIndex = 29
        Me.Label8.Text = "State:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(38, 78)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(27, 13)
        Me.Label7.TabIndex = 28
        Me.Label7.Text = "City:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(16, 51)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(49, 13)
        Me.Label6.TabIndex = 27
        Me.Label6.Text = "Address:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(27, 23)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(38, 13)
        Me.Label5.TabIndex = 26
        Me.Label5.Text = "Name:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Icharge1
        '
        Me.Icharge1.About = "E-Payment Integrator V4 [Build 3477]"
        Me.Icharge1.Card.Aggregate = "<EPCardType>" & Global.Microsoft.VisualBasic.ChrW(10) & "  <CVVIndicator>1</CVVIndicator>" & Global.Microsoft.VisualBasic.ChrW(10) & "  <ExpMonth>1</E" &
    "xpMonth>" & Global.Microsoft.VisualBasic.ChrW(10) & "  <ExpYear>0</ExpYear>" & Global.Microsoft.VisualBasic.ChrW(10) & "  <CardType>0</CardType>" & Global.Microsoft.VisualBasic.ChrW(10) & "</EPCardType>"
        Me.Icharge1.Card.CVVIndicator = nsoftware.IBizPay.TCVVIndicators.cvviProvided
        '
        'Cardvalidator1
        '
        Me.Cardvalidator1.About = "E-Payment Integrator V4 [Build 3477]"
        '
        'lblPromptMsg
        '
        Me.lblPromptMsg.AutoSize = True
        Me.lblPromptMsg.Location = New System.Drawing.Point(8, 306)
        Me.lblPromptMsg.Name = "lblPromptMsg"
        Me.lblPromptMsg.Size = New System.Drawing.Size(529, 13)
        Me.lblPromptMsg.TabIndex = 7
        Me.lblPromptMsg.Text = "                                                                " & _
    "                                                                               " & _
    "  "
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'frmAuthorize
        '
        Me.AcceptButton = Me.bExit
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(751, 428)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblPromptMsg)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAuthorize"
        Me.Text = "Credit Card Proccessing"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
