/*
 * Builds ThreeDSecure XML messages for card range (CRReq), enrollment (VEReq) and payer
 * authentication (PAReq) requests, and checks the matching CRRes, VERes and PARes replies field by
 * field. Setters fill private ibp41fr fields, which the builders read through the paired getters.
 * bf and aj post requestBuffer and parse the reply in place. k only returns an encoded PAReq, and
 * a later d(response) checks the PARes that comes back. A failed check goes through reportError,
 * which fills errorReport and throws. d and bf then post that Error message to the matching error
 * URL and rethrow, while raw traffic is copied to ajo when it is set.
 */
using System;
using System.Reflection;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Runtime.InteropServices.ComTypes;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core {
/// <summary>
/// Derives from ibp41k5; co receives transferred bytes from the base and cw handles configuration
/// names before deferring to the base.
/// </summary>
internal class ibp41j9 : ibp41k5 {
  /// <summary>
  /// Replaced by a new ibp41iz on every parseResponse call; j, the parse methods, checkIReq and
  /// checkExtensions all read the same instance afterwards, so none of them may run before
  /// parseResponse.
  /// </summary>
  private ibp41iz xml;
  /// <summary>
  /// Set only when the owner passed to the constructor implements IRawDataEvents; every forwarding
  /// helper below checks it for null, so raw-data events are silently dropped otherwise.
  /// </summary>
  internal IRawDataEvents ajo = null;
  /// <summary>
  /// Each of these fields backs one message value through a setter/getter pair below; bb resets
  /// them on construction and on demand.
  /// </summary>
  private ibp41fr acsUrl = new ibp41fr();
  private ibp41fr browserAccept = new ibp41fr();
  private ibp41fr browserDeviceCategory = new ibp41fr();
  private ibp41fr browserUserAgent = new ibp41fr();
  private ibp41fr cardExpMonth = new ibp41fr();
  private ibp41fr cardExpYear = new ibp41fr();
  private ibp41fr cardNumber = new ibp41fr();
  private ibp41fr currencyCode = new ibp41fr();
  private ibp41fr currencyExponent = new ibp41fr();
  private ibp41fr extensions = new ibp41fr();
  private ibp41fr merchantBankId = new ibp41fr();
  private ibp41fr merchantNumber = new ibp41fr();
  private ibp41fr merchantName = new ibp41fr();
  private ibp41fr merchantCountry = new ibp41fr();
  private ibp41fr merchantPassword = new ibp41fr();
  private ibp41fr merchantUrl = new ibp41fr();
  private ibp41fr messageId = new ibp41fr();
  private ibp41fr protocolVersion = new ibp41fr();
  private ibp41fr recurringExpiry = new ibp41fr();
  private ibp41fr recurringFrequency = new ibp41fr();
  private ibp41fr installments = new ibp41fr();
  private ibp41fr serialNumber = new ibp41fr();
  private ibp41fr purchaseAmount = new ibp41fr();
  private ibp41fr transactionDescription = new ibp41fr();
  private ibp41fr displayAmount = new ibp41fr();
  private ibp41fr transactionId = new ibp41fr();
  private ibp41fr transactionDate = new ibp41fr();
  private ibp41fr paResErrorUrl = new ibp41fr();
  private ibp41fr veResErrorUrl = new ibp41fr();
  /// <summary>
  /// Filled from the PARes TX element by parsePayerAuthResponse; d(response) blanks the five of
  /// them first, so values from an earlier check never survive a new one.
  /// </summary>
  private ibp41fr authCavv = new ibp41fr();
  private ibp41fr authCavvAlgorithm = new ibp41fr();
  private ibp41fr authEci = new ibp41fr();
  private ibp41fr authTime = new ibp41fr();
  private ibp41fr authStatus = new ibp41fr();
  /// <summary>
  /// Filled from VERes CH/enrolled; bf blanks it before each enrollment request.
  /// </summary>
  private ibp41fr cardEnrolled = new ibp41fr();
  private ibp41fr vendorCode = new ibp41fr();
  /// <summary>
  /// requestData keeps the unencoded outgoing XML and responseData the reply being parsed;
  /// sendErrorReport saves and restores responseData around its own post.
  /// </summary>
  private ibp41fr requestData = new ibp41fr();
  private ibp41fr responseData = new ibp41fr();
  /// <summary>
  /// payerAuthRequest is built by buildPayerAuthRequest and then overwritten with its encoded form
  /// by c; requestBuffer holds the CRReq or VEReq that postRequest sends.
  /// </summary>
  private ibp41fr payerAuthRequest = new ibp41fr();
  private ibp41fr requestBuffer = new ibp41fr();
  /// <summary>
  /// Non-empty only after reportError has built an Error message; d and bf use its e() to decide
  /// whether to post an error report.
  /// </summary>
  private ibp41fr errorReport = new ibp41fr();
  public ibp41lb alj = new ibp41lb();
  public ibp41lb alk = new ibp41lb();
  public ibp41fr all = new ibp41fr();
  /// <summary>
  /// Certificates added through a(byte[]); aw passes them to the signature check of a PARes.
  /// </summary>
  private ibp41d acsCertificates = new ibp41d();
  /// <summary>
  /// Written by ibp41cw.a through the ref argument in aw, so it reflects the last PARes whose
  /// signature was checked.
  /// </summary>
  private byte[] signerCertificate = null;
  /// <summary>
  /// Replaced with a fresh ibp41d before each CRRes is parsed and filled by the ibp41hb parser
  /// through this object; al() returns it and a(int) clears it.
  /// </summary>
  protected internal ibp41d alm = new ibp41d();
  /// <summary>
  /// Recreated on every call to c or d, so no codec state carries between encodings.
  /// </summary>
  private ibp41fy codec = null;
  /// <summary>
  /// Set only through the IgnoreCertExpiration setting in cw and passed to the signature check in
  /// aw; bb sets it back to false.
  /// </summary>
  internal bool aln = false;

  /// <summary>
  /// Runs bb so every field starts from its defaults; a LibraryException from that reset is ignored
  /// so construction itself never fails on it.
  /// </summary>
  public ibp41j9(Object A_0, Object A_1) : base(A_0, A_1) {
    if (A_0 is IRawDataEvents) ajo = (IRawDataEvents)A_0;
    try {
      bb();
    }
    catch (LibraryException) { }
  }

  /// <summary>
  /// Each one-line setter from here to transactionDate passes the value to its field's a and
  /// returns that result unchanged.
  /// </summary>
  public int ar(String value) {
    return paResErrorUrl.a(value);
  }
  public int o(String value) {
    return browserAccept.a(value);
  }
  public int u(String value) {
    return browserDeviceCategory.a(value);
  }
  public int ae(String value) {
    return browserUserAgent.a(value);
  }
  public int @as(String value) {
    return cardExpMonth.a(value);
  }
  public int an(String value) {
    return cardExpYear.a(value);
  }
  public int aa(String value) {
    return cardNumber.a(value);
  }
  public int am(String value) {
    return currencyCode.a(value);
  }
  public int w(String value) {
    return currencyExponent.a(value);
  }
  public int z(String value) {
    return veResErrorUrl.a(value);
  }
  public int av(String value) {
    return extensions.a(value);
  }
  public int m(String value) {
    return merchantBankId.a(value);
  }
  public int t(String value) {
    return merchantNumber.a(value);
  }
  public int x(String value) {
    return merchantName.a(value);
  }
  public int h(String value) {
    return merchantCountry.a(value);
  }
  public int s(String value) {
    return merchantPassword.a(value);
  }
  public int l(String value) {
    return merchantUrl.a(value);
  }
  public int f(String value) {
    return messageId.a(value);
  }
  public int ai(String value) {
    return protocolVersion.a(value);
  }
  public int k(String value) {
    return recurringExpiry.a(value);
  }
  public int y(String value) {
    return recurringFrequency.a(value);
  }
  public int ao(String value) {
    return installments.a(value);
  }
  public int ak(String value) {
    return serialNumber.a(value);
  }
  public int q(String value) {
    return purchaseAmount.a(value);
  }
  public int n(String value) {
    return transactionDescription.a(value);
  }
  public int v(String value) {
    return displayAmount.a(value);
  }
  public int au(String value) {
    return transactionDate.a(value);
  }
  /// <summary>
  /// Hands the same value to a4 and to z, so one call covers both targets, and returns 0 whatever
  /// they do.
  /// </summary>
  public int e(String value) {
    a4(value);
    z(value);
    return 0;
  }
  /// <summary>
  /// A null or empty array drops every stored certificate. A leading '+' byte is stripped and means
  /// append; otherwise the list is replaced by this one certificate.
  /// </summary>
  public int a(byte[] certificate) {
    bool replace;
    String header;
    String footer;

    if (certificate == null || certificate.Length == 0) {
      acsCertificates = new ibp41d();
      return 0;
    }
    replace = true;
    if (certificate[0] == '+') {
      replace = false;
      certificate = TextUtil.h(certificate, 1, certificate.Length - 1);
    }
    header = "-----BEGIN CERTIFICATE-----";
    footer = "-----END CERTIFICATE-----";
    // Only a PEM header at the very start and a footer at the very end are cut off; anything
    // between them, line breaks included, is stored as given.
    if (TextUtil.a(certificate).StartsWith(header)) certificate = TextUtil.h(certificate, header.Length,certificate.Length-header.Length);
    if (TextUtil.a(certificate).EndsWith(footer)) certificate = TextUtil.h(certificate, 0,certificate.Length-footer.Length);
    if (replace) acsCertificates = new ibp41d();
    acsCertificates.Add(certificate);
    return 0;
  }
  public byte[] y() {
    return signerCertificate;
  }
  /// <summary>
  /// Concatenates the stored certificates, writing the bytes 32 and 0 after each one; with two
  /// certificates the result is cert1, 32, 0, cert2, 32, 0, and with none it is empty.
  /// </summary>
  public byte[] bd() {
    var buffer = new ByteBuffer();
    for (var index = 0; index < acsCertificates.c(); index++) {
      buffer.e((byte[])acsCertificates.b(index));
      buffer.e(new byte[] { 32, 0 });
    }
    return buffer.f();
  }
  /// <summary>
  /// Each one-line getter from here down returns its field's f(), which the message builders use as
  /// element text.
  /// </summary>
  public String ae() {
    return paResErrorUrl.f();
  }
  public String am() {
    return browserAccept.f();
  }
  public String af() {
    return browserDeviceCategory.f();
  }
  public String a4() {
    return browserUserAgent.f();
  }
  public String r() {
    return cardNumber.f();
  }
  public String ag() {
    return cardExpMonth.f();
  }
  public String p() {
    return cardExpYear.f();
  }
  public String a9() {
    return currencyCode.f();
  }
  public String ad() {
    return currencyExponent.f();
  }
  public String a2() {
    return requestData.f();
  }
  public String bg() {
    return veResErrorUrl.f();
  }
  public String @as() {
    return extensions.f();
  }
  public String t() {
    return messageId.f();
  }
  public String m() {
    return merchantBankId.f();
  }
  public String o() {
    return merchantNumber.f();
  }
  public String ap() {
    return merchantName.f();
  }
  public String v() {
    return merchantCountry.f();
  }
  public String ab() {
    return merchantPassword.f();
  }
  public String bc() {
    return merchantUrl.f();
  }
  public String l() {
    return protocolVersion.f();
  }
  public String j() {
    return recurringExpiry.f();
  }
  public String a7() {
    return recurringFrequency.f();
  }
  public String be() {
    return installments.f();
  }
  public String aa() {
    return serialNumber.f();
  }
  public String ba() {
    return purchaseAmount.f();
  }
  public String z() {
    return transactionDescription.f();
  }
  public String i() {
    return displayAmount.f();
  }
  public String ar() {
    return transactionId.f();
  }
  public String an() {
    return transactionDate.f();
  }
  public String ah() {
    return b1();
  }
  public String w() {
    return acsUrl.f();
  }
  public String ax() {
    return authTime.f();
  }
  public String ao() {
    return authStatus.f();
  }
  public String n() {
    return authCavv.f();
  }
  public String ac() {
    return authEci.f();
  }
  public String q() {
    return authCavvAlgorithm.f();
  }
  public String u() {
    return cardEnrolled.f();
  }
  public String a0() {
    return responseData.f();
  }
  public String ak() {
    return vendorCode.f();
  }
  public String bi() {
    return errorReport.f();
  }
  public ibp41d al() {
    return alm;
  }
  public int i(String value) {
    return acsUrl.a(value);
  }
  public int al(String value) {
    return cardEnrolled.a(value);
  }
  public int ad(String value) {
    return vendorCode.a(value);
  }
  public int g(String value) {
    return authTime.a(value);
  }
  public int r(String value) {
    return authStatus.a(value);
  }
  public int aj(String value) {
    return authCavv.a(value);
  }
  public int ap(String value) {
    return authEci.a(value);
  }
  public int at(String value) {
    return authCavvAlgorithm.a(value);
  }
  /// <summary>
  /// Direction 1 is incoming data: it is raised to ajo and appended to responseData, which is how a
  /// posted request's reply reaches parseResponse. Direction 0 is only raised to ajo.
  /// </summary>
  public override void co(int direction, long length, byte[] data) {
    if (direction == 1) {
      c(data);
      responseData.b(data);
    }
    else if (direction == 0) {
      b(data);
    }
  }
  /// <summary>
  /// Clears the card-range list alm and passes the same value on to alj, alk and all; bb and aj
  /// call it with 0.
  /// </summary>
  public int a(int value) {
    alm.Clear();
    alj.a(value);
    alk.a(value);
    all.b(value);
    return 0;
  }
  /// <summary>
  /// Clears the message fields, then applies defaults: expiry month "01" and year "00", currency
  /// "840" with exponent "2", merchant country "840", bank id "000000" and protocol version
  /// "1.0.2". It also turns aln off, so a reset re-enables certificate expiration checks.
  /// </summary>
  public int bb() {
    paResErrorUrl.d();
    acsUrl.d();
    browserAccept.d();
    browserDeviceCategory.d();
    browserUserAgent.d();
    cardExpMonth.d();
    cardExpYear.d();
    cardNumber.d();
    currencyCode.d();
    currencyExponent.d();
    veResErrorUrl.d();
    extensions.d();
    merchantBankId.d();
    merchantNumber.d();
    merchantName.d();
    merchantCountry.d();
    merchantPassword.d();
    merchantUrl.d();
    messageId.d();
    recurringExpiry.d();
    recurringFrequency.d();
    installments.d();
    serialNumber.d();
    purchaseAmount.d();
    transactionDescription.d();
    displayAmount.d();
    transactionId.d();
    transactionDate.d();
    authCavv.d();
    authCavvAlgorithm.d();
    authEci.d();
    authTime.d();
    authStatus.d();
    cardEnrolled.d();
    vendorCode.d();
    responseData.d();
    payerAuthRequest.d();
    requestBuffer.d();
    errorReport.d();
    prepare();
    errorReport.d();
    a4("");
    @as("01");
    an("00");
    a(0);
    am("840");
    w("2");
    h("840");
    m("000000");
    a7(30);
    protocolVersion.a("1.0.2");
    // Called after the defaults, as in postRequest, which reaches this same a(false, false) under
    // the base lock.
    a(false, false);
    aln = false;
    return 0;
  }
  /// <summary>
  /// Builds a PAReq without sending it. requestData keeps the plain XML and the outgoing data event
  /// sees it, but the returned string is the encoded buffer that c leaves in payerAuthRequest.
  /// </summary>
  public String k() {
    var request = "";
    bh();
    buildPayerAuthRequest();
    requestData.a(payerAuthRequest.f());
    // Encoding happens after requestData is copied, so requestData stays readable XML.
    c(payerAuthRequest);
    c(requestData.f(), requestData.e());
    request = payerAuthRequest.f();
    return request;
  }
  /// <summary>
  /// Checks a PARes the caller received. The auth outputs are blanked before parsing, so a failed
  /// check leaves them empty or partly filled, never stale.
  /// </summary>
  public int d(String response) {
    var message = new ibp41fr(); var code = 0;
    prepare();
    errorReport.d();
    g("");
    r("");
    aj("");
    ap("");
    at("");
    responseData.a(response);
    d(responseData.f(), responseData.e());
    // An empty response is rejected here with 513 before any parsing, so no error report is built
    // or sent for it.
    if (responseData.e() == 0) throw new LibraryException(513, "ResponseData parameter empty. Cannot check an empty response.");

    int result;

    // A response not starting with '<' is taken as encoded and decoded in place first;
    // parseResponse then needs '<' as its first character.
    if (responseData.a(0) != '<') {
      d(responseData);
    }
    // The exception is caught so the error report can be posted before rethrowing; its code and
    // message are kept and raised again unchanged below.
    try {
      code = parseResponse("PARes");
    }
    catch (LibraryException ex) {
      code = ex.b();
      message.a(ex.a());
    }
    // Raised a second time after parsing, so the listener also sees the buffer in its decoded
    // form.
    d(responseData.f(), responseData.e());
    result = code;
    // errorReport is non-empty only when reportError ran; other failures, such as a server Error
    // message (524) or an IReq (542), are rethrown without any report.
    if (errorReport.e() > 0) {
      sendErrorReport(true);
      throw new LibraryException(result, message.f());
    }
    if (result != 0) throw new LibraryException(result, message.f());
    return 0;
  }
  /// <summary>
  /// Card range request: bh clears old traffic and a(0) empties alm before the CRReq is posted. Any
  /// exception from parseResponse reaches the caller directly, with no error report.
  /// </summary>
  public int aj() {
    bh();
    a(0);
    buildCardRangeRequest();
    postRequest(requestBuffer.f(), requestBuffer.e());
    parseResponse("CRRes");
    return 0;
  }
  /// <summary>
  /// Enrollment check. The error-report handling mirrors d(response), but the report goes to the
  /// VERes error URL instead of the PARes one.
  /// </summary>
  public int bf() {
    var code = 0; var message = new ibp41fr();
    errorReport.d();
    al("");
    bh();
    buildEnrollmentRequest();
    postRequest(requestBuffer.f(), requestBuffer.e());
    try {
      code = parseResponse("VERes");
    }
    catch (LibraryException ex) {
      code = ex.b();
      message.a(ex.a());
    }
    var result = code;
    if (errorReport.e() > 0) {
      sendErrorReport(false);
      throw new LibraryException(result, message.f());
    }
    if (result != 0) throw new LibraryException(result, message.f());
    return 0;
  }
  /// <summary>
  /// Sets the XML content type, records the request in requestData and clears responseData so co
  /// can collect the new reply.
  /// </summary>
  private int postRequest(String data, int length) {
    prepare();
    responseData.d();
    a1("application/xml; charset=\"utf-8\"");
    requestData.a(data,length);
    setPostData(data,length);
    // The send runs under a lock on base.x, the same object handed to each ibp41iz and ibp41fy
    // created here.
    lock (base.x) {
      e(2);
      a(false, false);
    }
    return 0;
  }
  /// <summary>
  /// Posts errorReport to the error URL for the message type that failed; when that URL's bl is 0,
  /// nothing is sent.
  /// </summary>
  private int sendErrorReport(bool isPaRes) {
    var savedResponse = new ibp41fr();
    prepare();
    // Returns at once when errorReport's bl is 0, so nothing is posted or overwritten.
    if (bl(bi()) == 0) return 0;
    // The reply to the error report would land in responseData through co, so the reply being
    // reported is saved here and put back afterwards.
    savedResponse.a(responseData.f());
    a1("application/xml; charset=\"utf-8\"");
    requestData.a(bi());
    setPostData(bi(), bl(bi()));
    responseData.d();
    if (isPaRes) {
      if (bl(ae()) > 0) a5(ae());
    }
    else {
      if (bl(bg()) > 0) a5(bg());
    }
    responseData.a(savedResponse.f());
    return 0;
  }
  /// <summary>
  /// CRReq layout: envelope with id and version, Merchant with password, then serialNumber; the
  /// serial number is left out when empty.
  /// </summary>
  private int buildCardRangeRequest() {
    requestBuffer.d();
    openMessage(requestBuffer, "<CRReq>");
    appendMerchant(requestBuffer);
    appendElement(requestBuffer, "serialNumber", aa());
    requestBuffer.d("</CRReq>");
    closeMessage(requestBuffer);
    return 0;
  }
  /// <summary>
  /// The browser accept header is cut to 2048 and the user agent to 256 before use. Each cut raises
  /// a 676 warning through bz instead of failing.
  /// </summary>
  private int buildEnrollmentRequest() {
    var browser = new ibp41fr(); var accept = new ibp41fr(); var userAgent = new ibp41fr();
    accept.a(am());
    userAgent.a(a4());
    ibp41iz.a(accept);
    ibp41iz.a(userAgent);
    if (accept.e() > 2048) {
      accept.b(2048);
      bz(676, "Warning: BrowserAcceptHeader truncated to 2048 characters.");
    }
    if (userAgent.e() > 256) {
      userAgent.b(256);
      bz(676, "Warning: BrowserUserAgentHeader truncated to 256 characters.");
    }
    requestBuffer.d();
    openMessage(requestBuffer, "<VEReq>");
    appendElement(requestBuffer, "pan", r());
    appendMerchant(requestBuffer);
    // Browser children are built in a separate buffer, so when all three are empty the Browser
    // element itself is left out by appendElement.
    appendElement(browser, "deviceCategory", af());
    appendElement(browser, "accept", accept.f());
    appendElement(browser, "userAgent", userAgent.f());
    appendElement(requestBuffer, "Browser", browser.f());
    // Extension XML from av is appended verbatim, with no wrapping element, just before the
    // closing tag.
    requestBuffer.d(@as());
    requestBuffer.d("</VEReq>");
    closeMessage(requestBuffer);
    return 0;
  }
  /// <summary>
  /// Builds the PAReq into payerAuthRequest. Unlike the other requests, Merchant carries name,
  /// country and url instead of the password, and a Purchase block and a CH block follow.
  /// </summary>
  private int buildPayerAuthRequest() {
    var recur = new ibp41fr(); var expiry = new ibp41fr(); var date = new ibp41fr(); var xid = new ibp41fr();
    // Expiry is the year followed by the month, so the defaults "00" and "01" give "0001".
    expiry.a(p());
    expiry.d(ag());
    // Defaults to the local clock in "yyyyMMdd HH:mm:ss" with the invariant culture. A non-empty
    // transactionDate replaces it, and parsePayerAuthResponse then compares the returned date
    // against that value.
    date.a(DateTime.Now.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture));
    if (transactionDate.e() > 0)
      date.a(transactionDate.f());
    xid.b(transactionId.f(), transactionId.e());
    payerAuthRequest.d();
    openMessage(payerAuthRequest, "<PAReq>");
    appendMerchant(payerAuthRequest, false);
    payerAuthRequest.d("<Purchase>");
    appendElement(payerAuthRequest, "xid", xid.f());
    appendElement(payerAuthRequest, "date", date.f());
    appendElement(payerAuthRequest, "amount", i());
    appendElement(payerAuthRequest, "purchAmount", ba());
    appendElement(payerAuthRequest, "currency", a9());
    appendElement(payerAuthRequest, "exponent", ad());
    appendElement(payerAuthRequest, "desc", z());
    appendElement(recur, "frequency", a7());
    appendElement(recur, "endRecur", j());
    appendElement(payerAuthRequest, "Recur", recur.f());
    appendElement(payerAuthRequest, "install", be());
    payerAuthRequest.d("</Purchase>");
    payerAuthRequest.d("<CH>");
    appendElement(payerAuthRequest, "acctID", r());
    appendElement(payerAuthRequest, "expiry", expiry.f());
    payerAuthRequest.d("</CH>");
    payerAuthRequest.d(@as());
    payerAuthRequest.d("</PAReq>");
    closeMessage(payerAuthRequest);
    return 0;
  }
  /// <summary>
  /// Always throws. Codes 536 to 541 become protocol error codes "1" to "6", with 513 sharing "5"
  /// with 540, and each builds an Error message in errorReport before throwing
  /// LibraryException(code, message).
  /// </summary>
  private int reportError(int code, String message, String detail) {
    var errorCode = new ibp41fr(); var errorMessage = new ibp41fr();
    errorReport.d();
    switch (code) {
      case 536:
        errorCode.a("1"); errorMessage.a("Root element invalid.");
        break;
      case 537:
        errorCode.a("2"); errorMessage.a("Message element not a defined message.");
        break;
      case 538:
        errorCode.a("3"); errorMessage.a("Required element missing.");
        break;
      case 539:
        errorCode.a("4"); errorMessage.a("Critical element not recognized.");
        break;
      case 513:
      case 540:
        errorCode.a("5"); errorMessage.a("Format of one or more elements is invalid according to the specification.");
        break;
      case 541:
        errorCode.a("6"); errorMessage.a("Protocol version too old.");
        break;
      // Any other code throws at once without building a report; errorReport was cleared above, so
      // callers will not post one.
      default:
        throw new LibraryException(code, errorMessage.f());
    }
    openMessage(errorReport, "<Error>");
    appendElement(errorReport, "errorCode", errorCode.f());
    appendElement(errorReport, "errorMessage", errorMessage.f());
    appendElement(errorReport, "errorDetail", detail);
    appendElement(errorReport, "vendorCode", message);
    errorReport.d("</Error>");
    closeMessage(errorReport);
    throw new LibraryException(code, message);
  }
  /// <summary>
  /// Writes the ThreeDSecure and Message openings with the current messageId, then the body's
  /// opening tag and its version element, so version is always the body's first child when one is
  /// set.
  /// </summary>
  private int openMessage(ibp41fr buffer, String body) {
    buffer.d("<ThreeDSecure>");
    buffer.d("<Message id=\"");
    buffer.d(t());
    buffer.d("\">");
    buffer.d(body);
    appendElement(buffer, "version", l());
    return 0;
  }
  private int closeMessage(ibp41fr buffer) {
    buffer.d("</Message>");
    buffer.d("</ThreeDSecure>");
    return 0;
  }
  private int appendMerchant(ibp41fr buffer) {
    return appendMerchant(buffer,true);
  }
  /// <summary>
  /// includePassword is true for CRReq and VEReq and false for PAReq, which sends name, country and
  /// url in its place.
  /// </summary>
  private int appendMerchant(ibp41fr buffer, bool includePassword) {
    var merchantId = new ibp41fr();
    merchantId.a(o());
    ibp41iz.a(merchantId);
    buffer.d("<Merchant>");
    appendElement(buffer, "acqBIN", m());
    appendElement(buffer, "merID", merchantId.f());
    if (includePassword) {
      appendElement(buffer, "password", ab());
    }
    else {
      appendElement(buffer, "name", ap());
      appendElement(buffer, "country", v());
      appendElement(buffer, "url", bc());
    }
    buffer.d("</Merchant>");
    return 0;
  }
  /// <summary>
  /// An element whose value has a bl of 0 is left out entirely. The value is written as given, so
  /// it must already be valid XML text.
  /// </summary>
  private int appendElement(ibp41fr buffer, String name, String value) {
    if (bl(value) == 0) return 0;
    buffer.a('<');
    buffer.d(name);
    buffer.a('>');
    buffer.d(value);
    buffer.d("</");
    buffer.d(name);
    buffer.d(">");
    return 0;
  }
  /// <summary>
  /// The first two failures throw 513 directly, not through reportError, so they never produce an
  /// error report. An Error element in the reply takes precedence over the expected message type.
  /// </summary>
  private int parseResponse(String expected) {
    responseData.a();
    if (responseData.e() == 0) {
      throw new LibraryException(513, "Response Packet Empty.");
    }
    if (responseData.a(0) != '<') {
      throw new LibraryException(513, "Response packet does not contain XML data.");
    }
    xml = new ibp41iz(ajo,base.x);
    xml.d();
    xml.d(true);
    xml.f(true);
    xml.q(responseData.f());
    if (xml.i("/ThreeDSecure/Message/Error/")) return parseErrorResponse();
    if (i(expected, "CRRes") == 0) return parseCardRangeResponse();
    if (i(expected, "VERes") == 0) return parseEnrollmentResponse();
    if (i(expected, "PARes") == 0) return parsePayerAuthResponse();
    throw new LibraryException(513, "Unknown or invalid response packet format.");
  }
  /// <summary>
  /// After the envelope check, a separate ibp41hb parser is fed the raw response with this object
  /// attached, which fills the fresh alm list. Extensions are checked only when that parser's a()
  /// returns true.
  /// </summary>
  private int parseCardRangeResponse() {
    j("CRRes");
    if (xml.i("/ThreeDSecure/Message/CRRes/serialNumber")) {
      xml.j("/ThreeDSecure/Message/CRRes/serialNumber");
      ak(xml.t());
    }
    var rangeParser = new ibp41hb(base.x);
    rangeParser.b();
    rangeParser.a(this);
    alm = new ibp41d();
    rangeParser.d(false);
    rangeParser.q(responseData.f());
    checkIReq("CRRes");
    if (rangeParser.a()) {
      checkExtensions("CRRes");
    }
    return 0;
  }
  private int parseEnrollmentResponse() {
    var result = 0;
    j("VERes");
    if (xml.i("/ThreeDSecure/Message/VERes/CH/enrolled")) {
      xml.j("/ThreeDSecure/Message/VERes/CH/enrolled");
      al(xml.t());
    }
    if (xml.i("/ThreeDSecure/Message/VERes/CH/acctID")) {
      xml.j("/ThreeDSecure/Message/VERes/CH/acctID");
      aa(xml.t());
    }
    if (xml.i("/ThreeDSecure/Message/VERes/url")) {
      xml.j("/ThreeDSecure/Message/VERes/url");
      i(xml.t());
    }
    // A missing value is reported as 538, and a wrong length or letter as 513.
    if (bl(u()) == 0) return reportError(538, "Missing value for CardEnrolled in VERes.", "CH.enrolled");
    if (bl(u())!=1) result = 513;
    switch (cardEnrolled.a(0)) {
      case 'N':
      case 'U':
      case 'Y':
        break;
      default:
        result = 513;
        break;
    }
    if (result!=0) return reportError(result, "Invalid value for CardEnrolled in VERes.", "CH.enrolled");
    if (cardEnrolled.a(0) == 'Y') {
      if (bl(r()) == 0) return reportError(538, "Missing acctID in VERes", "CH.acctID");
      if (bl(r())>28) return reportError(513, "CardNumber is of invalid length.", "CH.acctID");
      if (bl(w()) == 0) return reportError(538, "Missing ACSURL in VERes.", "url");
      if (a(w(),"https://",8)!=0 && a(w(),"http://",7)!=0) return reportError(513, "ACS Url has invalid format.", "url");
      if (!xml.i("/ThreeDSecure/Message/VERes/protocol")) return reportError(538, "Invalid or missing protocol type.", "protocol");
      xml.j("/ThreeDSecure/Message/VERes/protocol");
      if (i(xml.t(), "SET")!=0 && i(xml.t(), "ThreeDSecure")!=0) {
        if (bl(xml.t()) == 0) return reportError(538, "Invalid or missing protocol type.", "protocol");
      }
    }
    checkIReq("VERes");
    checkExtensions("VERes");
    return 0;
  }
  /// <summary>
  /// The XML signature is verified through aw before any field is read. Known messages from that
  /// check become error reports pointing at the failing element; any other exception is rethrown
  /// unchanged.
  /// </summary>
  private int parsePayerAuthResponse() {
    var result = 0; var start = 0; var end = 0; var detail = new ibp41fr();
    j("PARes");
    try {
      aw();
    }
    catch (LibraryException ex) {
      string msg = ex.a();
      if (i(msg, "cannot find signing certificate")==0) {
        result = reportError(538, msg, "Signature.KeyInfo");
      }
      else if (i(msg, "cannot find signature value")==0) {
        result = reportError(538, msg, "Signature.SignatureValue");
      }
      else if (i(msg, "cannot find message digest")==0) {
        result = reportError(538, msg, "Signature.SignedInfo.Reference.DigestValue");
      }
      else if (i(msg, "invalid signature")==0) {
        // For a bad signature, the detail names the current node's parent and name, joined with
        // '.'.
        detail.a(xml.v());
        detail.a('.');
        detail.d(xml.u());
        result = reportError(513, msg, detail.f());
      }
      else if (i(msg, "cannot find PARes element")==0) {
        result = reportError(538, msg, "PARes");
      }
      else throw ex;
      return result;
    }
    // The PARes element's first attribute value must have a bl of at most 128.
    if (xml.i("/ThreeDSecure/Message/PARes/")) {
      xml.j("/ThreeDSecure/Message/PARes/");
      if (bl(xml.a(0))>128) return reportError(540, "PARes Id is longer than 128 characters.", "PARes.id");
    }
    if (xml.i("/ThreeDSecure/Message/PARes/TX/time/")) {
      xml.j("/ThreeDSecure/Message/PARes/TX/time/");
      g(xml.t());
    }
    if (xml.i("/ThreeDSecure/Message/PARes/TX/status/")) {
      xml.j("/ThreeDSecure/Message/PARes/TX/status/");
      r(xml.t());
    }
    if (xml.i("/ThreeDSecure/Message/PARes/TX/cavv/")) {
      xml.j("/ThreeDSecure/Message/PARes/TX/cavv/");
      aj(xml.t());
    }
    if (xml.i("/ThreeDSecure/Message/PARes/TX/eci/")) {
      xml.j("/ThreeDSecure/Message/PARes/TX/eci/");
      ap(xml.t());
    }
    if (xml.i("/ThreeDSecure/Message/PARes/TX/cavvAlgorithm/")) {
      xml.j("/ThreeDSecure/Message/PARes/TX/cavvAlgorithm/");
      at(xml.t());
    }
    // Authentication time must match the aq layout. Its nonzero result (538 or 513) becomes the
    // reported code.
    if ((result = aq(ax())) != 0) return reportError(result,"Invalid value returned for AuthenticationTime.", "TX.time");
    if (bl(ao())==0) return reportError(538, "Missing data in response: AuthenticationStatus.", "TX.status");
    if (bl(ao())!=1) return reportError(513, "Invalid value returned for AuthenticationStatus", "TX.status");
    // Only A and Y need proof: a CAVV of e() 28, a two-digit ECI, a one-digit algorithm and a pan
    // matching the stored card number. N and U pass without further checks.
    switch (authStatus.a(0)) {
      case 'A':
      case 'Y':
        if (authCavv.e() == 0) {
          return reportError(538, "Missing data in response: AuthenticationCAVV.", "TX.cavv");
        }
        if (authCavv.e() != 28) {
          return reportError(540, "Invalid value returned for AuthenticationCAVV.", "TX.cavv");
        }
        if (bl(ac()) == 0) {
          return reportError(538, "Missing data in response: AuthenticationECI", "TX.eci");
        }
        if (authEci.e() != 2 || authEci.a(0) < '0' || authEci.a(0) > '9' || authEci.a(1) < '0' || authEci.a(1) > '9') {
          return reportError(540, "Invalid value returned for AuthenticationECI.", "TX.eci");
        }
        if (bl(q()) == 0) return reportError(538, "Missing data in response: AuthenticationCAVVAlgorithm", "TX.cavvAlgorithm");
        if (authCavvAlgorithm.e() != 1 || authCavvAlgorithm.a(0) < '0' || authCavvAlgorithm.a(0) > '9') {
          return reportError(540, "Invalid value returned for AuthenticationCAVVAlgorithm.", "TX.cavvAlgorithm");
        }
        if (xml.i("/ThreeDSecure/Message/PARes/pan")) xml.j("/ThreeDSecure/Message/PARes/pan");
        else return reportError(538, "Missing data in response: CardNumber", "pan");
        if (bl(xml.t())!=bl(r())) return reportError(540, "Mismatched data in response: CardNumber", "pan");
        // Only the last four characters are compared. For a bl of 16, start is 12 and end 16; for
        // a bl of 3, start clamps to 0 and all three are compared.
        start = bl(r()) - 4;
        if (start<0) start = 0;
        end = bl(r());
        if (!TextUtil.a(xml.t(), start,end).Equals(TextUtil.a(r(), start,end))) {
          return reportError(540, "Mismatched data in response: CardNumber", "pan");
        }
        break;
      case 'N':
        break;
      case 'U':
        break;
      default:
        return reportError(540, "Invalid value returned for AuthenticationStatus", "TX.status");
    }
    checkIReq("PARes");
    // Each echoed Merchant and Purchase value must be present (538) and must pass the stored
    // field's c (540), so these checks require the same request data that was sent.
    if (xml.i("/ThreeDSecure/Message/PARes/Merchant/acqBIN")) xml.j("/ThreeDSecure/Message/PARes/Merchant/acqBIN");
    else return reportError(538,  "Missing data in response: MerchantBankId.", "Merchant.acqBIN");
    if (!merchantBankId.c(xml.t())) return reportError(540, "Mismatched data in response: MerchantBankId.", "Merchant.acqBIN");
    if (xml.i("/ThreeDSecure/Message/PARes/Merchant/merID")) xml.j("/ThreeDSecure/Message/PARes/Merchant/merID");
    else return reportError(538, "Missing data in response: MerchantNumber.", "Merchant.merID");
    if (!merchantNumber.c(xml.t())) return reportError(540, "Mismatched data in response: MerchantNumber.", "Merchant.merID");
    if (xml.i("/ThreeDSecure/Message/PARes/Purchase/xid")) xml.j("/ThreeDSecure/Message/PARes/Purchase/xid");
    else return reportError(538, "Missing data in response: TransactionId.", "Purchase.xid");
    // detail is rebuilt from transactionId the same way buildPayerAuthRequest built xid, so the
    // comparison matches what was sent.
    detail.d();
    detail.b(transactionId.f(), transactionId.e());
    if (!detail.c(xml.t())) return reportError(540, "Mismatched data in response: TransactionId.", "Purchase.xid");
    if (xml.i("/ThreeDSecure/Message/PARes/Purchase/purchAmount")) xml.j("/ThreeDSecure/Message/PARes/Purchase/purchAmount");
    else return reportError(538, "Missing data in response: TransactionAmount.", "Purchase.purchAmount");
    if (!purchaseAmount.c(xml.t())) return reportError(540, "Mismatched data in response: TransactionAmount.", "Purchase.purchAmount");
    if (xml.i("/ThreeDSecure/Message/PARes/Purchase/currency")) xml.j("/ThreeDSecure/Message/PARes/Purchase/currency");
    else return reportError(538, "Missing data in response: CurrencyCode.", "Purchase.currency");
    if (!currencyCode.c(xml.t())) return reportError(540, "Mismatched data in response: CurrencyCode.", "Purchase.currency");
    if (xml.i("/ThreeDSecure/Message/PARes/Purchase/exponent")) xml.j("/ThreeDSecure/Message/PARes/Purchase/exponent");
    else return reportError(538, "Missing data in response: CurrencyExponent.", "Purchase.exponent");
    if (!currencyExponent.c(xml.t())) return reportError(540, "Mismatched data in response: CurrencyExponent.", "Purchase.exponent");
    if (xml.i("/ThreeDSecure/Message/PARes/Purchase/date/")) xml.j("/ThreeDSecure/Message/PARes/Purchase/date/");
    else return reportError(538, "Missing data in response: TransactionDate.", "Purchase.date");
    // aq returns 538 only for an empty value, which gets the "missing" text; every other failure
    // is reported as a format error.
    if ((result = aq(xml.t())) != 0) {
      if (result == 538) return reportError(result, "Missing data in response: date and time.", "Purchase.Date");
      else return reportError(result, "Formatting of date and time field is invalid.", "Purchase.date");
    }
    // Without a stored transactionDate the sent date came from the clock, so the returned date is
    // only format-checked.
    if (transactionDate.e() > 0) {
      if (!transactionDate.c(xml.t())) return reportError(540, "Mismatched data in response: TransactionDate", "Purchase.date");
    }
    checkExtensions("PARes");
    return 0;
  }
  /// <summary>
  /// Turns a server Error message into "Server Error Response &lt;code&gt;: &lt;message&gt; -
  /// &lt;detail&gt;", leaving out missing parts, and stores vendorCode. It throws 524 directly, so
  /// no error report is posted back.
  /// </summary>
  private int parseErrorResponse() {
    var message = new ibp41fr();
    if (xml.i("/ThreeDSecure/Message/Error/vendorCode")) {
      xml.j("/ThreeDSecure/Message/Error/vendorCode");
      ad(xml.t());
    }
    message.a("Server Error Response ");
    if (xml.i("/ThreeDSecure/Message/Error/errorCode")) {
      xml.j("/ThreeDSecure/Message/Error/errorCode");
      message.d(xml.t());
    }
    message.d(": ");
    if (xml.i("/ThreeDSecure/Message/Error/errorMessage")) {
      xml.j("/ThreeDSecure/Message/Error/errorMessage");
      message.d(xml.t());
    }
    if (xml.i("/ThreeDSecure/Message/Error/errorDetail")) {
      xml.j("/ThreeDSecure/Message/Error/errorDetail");
      if (bl(xml.t()) > 0) {
        message.d(" - ");
        message.d(xml.t());
      }
    }
    throw new LibraryException(524, message.f());
  }
  private int checkIReq(String message) {
    prepare();
    // Message names longer than 10 by bl are rejected, which keeps the built paths to the three
    // reply types.
    if (bl(message)>10) {
      throw new LibraryException(508, "Invalid variable passed to ParseIReq.");
    }
    var vendorPath = "/ThreeDSecure/Message/" + message + "/IReq/vendorCode";
    var codePath = "/ThreeDSecure/Message/" + message + "/IReq/iReqCode";
    var detailPath = "/ThreeDSecure/Message/" + message + "/IReq/iReqDetail";
    if (xml.i(vendorPath)) {
      xml.j(vendorPath);
      ad(xml.t());
      // vendorCode is stored before this check, so an over-long code is still readable after the
      // 513 is thrown.
      if (bl(ak())>256) {
        return reportError(513, "Vendor Code greater than 256 characters.", "IReq.vendorCode");
      }
    }
    else ad("");
    if (xml.i(codePath)) {
      xml.j(codePath);
      // Any iReqCode that long.Parse rejects is a format error (513). Any parsable code ends in a
      // 542 exception, so an IReq always fails the call.
      try {
        long.Parse(xml.t());
      }
      catch (Exception) {
        return reportError(513, "Invalid iReqCode in response.", "IReq.iReqCode");
      }
      var text = new ibp41fr();
      text.a(xml.t()); text.d(": ");
      // Known codes get a fixed description; for example 52 yields "52: Password required, but no
      // password was supplied." followed by the iReqDetail in brackets when it has a bl above 0.
      switch (bk(xml.t())) {
        case 50:
          text.d("Acquirer not participating in 3-D Secure.");
          break;
        case 51:
          text.d("Merchant not participating in 3-D Secure.");
          break;
        case 52:
          text.d("Password required, but no password was supplied.");
          break;
        case 53:
          text.d("Supplied password is not valid.");
          break;
        case 54:
          text.d("ISO code not valid per ISO tables.");
          break;
        case 55:
          text.d("Transaction data not valid.");
          break;
        case 56:
          text.d("PAReq was incorrectly routed.");
          break;
        case 57:
          text.d("Serial Number cannot be located.");
          break;
        case 98:
          text.d("Transient system failure.");
          break;
        case 99:
          text.d("Permanent system failure.");
          break;
        default:
          text.d("Unknown error.");
          break;
      }
      if (xml.i(detailPath)) {
        xml.j(detailPath);
        if (bl(xml.t()) > 0) {
          text.d("(");
          text.d(xml.t());
          text.d(")");
        }
      }
      throw new LibraryException(542, text.f());
    }
    return 0;
  }
  /// <summary>
  /// Walks the children of the message element by 1-based index and validates only those named
  /// Extension.
  /// </summary>
  private int checkExtensions(String message) {
    var count = 0;
    var path = "/ThreeDSecure/Message/" + message + "/";
    if (!xml.i(path)) count = 0;
    else {
      xml.j(path);
      count = xml.m();
    }
    // Child paths take the form "/ThreeDSecure/Message/PARes/[2]" for index 2 of a PARes.
    for (var index = 1; index <= count; ++index) {
      object[] parts = new object[5];
      parts[0] = "/ThreeDSecure/Message/";
      parts[1] = message;
      parts[2] = "/[";
      parts[3] = index;
      parts[4] = "]";
      path = string.Concat(parts);
      xml.j(path);
      if (i(xml.u(), "Extension") == 0) {
        if (xml.a() == 0) return reportError(538, "Missing attribute in Extension field.", "Extension.id");
        if (xml.a() == 1) {
          if (i(xml.b(0), "id") != 0) return reportError(513, "Invalid attribute in Extension field.", "Extension.id");
          if (bl(xml.a(0)) == 0) return reportError(513, "Missing id attribute in Extension field.", "Extension.id");
          return 0;
        }
        // With more than one attribute, the first must be critical and the second id. A non-empty
        // id is required, and critical "true" is refused as unsupported (539).
        if (i(xml.b(0), "critical") != 0) return reportError(513, "Invalid attribute in Extension field.", "Extension.critical");
        if (i(xml.b(1), "id") != 0) return reportError(513, "Invalid attribute in Extension field.", "Extension.id");
        if (bl(xml.a(0)) == 0 && bl(xml.a(1)) == 0) return reportError(513, "Missing id and critical attributes in Extension field.", "Extension.id, Extension.critical");
        if (bl(xml.a(1)) == 0) return reportError(513, "Missing id attribute in Extension field.", "Extension.id");
        if (i(xml.a(0), "true") == 0) return reportError(539, "Unsupported critical extension.", "Extension");
        if (i(xml.a(0), "false") != 0) return reportError(513, "Invalid critical attribute value in Extension field.", "Extension.critical");
      }
    }
    return 0;
  }
  /// <summary>
  /// Clears per-exchange traffic and vendorCode; every request entry point calls this first.
  /// </summary>
  public int bh() {
    requestData.d();
    vendorCode.d();
    responseData.d();
    return 0;
  }
  /// <summary>
  /// A value whose bl is 28 is stored as given and then passed through transactionId.b(). Longer
  /// than 20 throws 501; otherwise 20 minus bl spaces go ahead of it, so a 5-character id gets 15
  /// spaces.
  /// </summary>
  public int p(String value) {
    if (bl(value) == 28) {
      transactionId.a(value);
      transactionId.b();
      return 0;
    }
    if (bl(value)>20) {
      throw new LibraryException(501, "Invalid length. TransactionId is 20 bytes.");
    }
    transactionId.d();
    for (var index = 0; index < 20 - bl(value); ++index) {
      transactionId.a(' ');
    }
    return transactionId.d(value);
  }
  /// <summary>
  /// Validates the envelope shared by every reply: ThreeDSecure root, a Message element, the
  /// expected child, a Message id equal to messageId, and version 1.0.2 or 1.0.1. It also checks
  /// that the first child is a known message type.
  /// </summary>
  internal int j(String message) {
    var result = 0;
    var path = "";
    var text = new ibp41fr();
    xml.j("/");
    if (i(xml.u(), "ThreeDSecure") != 0) return reportError(536, "Root element is not ThreeDSecure", xml.u());
    if (xml.i("/ThreeDSecure/Message")) xml.j("/ThreeDSecure/Message");
    else return reportError(538, "Message element missing in response.", "Message");
    path = "/ThreeDSecure/Message/" + message;
    if (xml.i(path)) xml.j(path);
    else {
      // The first child's name is used as the error detail, showing which message arrived instead.
      xml.j("/ThreeDSecure/Message/[1]");
      text.a(message);
      text.d(" element missing from response.");
      return reportError(537, text.f(), xml.u());
    }
    xml.j("/ThreeDSecure/Message");
    if (xml.a() == 0) {
      return reportError(538, "Missing data in response: id attribute of Message element.", "Message.id");
    }
    // The id must be the first attribute and equal messageId. On a mismatch a non-empty received
    // id is stored through f before reporting, so messageId then holds the reply's id.
    if (i(xml.b(0), "id") != 0) result = 513;
    if (i(xml.a(0), t()) != 0) result = 513;
    if (result != 0) {
      if (bl(xml.a(0)) > 0) {
        f(xml.a(0));
      }
      return reportError(result, "Response Data Mismatch: MessageId", "Message.id");
    }
    path = "/ThreeDSecure/Message/" + message + "/version";
    if (xml.i(path)) xml.j(path);
    else return reportError(538, "Missing version number in response.", "version");
    if (bl(xml.t()) == 0) return reportError(538, "Missing version number in response.", "version");
    if (i(xml.t(), "1.0.2") != 0 && i(xml.t(), "1.0.1") != 0) {
      text.a("Incorrect version number in response: ");
      text.d(xml.t());
      return reportError(513, text.f(), "version");
    }
    // The accepted version replaces protocolVersion, so later requests use the version the peer
    // answered with.
    ai(xml.t());
    if (xml.i("/ThreeDSecure/Message/[1]"))xml.j("/ThreeDSecure/Message/[1]");
    else return reportError(513, "Missing xml under Message tag.", "Message");
    if (i(xml.u(), "CRRes") != 0 && i(xml.u(), "VERes") != 0 && i(xml.u(), "PARes") != 0 && i(xml.u(), "Error") != 0) {
      text.a("Undefined message type: ");
      text.d(xml.u());
      return reportError(537, text.f(), xml.u());
    }
    return 0;
  }
  /// <summary>
  /// Checks the "yyyyMMdd HH:mm:ss" layout: an empty value gives 538 and anything else except 17
  /// characters gives 513. Digits are required everywhere except a space at 8 and colons at 11 and
  /// 14; values are not range-checked.
  /// </summary>
  internal int aq(String value) {
    if (bl(value) == 0) {
      return 538;
    }
    if (bl(value)!=17) return 513;
    for (var index=0; index<bl(value); index++) {
      switch (value[index]) {
        case '0':
        case '1':
        case '2':
        case '3':
        case '4':
        case '5':
        case '6':
        case '7':
        case '8':
        case '9':
          switch (index) {
            case 8:
            case 11:
            case 14:
              return 513;
          }
          break;
        case ' ':
          if (index!=8) return 513;
          break;
        case ':':
          if (index != 11 && index != 14) return 513;
          break;
        default: return 513;
      }
    }
    return 0;
  }
  /// <summary>
  /// Runs the buffer's bytes through a new ibp41fy in mode px with codec.b and replaces the
  /// contents; k uses it on the PAReq.
  /// </summary>
  internal int c(ibp41fr buffer) {
    codec = new ibp41fy(ajo,base.x);
    codec.a(ibp41fy.px);
    var encoded = codec.b(buffer.c());
    buffer.d();
    buffer.a(encoded,encoded.Length);
    return 0;
  }
  /// <summary>
  /// The inverse path of c, using codec.a after buffer.b(); d(response) applies it to replies not
  /// starting with '&lt;'.
  /// </summary>
  internal int d(ibp41fr buffer) {
    buffer.b();
    codec = new ibp41fy(ajo,base.x);
    codec.a(ibp41fy.px);
    var decoded = codec.a(buffer.c());
    buffer.d();
    buffer.a(decoded);
    return 0;
  }
  private void prepare() {}
  private void setPostData(String data, int length) { d(TextUtil.e(data)); }
  /// <summary>
  /// These helpers forward raw bytes or strings to ajo only when it is set; the string overloads
  /// convert through TextUtil.e and ignore length.
  /// </summary>
  internal void c(byte[] data) { if (ajo != null) ajo.a(data); }
  internal void b(byte[] data) { if (ajo != null) ajo.b(data); }
  internal void d(String data, int length) { if (ajo != null) ajo.a(TextUtil.e(data)); }
  internal void c(String data, int length) { if (ajo != null) ajo.b(TextUtil.e(data)); }
  internal void a(String first, String second, String third) { if (ajo != null) ajo.a(first, second, third); }

  /// <summary>
  /// Verifies the PARes signature against acsCertificates and stores the signer through the ref
  /// argument. aln is passed so expiration can be ignored.
  /// </summary>
  internal int aw() {
    ibp41cw.a(xml, acsCertificates, ref signerCertificate, aln);
    return 0;
  }

  /// <summary>
  /// IgnoreCertExpiration is handled locally with "True"/"False" reads, and the Firewall settings
  /// read or write kc. A write returns ibp41d4.hx, except IgnoreCertExpiration, which returns an
  /// empty string; any other name is passed to the base.
  /// </summary>
  protected internal override String cw(ConfigSetting setting) {
    if (!setting.a("IgnoreCertExpiration")) {
      if (!setting.a()) return aln ? "True" : "False";
      aln = setting.d();
      return "";
    }
    if (!setting.a("FirewallAutoDetect")) {
      if (!setting.a()) return kc.h() ? "True" : "False";
      kc.b(setting.d());
      return ibp41d4.hx;
    }
    if (!setting.a("FirewallHost")) {
      if (!setting.a()) return kc.b();
      kc.a(setting.f());
      return ibp41d4.hx;
    }
    if (!setting.a("FirewallPort")) {
      if (!setting.a()) return "" + kc.c();
      kc.a(setting.b());
      return ibp41d4.hx;
    }
    if (!setting.a("FirewallType")) {
      if (!setting.a()) return "" + kc.e();
      kc.b(setting.b());
      return ibp41d4.hx;
    }
    if (!setting.a("FirewallUser")) {
      if (!setting.a()) return kc.d();
      kc.d(setting.f());
      return ibp41d4.hx;
    }
    if (!setting.a("FirewallPassword")) {
      if (!setting.a()) return kc.g();
      kc.b(setting.f());
      return ibp41d4.hx;
    }
    return base.cw(setting);
  }
}
}
