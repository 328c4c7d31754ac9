using System;
using nsoftware.core.j2cs;

namespace nsoftware.core {
  
  
  /// <summary>
  /// IBizPay class for communication with the Internet payment service.
  /// </summary>

  internal class ibp41hj : ibp41br
  {
    private IMessageSecureEvents owner;
    private string invoiceNumber = "";
    private string merchantLogin = "";
    private string merchantPassword = "";
    private string merchantAlias = "";
    private string transactionAmount = "";
    private string transactionDesc = "";
    private string transactionId = "";
    private int gateway = 0;
    private int transactionType = 0;
    private string gatewayUrl = "";
    private string unusedSetting = ibp41d4.hx;
    private string timeZone = ibp41d4.hx;
    private string authCode = ibp41d4.hx;
    private bool testMode = false;
    private string customerProfileFromOrderInd = ibp41d4.hx;
    private string originalTransactionId = "";
    private bool useGatewayId = false;
    private bool validateCardNumber = true;
    private string rawResponse = "";
    private string currencyCode = ibp41d4.hx;
    private string currencyExponent = ibp41d4.hx;
    private string terminalId = ibp41d4.hx;
    private bool protxUseAbort = true;
    private string issueNumber = ibp41d4.hx;
    private string startMonth = ibp41d4.hx;
    private string startYear = ibp41d4.hx;
    private ibp41ac card = new ibp41ac();

    public ibp41hj(object A_0, object A_1) : base(A_0, A_1) {
      kt = true;
      if (A_0 is IMessageSecureEvents) {
        owner = (IMessageSecureEvents) A_0;
      }
    }

    public ibp41ac z() {
      return card;
    }

    public void a(ibp41ac value) {
      card = value;
    }

    public string q() {
      return invoiceNumber;
    }

    public string m() {
      return merchantLogin;
    }

    public string v() {
      return merchantPassword;
    }

    public string ad() {
      return transactionAmount;
    }

    public string aa() {
      return transactionDesc;
    }

    public string t() {
      return transactionId;
    }

    public int ac() {
      return gateway;
    }

    public int w() {
      return transactionType;
    }

    public override string bl() {
      return gatewayUrl;
    }

    public string af() {
      return originalTransactionId;
    }

    public void n(string value) {
      invoiceNumber = value;
    }

    public void g(string value) {
      merchantLogin = value;
    }

    public void m(string value) {
      merchantPassword = value;
    }

    public void o(string value) {
      transactionAmount = value;
    }

    public void i(string value) {
      transactionDesc = value;
    }

    public void j(string value) {
      transactionId = value;
    }

    public void q(string value) {
      gatewayUrl = value;
    }

    public void h(string value) {
      originalTransactionId = value;
    }

    public void g(int value) {
      if (!(value >= 0 && value < 68)) {
        string message = "Invalid Gateway (Please see help file for valid values).";
        throw new LibraryException(503, message);
      }

      az("");
      a1("application/x-www-form-urlencoded");
      if (value == 2)
        throw new LibraryException(503, "This gateway is no longer in service. Please use gwTransFirst (50) instead.");
      if (value == 11)
        throw new LibraryException(503, "This gateway is no longer in service. PayReady merchants have been switched to gwAuthorizeNet (1) accounts.");
      switch (value) {
        case 7:
        case 5:
        case 15:
          throw new LibraryException(503, "This gateway is no longer in service.");
      }
      gateway = value;
      r();
      if (value == 0)
        q("");
      else
        q(ibp41fq.a[value].b);
    }

    public void d(int value) {
      if (!(value < 0 ? false : value < 7))
      {
        string message = "Invalid Transaction Type (Please see help file for valid values).";
        throw new LibraryException(503, message);
      }

      transactionType = value;
    }

    public void ag() {
      d(0);
      o();
    }

    public void p() {
      d(1);
      o();
    }

    public void u() {
      d(6);
      o();
    }

    public void p(string approvalCode) {
      f(approvalCode);
      if (gateway == 20 && agd.IndexOf((object) "authamount") == -1)
        d("authamount", ad());

      RunWithApprovalCode(5, "", ad(), true);
    }

    public void c(string originalId, string amount) {
      try {
        switch (gateway) {
          case 10: {
            RunTransaction(3, originalId, amount);
            r();
            break;
          }
          case 20: {
            if (agd.IndexOf((object) "authamount") == -1)
              d("authamount", amount);

            if (ah().Length == 0)
              throw new LibraryException(593, "The Innovative gateway requires an AuthCode for credits.");
            RunTransaction(3, originalId, amount);
            break;
          }
          case 21:
          case 37:
          case 55: {
            card = null;
            agc = null;
            i("");
            q(ibp41fq.a[ac()].g[3]);
            RunTransaction(3, originalId, amount);
            break;
          }
          case 24: {
            int index = agd.IndexOf((object) "DbCr");
            if (index == -1)
              d("DbCr", "C");
            else {
              ((ibp41gz) agd.d(index)).a("C");
            }

            RunTransaction(2, originalId, "");
            break;
          }
          case 25: {
            if (originalId.Length == 0) {
              ibp41fq.a[ac()].g[3] = "credit2";
            }
            else {
              card = null;
              agc = null;
              agd.Clear();
            }

            try {
              RunTransaction(3, originalId, amount);
            }
            finally {
              ibp41fq.a[ac()].g[3] = "credit";
              r();
            }

            break;
          }
          case 38:
          case 67: {
            if (originalId.Length > 0) {
              if (ah().Length == 0)
                throw new LibraryException(511, "You must set an ApprovalCode for Protx credit transactions.");
              d("RelatedTXAuthNo", ah());
              d("RelatedVPSTxID", originalId);
              if (agd.IndexOf((object) "RelatedSecurityKey") == -1)
                throw new LibraryException(511, "'RelatedSecurityKey' Special Field must be set.");
              if (agd.IndexOf((object) "RelatedVendorTXCode") == -1)
                throw new LibraryException(511, "'RelatedVendorTXCode' Special Field must be set. (InvoiceNumber)");
              ibp41fq.a[ac()].g[3] = "REFUND";
              RunWithApprovalCode(3, "", amount, false);
              r();
            }
            else {
              ibp41fq.a[ac()].g[3] = "DIRECTREFUND";
              RunWithApprovalCode(3, "", amount, false);
            }

            break;
          }
          case 50: {
            q("https://epaysecure.transfirst.com/eLink/creditpd.asp");
            n("");
            try {
              RunTransaction(3, originalId, amount);
            }
            finally {
              g(50);
            }
            break;
          }
          case 58: {
            card = null;
            agc = null;
            RunTransaction(3, originalId, amount);
            break;
          }
          default: {
            RunTransaction(3, originalId, amount);
            break;
          }
        }
      }
      finally {
        if (card == null)
          card = new ibp41ac();
        if (agc == null)
          agc = new ibp41ki();
      }

    }

    public void e(string originalId) {
      try {
        if (agd == null)
          agd = new nsoftware.core.j2cs.ibp41d();
        switch (gateway) {
          case 21:
          case 37:
          case 55: {
            card = null;
            if (agc != null) {
              agc.k("");
              agc.m("");
              agc.i("");
              agc.a("");
              agc.j("");
            }

            i("");
            q(ibp41fq.a[ac()].g[4]);
            RunTransaction(4, originalId, "");
            break;
          }
          case 20: {
            if (agd.IndexOf((object) "authamount") == -1)
              d("authamount", ad());

            if (ah().Length == 0)
              throw new LibraryException(593, "The Innovative gateway requires an AuthCode for voids.");
            RunTransaction(4, originalId, ad());
            r();
            break;
          }
          case 14:
          case 30:
          case 40:
          case 42:
          case 43:
          case 51:
          case 63:
          case 65: {
            RunTransaction(4, originalId, ad());
            break;
          }
          case 36: {
            j(originalId);
            RunTransaction(4, "", "");
            agd.b(agd.a());
            break;
          }
          case 38:
          case 67: {
            j("");
            if (agd.IndexOf((object) "SecurityKey") == -1)
              throw new LibraryException(511, "'SecurityKey' Special Field must be set.");
            RunWithApprovalCode(4, originalId, "", true);
            r();
            break;
          }
          case 44:
          case 45: {
            int index = agd.IndexOf((object) "pg_avs_method");
            if (index != -1)
              agd.a(index);

            card = null;
            agc = null;
            n("");
            RunWithApprovalCode(4, originalId, "", true);
            break;
          }
          case 50: {
            card = null;
            agc = null;
            n("");
            o("");
            i("");
            q("https://epaysecure.transfirst.com/eLink/voidpd.asp");
            try {
              RunTransaction(4, originalId, "");
            }
            finally {
              g(50);
            }
            break;
          }
          case 25: {
            card = null;
            agc = null;
            agd.Clear();
            RunTransaction(4, originalId, "");
            r();
            break;
          }
          case 58: {
            card = null;
            agc = null;
            o("");
            i("");
            RunTransaction(4, originalId, "");
            break;
          }
          default: {
            RunTransaction(4, originalId, "");
            break;
          }
        }
      }
      finally {
        if (card == null)
          card = new ibp41ac();
        if (agc == null)
          agc = new ibp41ki();
      }

    }

    public void b(string originalId, string amount) {
      try {
        switch (gateway) {
          case 14: {
            card = null;
            agc = null;
            i("");
            n("");
            RunTransaction(2, originalId, amount);
            break;
          }
          case 20: {
            if (agd.IndexOf((object) "authamount") == -1)
              d("authamount", amount);

            RunWithApprovalCode(2, originalId, amount, true);
            r();
            break;
          }
          case 25: {
            card = null;
            agc = null;
            agd.Clear();
            RunTransaction(2, originalId, amount);
            r();
            break;
          }
          case 38:
          case 67: {
            j("");
            if (agd.IndexOf((object) "SecurityKey") == -1)
              throw new LibraryException(511, "'SecurityKey' Special Field must be set.");
            RunWithApprovalCode(2, originalId, amount, true);
            r();
            break;
          }
          case 40: {
            d("postonly", originalId);
            RunTransaction(2, "", amount);
            r();
            break;
          }
          case 44:
          case 45: {
            int index = agd.IndexOf((object) "pg_avs_method");
            if (index != -1)
              agd.a(index);

            card = null;
            agc = null;
            n("");
            RunWithApprovalCode(2, originalId, "", true);
            r();
            break;
          }
          case 50: {
            card = null;
            agc = null;
            n("");
            i("");
            q("https://epaysecure.transfirst.com/eLink/settlePD.asp");
            d("SettlementAmount", amount);
            try {
              RunTransaction(2, originalId, "");
            }
            finally {
              g(50);
            }
            break;
          }
          default: {
            RunTransaction(2, originalId, amount);
            break;
          }
        }
      }
      finally {
        if (card == null)
          card = new ibp41ac();
        if (agc == null)
          agc = new ibp41ki();
      }

    }

    private void RunWithApprovalCode(int type, string originalId, string amount, bool requireApprovalCode) {
      if (requireApprovalCode && authCode.Length == 0) {
        throw new LibraryException(593, "This gateway requires the ApprovalCode from the original transaction in the AuthCode property.");
      }

      if (!requireApprovalCode)
        f("");

      try {
        RunTransaction(type, originalId, amount);
      }
      finally {
        f("");
      }

    }

    private void RunTransaction(int type, string originalId, string amount) {
      d(type);
      h(originalId);
      o(amount);
      if (ibp41fq.a[ac()].c[26].Equals(ibp41fq.a[ac()].c[22]))
        j("");

      o();
      h("");
    }

    public void o() {
      ((ibp41d4) this).u = null;
      if (gateway == 0) {
        string message = "Must specify gateway";
        throw new LibraryException(510, message);
      }

      f(w());
      am();
      i(0);
      string referer = bk();
      e(2);
      h(0);
      ba(referer);
      if (base.h.Length == 0)
        BuildRequest();

      PrepareGatewayFields();
      o(0);
      if (ac() == 28)
        o(1);

      if (ac() == 41)
        o(1);

      a4(bl());
      base.a(0L);
      b0().Clear();
      if (base.h.Length > 0)
        d(TextUtil.f(base.h));

      try {
        if (ac() == 29 || ac() == 44 || ac() == 45 || ac() == 47 || ac() == 48 || ac() == 52 || ac() == 59 || ac() == 46 || ac() == 60 || ac() == 10) {
          n(2);
        }
        else if (ac() == 30 || ac() == 42 || ac() == 43 || ac() == 51) {
          string host = bl();
          int start = host.IndexOf("://");
          start = start < 0 ? 0 : start + 3;
          int colon = host.LastIndexOf(":");
          if (colon < start)
            colon = -1;
          int port = colon == -1 ? 1129 : int.Parse(TextUtil.a(host, colon + 1));
          host = TextUtil.a(host, start, colon == -1 ? host.Length : colon);
          ob = 2;
          od = 1;
          u(1);
          g(ibp41d4.b);
          f(host, port);
          try {
            e(bz());
          }
          catch (LibraryException connectError) {
            ((ibp41gf) this).j(false);
            throw connectError;
          }

          b8();
        }
        else if (base.h.Length > 0) {
          d(TextUtil.f(base.h));
          n(2);
        }
        else
          @as();
      }
      catch (LibraryException error) {
        base.c.aia = TextUtil.a(bn());
        if (ac() == 29 || ac() == 46)
          bm(bn());

        throw error;
      }

      base.c.aia = TextUtil.a(bn());
      bm(bn());
    }

    protected internal override string cw(ConfigSetting setting) {
      if (setting.a("Referer")) {
        if (setting.a())
          return bk();
        ba(setting.c());
        return ibp41d4.hx;
      }
      else if (setting.a("CustomerProfileFromOrderInd")) {
        if (setting.a())
          return customerProfileFromOrderInd;
        customerProfileFromOrderInd = setting.c();
        return ibp41d4.hx;
      }
      else if (setting.a("MerchantAlias")) {
        if (setting.a())
          return y();
        l(setting.c());
        return ibp41d4.hx;
      }
      else if (setting.a("TimeZone")) {
        if (setting.a())
          return n();
        k(setting.c());
        return ibp41d4.hx;
      }
      else if (setting.a("ValidateCardNumber")) {
        if (setting.a())
          return validateCardNumber ? "True" : "False";
        validateCardNumber = setting.d();
        return ibp41d4.hx;
      }
      else if (setting.a("GoEMerchantUseGatewayId")) {
        if (setting.a())
          return useGatewayId ? "True" : "False";
        useGatewayId = setting.d();
        return ibp41d4.hx;
      }
      else if (setting.a("CurrencyCode")) {
        if (setting.a())
          return currencyCode;
        currencyCode = setting.c();
        return ibp41d4.hx;
      }
      else if (setting.a("CurrencyExponent")) {
        if (setting.a())
          return currencyExponent;
        currencyExponent = setting.c();
        return ibp41d4.hx;
      }
      else if (setting.a("IssueNumber")) {
        if (setting.a())
          return issueNumber;
        issueNumber = setting.c();
        return ibp41d4.hx;
      }
      else if (setting.a("StartMonth")) {
        if (setting.a())
          return startMonth;
        startMonth = setting.c();
        return ibp41d4.hx;
      }
      else if (setting.a("StartYear")) {
        if (setting.a())
          return startYear;
        startYear = setting.c();
        return ibp41d4.hx;
      }
      else if (setting.a("TerminalId")) {
        if (setting.a())
          return terminalId;
        terminalId = setting.c();
        return ibp41d4.hx;
      }
      else if (setting.a("EFSNetCreditMode")) {
        bool isCredit = ibp41fq.a[36].g[3].Equals("CreditCardCredit");
        if (setting.a())
          return isCredit ? "Credit" : "Refund";
        if (TextUtil.b(setting.c(), "Credit"))
          ibp41fq.a[36].g[3] = "CreditCardCredit";
        else if (TextUtil.b(setting.c(), "Refund"))
          ibp41fq.a[36].g[3] = "CreditCardRefund";
        else
          throw new LibraryException(202, "Unknown config setting.");

        return "";
      }
      else if (setting.a("ProtxUseDirectRefund")) {
        throw new LibraryException(593, "This setting has been depreciated. Call Credit() with an empty TransactionId for direct refunds with the Protx gateway.");
      }
      else if (setting.a("ProtxUseAbort")) {
        if (setting.a())
          return protxUseAbort ? "True" : "False";
        protxUseAbort = setting.d();
        ibp41fq.a[ac()].g[4] = protxUseAbort ? "ABORT" : "VOID";
        return "";
      }
      else if (setting.a("ParseResponse")) {
        bm(TextUtil.e(setting.c()));
        return ibp41d4.hx;
      }
      else
        return base.cw(setting);
    }

    public string ah() {
      return authCode;
    }

    public void f(string value) {
      authCode = value;
    }

    public string n() {
      return timeZone;
    }

    public void k(string value) {
      timeZone = value;
    }

    public bool ab() {
      return testMode;
    }

    public void a(bool value) {
      if (value && ibp41fq.a[ac()].c[27].Equals("NULL"))
        throw new LibraryException(202, "This gateway does not support TestMode.");

      testMode = value;
    }

    public string y() {
      return merchantAlias;
    }

    public void l(string value) {
      merchantAlias = value;
    }

    public void ae() {
      base.h = ibp41d4.hx;
      g(0);
      e(2);
      i(0);
      agd.Clear();
      am();
      card = new ibp41ac();
      agc = new ibp41ki();
      n(ibp41d4.hx);
      g(ibp41d4.hx);
      m(ibp41d4.hx);
      o(ibp41d4.hx);
      i(ibp41d4.hx);
      d(0);
      j(ibp41d4.hx);
      age = ibp41d4.b;
      ba(ibp41d4.hx);
      merchantAlias = ibp41d4.hx;
      useGatewayId = false;
      currencyCode = ibp41d4.hx;
      currencyExponent = ibp41d4.hx;
      terminalId = ibp41d4.hx;
      issueNumber = ibp41d4.hx;
      startMonth = ibp41d4.hx;
      startYear = ibp41d4.hx;
    }

    public void r() {
      if (agd == null)
        agd = new nsoftware.core.j2cs.ibp41d();
      else
        agd.Clear();

      if (gateway > 0 && gateway < 68) {
        for (int index = 0; index < ibp41fq.a[gateway].f * 2; index += 2) {
          if (index > 20)
            throw new LibraryException(503, "Internal error indexing special fields.");
          d(ibp41fq.a[gateway].e[index], ibp41fq.a[gateway].e[index + 1]);
        }
      }

    }

    private void BuildRequest() {
      switch (ac()) {
        case 27:
          BuildClearCommerceRequest();
          break;
        case 29:
          BuildOrbitalRequest();
          break;
        case 30:
        case 42:
        case 43:
        case 51:
          BuildLinkPointRequest();
          break;
        case 47:
          BuildEwayRequest();
          break;
        case 48:
          BuildGoEMerchantRequest();
          break;
        case 52:
          l();
          break;
        case 59:
          BuildSecPayRequest();
          break;
        case 46:
          BuildCyberSourceRequest();
          break;
        default: {
          nsoftware.core.j2cs.ibp41a buffer = new nsoftware.core.j2cs.ibp41a();
          for (int index = 0; index < agd.c(); index++) {
            ibp41gz field = (ibp41gz) agd.d(index);
            f(field.c(), field.a());
          }

          for (int index = 0; index < 28; index++) {
            string[] names = ibp41fq.a[ac()].c;
            if (TextUtil.b(names[index], "NULL") || (FieldValueOrEmpty(index).Length <= 0 && ac() != 49))
              continue;

            buffer.b(0);
            switch (index) {
              case 0: {
                if (card == null) {
                  break;
                }

                if (gateway == 8 || gateway == 53) {
                  f(names[index], MonthNames[card.a()]);
                }
                else if (TextUtil.b(names[1], "NULL")) {
                  buffer.a(FieldValueOrEmpty(0));
                  if (gateway == 39)
                    buffer.a("/");

                  buffer.a(FieldValueOrEmpty(1));
                  f(names[index], buffer.b());
                }
                else {
                  f(names[index], FieldValueOrEmpty(index));
                }

                break;
              }
              case 1: {
                if (card == null) {
                  break;
                }

                string year = "";
                if (gateway == 8 || gateway == 19 || gateway == 32 || gateway == 40 || gateway == 53 || gateway == 54 || gateway == 44 || gateway == 45) {
                  year = "20";
                }

                year += FieldValueOrEmpty(1);
                f(names[index], year);
                break;
              }
              case 20: {
                string[] types = ibp41fq.a[ac()].g;
                if (TextUtil.b(types[w()], "NULL")) {
                  string message = "Invalid transaction type for this Gateway. Please see help file.";
                  throw new LibraryException(511, message);
                }

                f(names[index], types[w()]);
                break;
              }
              case 21: {
                if (card == null) {
                  break;
                }

                string[] cardTypes = ibp41fq.a[ac()].h;
                if (TextUtil.b(cardTypes[card.d()], "NULL")) {
                  string message = "Invalid credit card type for this Gateway. Please see help file.";
                  throw new LibraryException(511, message);
                }

                f(names[index], cardTypes[card.d()]);
                break;
              }
              default: {
                f(names[index], FieldValueOrEmpty(index));
                break;
              }
            }
          }

          break;
        }
      }
    }

    private void BuildClearCommerceRequest() {
      string header = "<EngineDocList><DocVersion>1.0</DocVersion><EngineDoc><ContentType>OrderFormDoc</ContentType><User><Name>~16~</Name><Password>~17~</Password><Alias>~Alias~</Alias></User><Instructions><Pipeline>Payment</Pipeline></Instructions><OrderFormDoc><Mode>~mode~</Mode>";
      string authBody = "<Consumer><Email>~7~</Email><PaymentMech><CreditCard><Number>~2~</Number><Expires DataType=\"ExpirationDate\" Locale=\"840\">~0~/~1~</Expires><Cvv2Val>~3~</Cvv2Val><Cvv2Indicator>~23~</Cvv2Indicator></CreditCard></PaymentMech><BillTo><Location><TelVoice>~12~</TelVoice><TelFax>~8~</TelFax><Address><Name>~9~ ~10~</Name><Street1>~4~</Street1><Street2/><City>~5~</City><StateProv>~13~</StateProv><PostalCode>~14~</PostalCode><Country>~6~</Country><Company/></Address></Location></BillTo></Consumer><Transaction><Type>~20~</Type><CurrentTotals><Totals><Total DataType=\"Money\" Currency=\"840\">~18~</Total></Totals></CurrentTotals><ChargeDesc1>~19~</ChargeDesc1></Transaction>";
      string voidBody = "<Transaction><Type>Void</Type></Transaction>";
      string settleBody = "<Transaction><Type>~20~</Type><CurrentTotals><Totals><Total DataType=\"Money\" Currency=\"840\">~18~</Total></Totals></CurrentTotals></Transaction>";
      string footer = "</OrderFormDoc></EngineDoc></EngineDocList>";
      nsoftware.core.j2cs.ibp41a request = new nsoftware.core.j2cs.ibp41a();
      request.a(header);
      switch (w()) {
        case 0:
        case 1:
        {
          request.a("<Id>~22~</Id>");
          request.a(authBody);
          break;
        }
        case 2:
        case 3:
        {
          request.a("<Id>~26~</Id>");
          request.a(settleBody);
          break;
        }
        case 4:
        {
          request.a("<Id>~26~</Id>");
          request.a(voidBody);
          break;
        }
        default:
        {
          string message = "Invalid transaction type for this Gateway. Please see help file.";
          throw new LibraryException(511, message);
        }
      }

      request.a(footer);
      ReplaceFieldTokens(request);
      ReplaceToken(request, "mode", FieldValueOrEmpty(27));
      ReplaceToken(request, "Alias", merchantAlias.ToString());
      f("CLRCMRC_XML", request.b());
    }

    private void BuildOrbitalRequest() {
      string expiration = (card.a() < 10 ? "0" : "") + card.a() + (card.b() < 10 ? "0" : "") + card.b();
      string eci = "";
      string cavv = "";
      string xid = "";
      string aav = "";
      for (int index = 0; agd != null && index < agd.c(); index++) {
        ibp41gz field = (ibp41gz) agd.d(index);
        if (field.c().Equals("AuthenticationECIInd"))
          eci = field.a();
        else if (field.c().Equals("CAVV"))
          cavv = field.a();
        else if (field.c().Equals("XID"))
          xid = field.a();
        else if (field.c().Equals("AAV"))
          aav = field.a();
      }

      if (currencyCode.Length == 0)
        currencyCode = "840";

      if (currencyExponent.Length == 0)
        currencyExponent = "2";

      if (terminalId.Length == 0)
        terminalId = "001";

      nsoftware.core.j2cs.ibp41a request = new nsoftware.core.j2cs.ibp41a();
      request.a("<?xml version=\"1.0\" encoding=\"UTF-8\" ?>");
      request.a("<Request>");
      if (w() == 2) {
        request.a("<MarkForCapture>");
        a(request, FieldName(15), FieldValueOrEmpty(15), true);
        a(request, FieldName(18), FieldValueOrEmpty(18), false);
        a(request, FieldName(17), FieldValueOrEmpty(17), true);
        a(request, FieldName(16), FieldValueOrEmpty(16), true);
        a(request, "TerminalID", terminalId, true);
        a(request, FieldName(22), FieldValueOrEmpty(22), true);
        request.a("</MarkForCapture>");
      }
      else if (w() == 4) {
        request.a("<Reversal>");
        a(request, FieldName(22), FieldValueOrEmpty(22), true);
        a(request, FieldName(15), FieldValueOrEmpty(15), true);
        a(request, FieldName(17), FieldValueOrEmpty(17), true);
        a(request, FieldName(16), FieldValueOrEmpty(16), true);
        a(request, "TerminalID", terminalId, true);
        request.a("</Reversal>");
      }
      else {
        request.a("<NewOrder>");
        b(request, "IndustryType", "EC");
        b(request, FieldName(20), ibp41fq.a[ac()].g[w()]);
        a(request, FieldName(17), FieldValueOrEmpty(17), true);
        a(request, FieldName(16), FieldValueOrEmpty(16), true);
        a(request, "TerminalID", terminalId, true);
        b(request, FieldName(2), FieldValueOrEmpty(2));
        b(request, FieldName(0), expiration);
        b(request, "CurrencyCode", currencyCode);
        b(request, "CurrencyExponent", currencyExponent);
        b(request, FieldName(23), FieldValueOrEmpty(23));
        b(request, FieldName(3), FieldValueOrEmpty(3));
        b(request, FieldName(14), FieldValueOrEmpty(14));
        b(request, FieldName(4), FieldValueOrEmpty(4));
        b(request, FieldName(5), FieldValueOrEmpty(5));
        b(request, FieldName(13), FieldValueOrEmpty(13));
        b(request, FieldName(12), FieldValueOrEmpty(12));
        b(request, FieldName(24), FieldValueOrEmpty(24));
        b(request, FieldName(6), FieldValueOrEmpty(6));
        b(request, "CustomerProfileFromOrderInd", customerProfileFromOrderInd.Length > 0 ? customerProfileFromOrderInd : "Empty");
        b(request, FieldName(10), FieldValueOrEmpty(10));
        b(request, "AuthenticationECIInd", eci);
        b(request, "CAVV", cavv);
        b(request, "XID", xid);
        b(request, FieldName(25), FieldValueOrEmpty(25));
        a(request, FieldName(15), FieldValueOrEmpty(15), true);
        b(request, FieldName(18), FieldValueOrEmpty(18));
        b(request, FieldName(19), FieldValueOrEmpty(19));
        b(request, "AAV", aav);
        request.a("</NewOrder>");
      }

      request.a("</Request>");
      string headers = "Content-Transfer-Encoding: text\r\nMIME-Version: 1.0\r\nRequest-Number: 1\r\nDocument-Type: Request\r\nInterface-Version: IBiz E-Payment Integrator V3.3";
      az(headers);
      a1("application/PTI40");
      d(TextUtil.f(request.b()));
    }

    private void BuildLinkPointRequest() {
      string template = "<order>\n  <merchantinfo>\n    <!-- Replace with your STORE NUMBER or STORENAME-->\n    <configfile>~16~</configfile>\n  </merchantinfo>\n  <orderoptions>\n    <ordertype>~20~</ordertype>\n    ~TESTMODE~  </orderoptions>\n  <payment>\n    <chargetotal>~18~</chargetotal>\n  </payment>\n  <creditcard>\n    <cardnumber>~2~</cardnumber>\n    <cardexpmonth>~0~</cardexpmonth>\n    <cardexpyear>~1~</cardexpyear>\n    <!-- CVM is the three-digit security code usually found on the signature line on the back of the card -->\n    ~CVV2DATA~  </creditcard>\n  <billing>\n    <!-- Required for Address Verification -->\n    <addrnum>~ADDRNUM~</addrnum>\n    <zip>~14~</zip>\n    <!-- Billing name and address et al. --> \n    <name>~9~ ~11~</name> \n    <address1>~4~</address1> \n    <city>~5~</city> \n    <state>~13~</state> \n    <country>~6~</country> \n    <phone>~12~</phone> \n    <fax>~8~</fax> \n    <email>~7~</email> \n  </billing>\n  <transactiondetails> \n    <!-- Must be a valid order ID from a prior Sale or PostAuth --> \n    <oid>~26~</oid> \n    <!-- The reference number given over the phone --> \n    <reference_number>~25~</reference_number> \n  </transactiondetails> \n  <notes>\n    <comments>~19~</comments>\n  </notes>\n</order>";
      nsoftware.core.j2cs.ibp41a request = new nsoftware.core.j2cs.ibp41a();
      nsoftware.core.j2cs.ibp41a addressNumber = new nsoftware.core.j2cs.ibp41a();
      nsoftware.core.j2cs.ibp41a cvvData = new nsoftware.core.j2cs.ibp41a();
      nsoftware.core.j2cs.ibp41a testModeData = new nsoftware.core.j2cs.ibp41a();
      if (IsNumeric(agc.b())) {
        int number = int.Parse(agc.b());
        if (number != 0)
          addressNumber.a((object) number);
      }

      if (!(card == null || card.h().Equals(""))) {
        cvvData.a("<cvmvalue>");
        cvvData.a(FieldValueOrEmpty(3));
        cvvData.a("</cvmvalue><cvmindicator>");
        cvvData.a(FieldValueOrEmpty(23));
        cvvData.a("</cvmindicator>");
      }

      if (testMode) {
        b(testModeData, "result", FieldValueOrEmpty(27));
        testModeData.a("\n");
      }

      request.a(template);
      ReplaceFieldTokens(request);
      ReplaceToken(request, "CVV2DATA", cvvData.b());
      ReplaceToken(request, "ADDRNUM", addressNumber.b());
      ReplaceToken(request, "TESTMODE", testModeData.b());
      a1("application/url-encoded");
      d(TextUtil.f(request.b()));
    }

    private void BuildEwayRequest() {
      nsoftware.core.j2cs.ibp41a request = new nsoftware.core.j2cs.ibp41a();
      request.a("<ewaygateway>");
      a(request, FieldName(16), FieldValueOrEmpty(16), true);
      a(request, FieldName(18), FieldValueOrEmpty(18), true);
      b(request, FieldName(9), FieldValueOrEmpty(9));
      b(request, FieldName(11), FieldValueOrEmpty(11));
      b(request, FieldName(7), FieldValueOrEmpty(7));
      b(request, FieldName(4), FieldValueOrEmpty(4));
      b(request, FieldName(14), FieldValueOrEmpty(14));
      b(request, FieldName(15), FieldValueOrEmpty(15));
      b(request, FieldName(19), FieldValueOrEmpty(19));
      a(request, FieldName(24), FieldValueOrEmpty(24), true);
      a(request, FieldName(2), FieldValueOrEmpty(2), true);
      a(request, FieldName(0), FieldValueOrEmpty(0), true);
      a(request, FieldName(1), FieldValueOrEmpty(1), true);
      a(request, FieldName(22), FieldValueOrEmpty(22), true);
      request.a("<ewayOption1></ewayOption1>");
      request.a("<ewayOption2></ewayOption2>");
      request.a("<ewayOption3></ewayOption3>");
      b(request, FieldName(3), FieldValueOrEmpty(3));
      request.a("</ewaygateway>");
      a1("application/url-encoded");
      string url = "https://www.eway.com.au/gateway";
      if (FieldName(3).Length > 0)
        url += "_cvn";

      if (ab())
        url += "/xmltest/TestPage.asp";
      else if (w() == 1)
        url += "/xmlstored.asp";
      else
        url += "/xmlpayment.asp";

      a4(url);
      d(TextUtil.f(request.b()));
    }

    private void BuildGoEMerchantRequest() {
      string header = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n<TRANSACTION>\n  <FIELDS>\n    <FIELD KEY=\"merchant\">~16~</FIELD>\n";
      string saleFields = "    <FIELD KEY=\"password\">~17~</FIELD>\n    <FIELD KEY=\"operation_type\">~TRANSTYPE~</FIELD>\n    <FIELD KEY=\"order_id\">~15~</FIELD>\n    <FIELD KEY=\"total\">~18~</FIELD>\n    <FIELD KEY=\"card_name\">~21~</FIELD>\n    <FIELD KEY=\"card_number\">~2~</FIELD>\n    <FIELD KEY=\"card_exp\">~0~~1~</FIELD>\n    <FIELD KEY=\"cvv2\">~3~</FIELD>\n    <FIELD KEY=\"owner_name\">~24~</FIELD>\n    <FIELD KEY=\"owner_street\">~4~</FIELD>\n    <FIELD KEY=\"owner_city\">~5~</FIELD>\n    <FIELD KEY=\"owner_state\">~13~</FIELD>\n    <FIELD KEY=\"owner_zip\">~14~</FIELD>\n    <FIELD KEY=\"owner_country\">~6~</FIELD>\n    <FIELD KEY=\"owner_email\">~7~</FIELD>\n    <FIELD KEY=\"owner_phone\">~12~</FIELD>\n    <FIELD KEY=\"recurring\">0</FIELD>\n    <FIELD KEY=\"customer_reference_number\">~10~</FIELD>\n";
      string referenceFields = "<FIELD KEY=\"total_number_transactions\">1</FIELD>\n<FIELD KEY=\"reference_number1\">~26~</FIELD>\n";
      string creditField = "    <FIELD KEY=\"credit_amount1\">~18~</FIELD>\n";
      string settleField = "    <FIELD KEY=\"settle_amount1\">~18~</FIELD>\n";
      string footer = "  </FIELDS>\n</TRANSACTION>";
      string passwordField = "    <FIELD KEY=\"password\">~17~</FIELD>\n";
      string gatewayIdField = "    <FIELD KEY=\"gateway_id\">~17~</FIELD>\n";
      string operationField = "    <FIELD KEY=\"operation_type\">~20~</FIELD>\n";
      if (v().Length == 0)
        passwordField = "";

      if (ibp41fq.a[ac()].h[card.d()].Equals("NULL"))
        throw new LibraryException(511, "Invalid card type for this gateway. Please see help file.");

      nsoftware.core.j2cs.ibp41a request = new nsoftware.core.j2cs.ibp41a();
      request.a(header);
      request.a(useGatewayId ? gatewayIdField : passwordField);
      request.a(operationField);
      switch (w()) {
        case 0:
        case 1:
        {
          request.a(saleFields);
          break;
        }
        case 2:
        {
          request.a(referenceFields);
          request.a(settleField);
          break;
        }
        case 4:
        {
          request.a(referenceFields);
          break;
        }
        case 3:
        {
          request.a(referenceFields);
          request.a(creditField);
          break;
        }
        default:
        {
          throw new LibraryException(511, "Invalid transaction type for this Gateway. Please see help file.");
        }
      }

      for (int index = 0; agd != null && index < agd.c(); index++) {
        ibp41gz field = (ibp41gz) agd.d(index);
        request.a("    <FIELD KEY=\"" + field.c() + "\">" + field.a() + "</FIELD>\n");
      }

      request.a(footer);
      ReplaceFieldTokens(request);
      a1("text/xml");
      d(TextUtil.f(request.b()));
    }

    protected internal void f(int type) {
      string message = "Invalid transaction type for this gateway.";
      if (!(type >= 0 && type < 7))
        throw new LibraryException(593, message);

      if (ibp41fq.a[ac()].g[0] == null)
        throw new LibraryException(593, message);

      if (ibp41fq.a[ac()].g[type].Equals("NULL"))
        throw new LibraryException(593, message);

    }

    private void ParseGoEMerchantResponse(string response) {
      XmlParser parser = new XmlParser(null, base.x);
      string values = "";
      try {
        parser.d(true);
        parser.q(response);
        parser.j("/RESPONSE/FIELDS");
        for (int index = parser.m(); index > 0; index--) {
          parser.j("/RESPONSE/FIELDS/[" + index + "]");
          ibp41je element = (ibp41je) parser.q().d(0);
          values = values + element.b() + "=" + parser.t() + "\n";
        }
      }
      catch (LibraryException) {
        throw new LibraryException(513, "Empty or invaliud response returned from server.");
      }

      if (w() == 0 || w() == 1) {
        a(ResponseFieldNames(), values);
      }
      else {
        string[] names = new string[] { "status1", "response1", "NULL", "NULL", "reference_number1", "batch_number1", "NULL", "NULL", "NULL", "error" };
        a(names, values);
      }

    }

    internal void l() {
      string saleTemplate = "<Order>\n  <StoreID>~16~</StoreID>\n  <Passphrase>~17~</Passphrase>\n  <Bname>~24~</Bname>\n  <Baddress1>~4~</Baddress1>\n  <Bcity>~5~</Bcity>\n  <Bprovince>~13~</Bprovince>\n  <Bpostalcode>~14~</Bpostalcode>\n  <Bcountry>~6~</Bcountry>\n  <Phone>~12~</Phone>\n  <Fax>~8~</Fax>\n  <Email>~7~</Email>\n  <Comments>~19~</Comments>\n  <Subtotal>~18~</Subtotal>\n  <PaymentType>CC</PaymentType>\n  <CardAction>~20~</CardAction>\n  <CardNumber>~2~</CardNumber>\n  <CardExpMonth>~0~</CardExpMonth>\n  <CardExpYear>~1~</CardExpYear>\n  <CardIDNumber>~3~</CardIDNumber>\n  <OrderID>~15~</OrderID>\n  ~VOICEAUTH~</Order>";
      string followUpTemplate = "<Order>\n\t<StoreID>~16~</StoreID>\n\t<Passphrase>~17~</Passphrase>\n  <PaymentType>CC</PaymentType>\n\t<CardAction>~20~</CardAction>\n\t<OrderID>~15~</OrderID>\n\t<Subtotal>~18~</Subtotal>\n\t~TRANSID~</Order>";
      string transactionRef = "<TransRefNumber>~26~</TransRefNumber>\n";
      string voiceAuth = "";
      voiceAuth = "<CardAuthNumber>" + ah() + "</CardAuthNumber>";
      nsoftware.core.j2cs.ibp41a request = new nsoftware.core.j2cs.ibp41a();
      if (w() == 5 || w() == 0 || w() == 1) {
        request.a(saleTemplate);
      }
      else if (w() == 2 || w() == 3 || w() == 4) {
        request.a(followUpTemplate);
      }
      else
        throw new LibraryException(511, "Invalid transaction type for this gateway.");

      ReplaceToken(request, "TRANSID", w() == 4 ? transactionRef : "");
      ReplaceToken(request, "VOICEAUTH", w() == 5 ? voiceAuth : "");
      ReplaceFieldTokens(request);
      d(TextUtil.f(request.b()));
    }

    private void ReplaceFieldTokens(nsoftware.core.j2cs.ibp41a template) {
      char current = default(char);
      nsoftware.core.j2cs.ibp41a result = new nsoftware.core.j2cs.ibp41a();
      for (int position = 0; position < template.a() && (current = template.c(position)) != '\0'; position++) {
        if (current == '~') {
          position++;
          nsoftware.core.j2cs.ibp41a token = new nsoftware.core.j2cs.ibp41a();
          while (template.c(position) != '~') {
            token.a(template.c(position++));
          }

          string name = token.b();
          if (IsNumeric(name)) {
            try {
              string value = FieldValueOrEmpty(int.Parse(name));
              for (int index = 0; index < value.Length; index++) {
                switch (value[index]) {
                  case '<': {
                    result.a("&lt;");
                    break;
                  }
                  case '>': {
                    result.a("&gt;");
                    break;
                  }
                  case '\'': {
                    result.a("&apos;");
                    break;
                  }
                  case '"': {
                    result.a("&quot;");
                    break;
                  }
                  case '&': {
                    result.a("&amp;");
                    break;
                  }
                  default: {
                    result.a(value[index]);
                    break;
                  }
                }
              }

            }
            catch (System.Exception) {
            }

          }
          else {
            result.a('~');
            result.a(name);
            result.a('~');
          }

        }
        else {
          result.a(current);
        }
      }

      template.b(0);
      template.a(result);
    }

    private void ReplaceToken(nsoftware.core.j2cs.ibp41a template, string tokenName, string value) {
      char current = default(char);
      nsoftware.core.j2cs.ibp41a result = new nsoftware.core.j2cs.ibp41a();
      for (int position = 0; position < template.a() && (current = template.c(position)) != '\0'; position++) {
        if (current == '~') {
          position++;
          nsoftware.core.j2cs.ibp41a token = new nsoftware.core.j2cs.ibp41a();
          while (template.c(position) != '~') {
            token.a(template.c(position++));
          }

          string name = token.b();
          if (TextUtil.b(name, tokenName)) {
            result.a(value);
          }
          else {
            result.a('~');
            result.a(name);
            result.a('~');
          }

        }
        else {
          result.a(current);
        }
      }

      template.b(0);
      template.a(result);
    }

    private bool IsNumeric(string text) {
      if (text.Length == 0)
        return false;

      for (int index = 0; index < text.Length; index++) {
        if (!char.IsDigit(text[index]))
          return false;
      }

      return true;
    }

    internal override void bm(byte[] response) {
      base.h = ibp41d4.hx;
      if (response.Length == 0)
        return;

      agf = new ibp41ai(0);
      base.f = new ibp41ai(0);
      base.g = new ibp41ai(0);
      base.i = null;
      ByteBuffer data = new ByteBuffer();
      ByteBuffer avsData = new ByteBuffer();
      nsoftware.core.j2cs.ibp41a wrapped = new nsoftware.core.j2cs.ibp41a();
      data.b(TextUtil.a(response).Trim());
      XmlParser parser = new XmlParser(null, base.x);
      switch (gateway) {
        case 1:
        case 15:
        case 16:
        case 17:
        case 18:
        {
          bool parsedXml = true;
          try {
            base.i = new XmlParser(this, base.x);
            base.i.d(true);
            base.i.q(data.d());
            base.i.j("/response");
            try {
              base.i.j("/response/Errors/Error/ErrorText");
            }
            catch (LibraryException) {
              try {
                base.i.j("/response/Messages/Message/Description");
              }
              catch (LibraryException) {
              }

            }

            base.c.aif = base.i.t();
            try {
              base.i.j("/response/ResponseCode");
              base.c.ahy = base.i.t();
            }
            catch (LibraryException) {
            }

            try {
              base.i.j("/response/AuthCode");
              base.c.ahw = base.i.t();
            }
            catch (LibraryException) {
            }

            try {
              base.i.j("/response/AVSResultCode");
              base.c.ahx = base.i.t();
            }
            catch (LibraryException) {
            }

            try {
              base.i.j("/response/CVVResultCode");
              base.c.ahz = base.i.t();
            }
            catch (LibraryException) {
            }

            try {
              base.i.j("/response/TransID");
              base.c.aig = base.i.t();
            }
            catch (LibraryException) {
            }

          }
          catch (LibraryException) {
            base.i = null;
            parsedXml = false;
          }

          if (parsedXml)
            break;

          char delimiter = ',';
          for (int index = 0; index < agd.c(); index++) {
            ibp41gz field = (ibp41gz) agd.d(index);
            if (TextUtil.b("x_delim_char", field.c())) {
              delimiter = field.a()[0];
            }
          }

          if (delimiter == '\0')
            delimiter = ',';

          try {
            ParseDelimited(data.d(), delimiter, true);
          }
          catch (LibraryException) {
          }

          if (age.Length == 0)
            break;

          ByteBuffer hashData = new ByteBuffer();
          hashData.a(age);
          hashData.e(TextUtil.e(m()));
          hashData.e(TextUtil.e(base.c.a()));
          hashData.e(TextUtil.e(ad()));
          string hash = TextUtil.b(TextUtil.a(8, TextUtil.a(6, hashData.f())));
          if (!TextUtil.b(hash, base.g.b(37))) {
            throw new LibraryException(542, "Hash data returned from server differs from computed hash. (Use Config method to add HASHVALUE).");
          }

          break;
        }
        case 2:
        case 57:
        {
          ParseDelimited(data.d(), '|', false);
          break;
        }
        case 50:
        {
          string[] settleFields = new string[] { "8", "-1", "-1", "-1", "9", "-1", "-1", "0", "13", "-1" };
          string[] voidFields = new string[] { "6", "-1", "-1", "-1", "7", "-1", "-1", "0", "11", "-1" };
          switch (w()) {
            case 0:
            case 1:
            {
              a(ResponseFieldNames(), data.d(), '|', false);
              break;
            }
            case 2:
            case 3:
            {
              a(settleFields, data.d(), '|', false);
              break;
            }
            case 4:
            {
              a(voidFields, data.d(), '|', false);
              break;
            }
          }

          break;
        }
        case 6: {
          ParseNameValue(data.d());
          if (base.c.b()[0] == 'F' && base.c.m().Length == 0) {
            base.c.aif = "Failed. See ResponseData for detailed explanation.";
          }

          break;
        }
        case 20: {
          ParseNameValue(data.d());
          aj();
          if (base.c.j().Length > 0 && base.c.m().Length == 0) {
            base.c.ahy = "0";
          }
          else {
            string marker = "(error code ";
            int start = base.c.m().LastIndexOf(marker);
            if (start == -1)
              start = base.c.m().LastIndexOf(marker = "(errorcode ");

            int end = base.c.m().LastIndexOf(")");
            if (start != -1 && end != -1 && start < end) {
              base.c.ahy = TextUtil.a(base.c.m(), start + marker.Length, end);
            }

          }

          break;
        }
        case 14: {
          ParseNameValue(t(data.d()));
          break;
        }
        case 19: {
          string text = a(data.d(), "<BR>", "&");
          ParseNameValue(text);
          break;
        }
        case 5: {
          ParseDelimited(data.d(), ',', true);
          if (TextUtil.b(base.c.aif, "\"authorized\"")) {
            base.c.ahy = "0";
          }
          else {
            base.c.ahy = "1";
          }

          break;
        }
        case 8:
        case 53: {
          ParseNameValue(data.d());
          aj();
          if (base.c.j().Length == 0) {
            this.a(0, "1");
          }
          else {
            this.a(0, "0");
          }

          break;
        }
        case 7: {
          string text = a(data.d(), "<BR>", "\n");
          ParseNameValue(text);
          break;
        }
        case 11: {
          data.a(TextUtil.e(rawResponse));
          int index = data.d().IndexOf('?');
          if (index == -1)
            throw new LibraryException(512, "Truncated response from Gateway.");

          data.a(data.d(index + 1));
          ParseNameValue(data.d());
          break;
        }
        case 3: {
          ParseDelimited(data.d(), ',', false);
          if (base.g.a() == 0 || base.g.b(0).Length < 5) {
            throw new LibraryException(512, "Truncated response from Gateway.");
          }

          switch (base.g.b(0)[1]) {
            case 'Y': {
              this.a(0, "0");
              base.c.ahw = TextUtil.a(base.g.b(0), base.g.b(0).Length - 7);
              break;
            }
            case 'N': {
              this.a(0, "1");
              break;
            }
            case 'U': {
              this.a(0, "2");
              break;
            }
            default: {
              base.c.ahy = base.c.ahy + base.g.b(0)[1];
              break;
            }
          }

          base.c.aif = TextUtil.a(base.g.b(0), 2, base.g.b(0).Length - 3);
          if (base.g.a() >= 2 && base.g.b(1).Length > 5) {
            base.c.ahx = base.c.ahx + base.g.b(1)[base.g.b(1).Length - 3];
          }

          if (base.g.a() >= 3)
            base.c.ahz = e(base.g.b(2), "\"");

          break;
        }
        case 4: {
          if (TextUtil.b(data.d(), "TRANSACTION APPROVED"))
            this.a(0, "0");
          else
            this.a(0, "1");

          this.a(1, data.d());
          break;
        }
        case 10: {
          ParseNameValue(data.d());
          base.c.ahx += base.c.l();
          base.c.aid = "";
          break;
        }
        case 22: {
          ParseQuotedPairs(data);
          break;
        }
        case 23: {
          b(ResponseFieldNames(), data.d());
          break;
        }
        case 24: {
          data.a(data.d(2));
          ParseNameValue(data.d());
          aj();
          break;
        }
        case 21:
        case 37:
        case 55: {
          a(ibp41fq.a[ac()].d, data.d(), "/[1]");
          break;
        }
        case 63: {
          ParseDelimited(data.d(), ',', true);
          break;
        }
        case 54: {
          ParseDelimited(data.d(), ',', true);
          if (base.c.c().Length == 4) {
            switch (base.c.c()[0]) {
              case '1': {
                base.c.ahz = "P";
                break;
              }
              case '2': {
                base.c.ahz = "M";
                break;
              }
              case '3': {
                base.c.ahz = "N";
                break;
              }
              default: {
                base.c.ahz = "" + base.c.c()[0];
                break;
              }
            }

          }

          break;
        }
        case 28:
        case 41: {
          ParseUserRequestFields(data);
          break;
        }
        case 30:
        case 42:
        case 43:
        case 51: {
          wrapped.b(0);
          wrapped.a("<root>").a(data.d()).a("</root>");
          a(ibp41fq.a[ac()].d, wrapped.b(), "/root/");
          if (base.c.ahz.Length >= 4) {
            base.c.ahz = TextUtil.a(base.c.ahz, 3, 4);
          }
          else
            base.c.ahz = "";

          break;
        }
        case 27:
        case 29:
        case 47:
        case 49:
        case 52:
        case 59:
        case 60: {
          a(ibp41fq.a[ac()].d, data.d(), "");
          break;
        }
        case 26: {
          a(ibp41fq.a[ac()].d, data.d(), "");
          try {
            nsoftware.core.j2cs.ibp41r tokens = new nsoftware.core.j2cs.ibp41r(base.c.e(), ":", false);
            tokens.b();
            base.c.ahw = tokens.b();
            if (!base.c.i())
              base.c.aib = base.c.ahw;

          }
          catch (System.Exception) {
          }

          break;
        }
        case 31: {
          int index = data.d(TextUtil.f("response_order_id"));
          if (index != -1) {
            data.a(data.d(index));
            string text = a(data.d(), "<br>", "\n");
            text = a(text, " = ", "=");
            ParseNameValue(text);
          }

          break;
        }
        case 64: {
          ParseNameValue(a(a(data.d(), "<br>", "\n"), " = ", "="));
          break;
        }
        case 38:
        case 67: {
          q(ibp41fq.a[ac()].b);
          ParseNameValue(data.d());
          aj();
          break;
        }
        case 9:
        case 12:
        case 13:
        case 25:
        case 32:
        case 33:
        case 34:
        case 36:
        case 39:
        case 44:
        case 45:
        case 61:
        case 65:
        case 66: {
          ParseNameValue(data.d());
          aj();
          break;
        }
        case 46: {
          parser.d(true);
          parser.q(data.d());
          parser.j("/");
          ParseXmlResponse(data.d(), "");
          int reasonCode = 0;
          try {
            reasonCode = int.Parse(base.c.aif);
          }
          catch (System.FormatException) {
          }

          if (reasonCode != 0) {
            base.c.aif += ": ";
            switch (reasonCode) {
              case 100: {
                base.c.aif += "Successful transaction.";
                break;
              }
              case 101: {
                base.c.aif += "The request is missing one or more required fields.";
                break;
              }
              case 102: {
                base.c.aif += "One or more fields in the request contains invalid data.";
                break;
              }
              case 150: {
                base.c.aif += "Error - General system failure.";
                break;
              }
              case 151: {
                base.c.aif += "Error - The request was received but there was a server timeout. This error does not include timeouts between the client and the server.";
                break;
              }
              case 152: {
                base.c.aif += "Error - The request was received, but a service did not finish running in time.";
                break;
              }
              case 200: {
                base.c.aif += "The authorization request was approved by the issuing bank but declined by CyberSource because it did not pass the Address Verification Service (AVS) check.";
                break;
              }
              case 201: {
                base.c.aif += "The issuing bank has questions about the request. You do not receive an authorization code programmatically, but you might receive one verbally by calling the processor.";
                break;
              }
              case 202: {
                base.c.aif += "Expired card. You might also receive this if the expiration date you provided does not match the date the issuing bank has on file.";
                break;
              }
              case 203: {
                base.c.aif += "General decline of the card. No other information provided by the issuing bank.";
                break;
              }
              case 204: {
                base.c.aif += "Insufficient funds in the account.";
                break;
              }
              case 205: {
                base.c.aif += "Stolen or lost card.";
                break;
              }
              case 207: {
                base.c.aif += "Issuing bank unavailable.";
                break;
              }
              case 208: {
                base.c.aif += "Inactive card or card not authorized for card-not-present transactions.";
                break;
              }
              case 209: {
                base.c.aif += "American Express Card Identification Digits (CID) did not match.";
                break;
              }
              case 210: {
                base.c.aif += "The card has reached the credit limit.";
                break;
              }
              case 211: {
                base.c.aif += "Invalid card verification number.";
                break;
              }
              case 221: {
                base.c.aif += "The customer matched an entry on the processor’s negative file.";
                break;
              }
              case 230: {
                base.c.aif += "The authorization request was approved by the issuing bank but declined by CyberSource because it did not pass the card verification (CV) check.";
                break;
              }
              case 231: {
                base.c.aif += "Invalid account number.";
                break;
              }
              case 232: {
                base.c.aif += "The card type is not accepted by the payment processor.";
                break;
              }
              case 233: {
                base.c.aif += "General decline by the processor.";
                break;
              }
              case 234: {
                base.c.aif += "There is a problem with your CyberSource merchant configuration.";
                break;
              }
              case 235: {
                base.c.aif += "The requested amount exceeds the originally authorized amount. Occurs, for example, if you try to capture an amount larger than the original authorization amount.";
                break;
              }
              case 236: {
                base.c.aif += "Processor failure.";
                break;
              }
              case 237: {
                base.c.aif += "The authorization has already been reversed.";
                break;
              }
              case 238: {
                base.c.aif += "The authorization has already been captured.";
                break;
              }
              case 239: {
                base.c.aif += "The requested transaction amount must match the previous transaction amount.";
                break;
              }
              case 240: {
                base.c.aif += "The card type sent is invalid or does not correlate with the credit card number.";
                break;
              }
              case 241: {
                base.c.aif += "The request ID is invalid.";
                break;
              }
              case 242: {
                base.c.aif += "You requested a capture, but there is no corresponding, unused authorization record. Occurs if there was not a previously successful authorization request or if the previously successful authorization has already been used by another capture request.";
                break;
              }
              case 243: {
                base.c.aif += "The transaction has already been settled or reversed.";
                break;
              }
              case 246: {
                base.c.aif += "The capture or credit is not voidable because the capture or credit information has already been submitted to your processor. Or, you requested a void for a type of transaction that cannot be voided.";
                break;
              }
              case 247: {
                base.c.aif += "You requested a credit for a capture that was previously voided.";
                break;
              }
              case 250: {
                base.c.aif += "Error - The request was received, but there was a timeout at the payment processor.";
                break;
              }
              default: {
                base.c.aif += "Unknown Reason Code.";
                break;
              }
            }

          }

          break;
        }
        case 35: {
          try {
            parser.d(true);
            parser.q(data.d());
            parser.j("/ogone/ncresponse");
          }
          catch (LibraryException) {
            throw new LibraryException(513, "Unable to parse response: Invalid XML");
          }

          data.c();
          if (parser.q() != null) {
            for (int index = 0; index < parser.q().c(); index++) {
              ibp41je attribute = (ibp41je) parser.q().d(index);
              data.e(TextUtil.e(attribute.c()));
              data.e(TextUtil.e("="));
              data.e(TextUtil.e(attribute.b()));
              data.e(TextUtil.e("\n"));
            }

          }

          ParseNameValue(data.d());
          break;
        }
        case 40: {
          int index = data.d(TextUtil.e("\n"));
          if (index != -1)
            data.a(data.d(index + 1));

          ParseNameValue(data.d());
          avsData.a(TextUtil.e(base.c.c()));
          base.c.ahx = "";
          string[] avsFields = new string[] { "-1", "-1", "1", "5", "-1", "-1", "7", "-1", "-1", "-1" };
          if (avsData.d().Length != 0)
            a(avsFields, avsData.d(), ':', false);

          break;
        }
        case 48: {
          ParseGoEMerchantResponse(data.d());
          break;
        }
        case 58: {
          int end = data.d(TextUtil.e("----"));
          if (end != -1)
            data.a(data.b(0, end));

          ParseNameValue(data.d());
          break;
        }
        case 56: {
          q(ibp41fq.a[56].b);
          base.i = new XmlParser(this, base.x);
          base.i.d(true);
          base.i.q(data.d());
          base.i.j("/");
          base.c.ahy = base.i.u();
          if (base.c.ahy.Equals("success")) {
            try {
              base.i.j("/success/transaction");
              base.c.aig = base.i.t();
            }
            catch (LibraryException) {
            }

            try {
              base.i.j("/success/message");
              base.c.aif = base.i.t();
            }
            catch (LibraryException) {
            }

          }
          else {
            try {
              base.i.j("/failure/error/transaction");
              base.c.aig = base.i.t();
            }
            catch (LibraryException) {
            }

            if (base.i.i("/failure/error")) {
              try {
                base.i.j("/failure/error/code");
                base.c.aib = base.i.u();
              }
              catch (LibraryException) {
              }

              try {
                base.i.j("/failure/error/message");
                base.c.aic = base.i.t();
              }
              catch (LibraryException) {
              }

            }
            else {
              try {
                base.i.j("/failure/code");
                base.c.aib = base.i.u();
              }
              catch (LibraryException) {
              }

              try {
                base.i.j("/failure/errormessage");
                base.c.aic = base.i.t();
              }
              catch (LibraryException) {
              }

            }

          }

          break;
        }
        case 62: {
          ParseFixedResponse(base.c.aia);
          break;
        }
        default: {
          throw new LibraryException(503, "Invalid Gateway or Gateway not specified.");
        }
      }

      CheckResponseCodes();
    }

    private void CheckResponseCodes() {
      string[] codes = ibp41fq.a[gateway].i;
      string responseCode = base.c.b();
      for (int index = 0; index < codes.Length; index++) {
        if (codes[index] != null && TextUtil.b(responseCode, codes[index]))
          base.c.aih = true;
      }

    }

    private void ParseUserRequestFields(ByteBuffer data) {
      ibp41ed fields = new ibp41ed(base.x);
      fields.e(false);
      string text = data.d();
      int start = text.IndexOf("<!-- Fields from the user request -->");
      if (start == -1)
        return;

      start += 37;
      int end = text.IndexOf("<!--", start);
      if (end == -1)
        text = TextUtil.a(text, start);
      else
        text = TextUtil.a(text, start, end);

      fields.p(text);
      for (int field = 0; field < fields.b(); field++) {
        for (int index = 0; index < 10; index++) {
          if (TextUtil.b(fields.b(field), ibp41fq.a[ac()].d[index])) {
            this.a(index, fields.a(field));
          }
        }
      }

      if (base.c.aif.Length == 0 && fields.a().Length > 0) {
        this.a(1, fields.a());
      }

    }

    private void ParseNameValue(string text) {
      a(ResponseFieldNames(), text);
    }

    private void ParseDelimited(string text, char delimiter, bool quoted) {
      a(ResponseFieldNames(), text, delimiter, quoted);
    }

    private string[] ResponseFieldNames() {
      return ibp41fq.a[gateway].d;
    }

    private void ParseQuotedPairs(ByteBuffer data) {
      int separator = data.d(ibp41d4.l);
      if (separator == -1)
        separator = data.d(ibp41d4.j);

      if (separator == -1)
        separator = data.d(ibp41d4.k);

      if (separator == -1)
        return;

      string namesText = TextUtil.b(data.b(0, separator));
      string valuesText = TextUtil.b(data.d(separator + 1));
      ibp41ai names = new ibp41ai(0);
      ibp41ai values = new ibp41ai(0);
      ExtractQuoted(namesText, names);
      ExtractQuoted(valuesText, values);
      for (int index = 0; index < names.a(); index++) {
        for (int field = 0; field < 10; field++) {
          if (TextUtil.b(ibp41fq.a[gateway].d[field], names.b(index)))
            this.a(field, values.b(index));
        }
      }

      CheckResponseCodes();
    }

    private void ExtractQuoted(string text, ibp41ai list) {
      int open = -1;
      int close = -1;
      while (close < text.Length) {
        open = text.IndexOf('"', close + 1);
        if (open == -1)
          return;

        close = text.IndexOf('"', open + 1);
        if (close == -1)
          return;

        list.a(TextUtil.a(text, open + 1, close));
      }

    }

    private void ParseXmlResponse(string text, string path) {
      a(ResponseFieldNames(), text, path);
    }

    private void PrepareGatewayFields() {
      nsoftware.core.j2cs.ibp41a buffer = null;
      switch (gateway) {
        case 10: {
          a1("text/namevalue");
          string headers = "X-VPS-VIT-CLIENT-CERTIFICATION-ID: YOUR_CERTIFICATION_ID\nX-VPS-CLIENT-TIMEOUT: " + c4() + "\nX-VPS-VIT-Integration-Product: IBizPay\nX-VPS-VIT-Integration-Version: 4.0";
          if (transactionId.Length > 0) {
            headers = headers + "\nX-VPS-REQUEST-ID: " + t();
          }

          az(headers);
          bool hasUser = false;
          buffer = new nsoftware.core.j2cs.ibp41a();
          for (int index = 0; index < ap(); index++) {
            ibp41e6 field = (ibp41e6) aw().d(index);
            buffer.a(field.m());
            buffer.a("=");
            buffer.a(field.a());
            if (index < ap() - 1)
              buffer.a('&');

            if (field.m().Equals("USER"))
              hasUser = true;
          }

          if (!hasUser)
            buffer.a("&USER=" + m());

          i(0);
          d(TextUtil.e(buffer.b()));
          break;
        }
        case 12:
        case 61: {
          f("ssl_avs_address", FieldValueOrEmpty(4));
          f("ssl_avs_zip", FieldValueOrEmpty(14));
          break;
        }
        case 19: {
          if (bk().Length == 0) {
            string message = "For this gateway, Referer must be set to a website that can post requests for the merchant account.";
            throw new LibraryException(511, message);
          }

          break;
        }
        case 24:
        case 25:
        case 27:
        case 29:
        case 35:
        case 47: {
          if (ad().IndexOf(".") != -1) {
            string message = "For this gateway the TransactionAmount must be formatted as the number of pennies with no decimal point.";
            throw new LibraryException(511, message);
          }

          break;
        }
        case 28:
        case 41: {
          o(1);
          break;
        }
        case 39: {
          if (ad().IndexOf(".") != -1) {
            string message = "For this gateway the TransactionAmount must be formatted as the number of pennies with no decimal point.";
            throw new LibraryException(511, message);
          }

          if (issueNumber.Length > 0)
            f("issueNumber", issueNumber);

          break;
        }
        case 40: {
          if (w() == 1)
            f("Authonly", "1");

          break;
        }
        case 44:
        case 45: {
          ibp41fr body = new ibp41fr();
          for (int index = 0; index < ap(); index++) {
            ibp41e6 field = (ibp41e6) aw().d(index);
            body.b(field.m());
            body.a('=');
            body.b(field.a());
            body.a('&');
          }

          body.d("endofdata&");
          d(body.c());
          break;
        }
        case 38:
        case 67: {
          int servicePath = gatewayUrl.IndexOf("/gateway/service/");
          if (servicePath != -1)
            gatewayUrl = TextUtil.a(gatewayUrl, 0, servicePath);

          if (gatewayUrl.EndsWith("/"))
            gatewayUrl = TextUtil.a(gatewayUrl, 0, gatewayUrl.Length - 1);

          gatewayUrl += "/gateway/service/";
          bool directRefund = agd.IndexOf((object) "RelatedVPSTxID") == -1;
          switch (w()) {
            case 0:
            case 1: {
              gatewayUrl = gatewayUrl + "vspdirect-register.vsp";
              break;
            }
            case 2: {
              gatewayUrl = gatewayUrl + "release.vsp";
              break;
            }
            case 4: {
              gatewayUrl = gatewayUrl + (protxUseAbort ? "abort.vsp" : "void.vsp");
              break;
            }
            case 3: {
              gatewayUrl = gatewayUrl + (directRefund ? "directrefund.vsp" : "refund.vsp");
              break;
            }
          }

          if (issueNumber.Length > 0)
            f("IssueNumber", issueNumber);

          if (startMonth.Length > 0 || startYear.Length > 0)
            f("StartDate", startMonth + startYear);

          break;
        }
        case 56: {
          if (ibp41fq.a[56].g[w()].Equals("NULL"))
            throw new LibraryException(511, "Invalid Transaction Type for this gateway.");

          for (int index = 0; index < ibp41fq.a[56].g.Length; index++) {
            if (gatewayUrl.EndsWith(ibp41fq.a[56].g[index]))
              gatewayUrl = TextUtil.a(gatewayUrl, 0, gatewayUrl.Length - ibp41fq.a[56].g[index].Length);
          }

          gatewayUrl += ibp41fq.a[56].g[w()];
          break;
        }
        case 58: {
          if (w() == 2 || w() == 4) {
            f("dc_posture", w() == 4 ? "VOID" : "CAPTURE");
          }

          break;
        }
        case 60: {
          buffer = new nsoftware.core.j2cs.ibp41a();
          buffer.a("");
          for (int index = 0; index < ap(); index++) {
            ibp41e6 field = (ibp41e6) aw().d(index);
            b(buffer, field.m(), field.a());
          }

          buffer.a("");
          i(0);
          d(TextUtil.e(buffer.b()));
          break;
        }
        case 14: {
          switch (w()) {
            case 0: {
              f("authtype", "authpostauth");
              break;
            }
            case 1: {
              f("authtype", "authonly");
              break;
            }
            case 4: {
              f("txn-type", "auth");
              break;
            }
          }

          break;
        }
        case 22: {
          if (agd.IndexOf((object) "orderstring") == -1) {
            f("orderstring", "TOTAL~Total~" + ad() + "~1~N~||");
          }

          break;
        }
        case 8:
        case 53: {
          if (w() == 1) {
            f("PreAuth", "");
          }

          break;
        }
      }

    }

    private string FieldName(int index) {
      return ibp41fq.a[gateway].c[index];
    }

    private string FieldValueOrEmpty(int index) {
      string value = FieldValue(index);
      if (value == null)
        return "";

      return value;
    }

    private string FieldValue(int index) {
      switch (index) {
        case 0: {
          if (card == null || card.a() == -1)
            return ibp41d4.hx;

          return (card.a() < 10 ? "0" : ibp41d4.hx) + card.a();
        }
        case 1: {
          if (card == null || card.b() == -1)
            return ibp41d4.hx;

          return (card.b() < 10 ? "0" : ibp41d4.hx) + card.b();
        }
        case 2: {
          return card == null ? ibp41d4.hx : card.e();
        }
        case 3: {
          return card == null ? ibp41d4.hx : card.h();
        }
        case 4: {
          return agc == null ? ibp41d4.hx : agc.b();
        }
        case 5: {
          return agc == null ? ibp41d4.hx : agc.n();
        }
        case 6: {
          return agc == null ? ibp41d4.hx : agc.l();
        }
        case 7: {
          return agc == null ? ibp41d4.hx : agc.k();
        }
        case 8: {
          return agc == null ? ibp41d4.hx : agc.g();
        }
        case 9: {
          if (agc == null)
            return ibp41d4.hx;

          if (FieldName(11).Equals("NULL")) {
            string name = agc.c();
            if (name.Length > 0 && agc.o().Length > 0)
              name += " ";

            name += agc.o();
            return name;
          }

          return agc.c();
        }
        case 10: {
          return agc == null ? ibp41d4.hx : agc.m();
        }
        case 11: {
          return agc == null ? ibp41d4.hx : agc.o();
        }
        case 12: {
          return agc == null ? ibp41d4.hx : agc.a();
        }
        case 13: {
          return agc == null ? ibp41d4.hx : agc.h();
        }
        case 14: {
          return agc == null ? ibp41d4.hx : agc.e();
        }
        case 15: {
          return q();
        }
        case 16: {
          return m();
        }
        case 17: {
          return v();
        }
        case 18: {
          return ad();
        }
        case 19: {
          return aa();
        }
        case 20: {
          if (FieldName(index).Equals("NULL"))
            return ibp41d4.hx;

          return ibp41fq.a[ac()].g[w()];
        }
        case 21: {
          if (card == null || FieldName(index).Equals("NULL"))
            return ibp41d4.hx;

          return ibp41fq.a[gateway].h[card.d()];
        }
        case 22: {
          return t();
        }
        case 24: {
          if (agc == null)
            return ibp41d4.hx;

          if (agc.f().Length == 0) {
            string name = agc.c();
            if (name.Length > 0 && agc.o().Length > 0)
              name += " ";

            name += agc.o();
            agc.a(name);
          }

          return agc.f();
        }
        case 25: {
          return authCode;
        }
        case 23: {
          if (FieldName(index).Equals("NULL") || card == null)
            return ibp41d4.hx;

          if (ibp41fq.a[ac()].j == null)
            return ibp41d4.hx;

          return ibp41fq.a[ac()].j[card.f()];
        }
        case 26: {
          return af();
        }
        case 27: {
          if (FieldName(index).Equals("NULL"))
            return ibp41d4.hx;

          if (ibp41fq.a[ac()].k == null)
            return ibp41d4.hx;

          return ibp41fq.a[ac()].k[ab() ? 1 : 0];
        }
        default: {
          string message = "Error Indexing FieldVals.";
          throw new LibraryException(508, message);
        }
      }

    }

    private int BuildSecPayRequest() {
      nsoftware.core.j2cs.ibp41a request = new nsoftware.core.j2cs.ibp41a();
      nsoftware.core.j2cs.ibp41a billing = new nsoftware.core.j2cs.ibp41a();
      string expiration = FieldValueOrEmpty(0) + FieldValueOrEmpty(1);
      request.a("<XMLRequest>");
      b(request, FieldName(16), FieldValueOrEmpty(16));
      b(request, FieldName(17), FieldValueOrEmpty(17));
      b(request, FieldName(22), FieldValueOrEmpty(22));
      b(request, FieldName(18), FieldValueOrEmpty(18));
      b(request, FieldName(2), FieldValueOrEmpty(2));
      b(request, FieldName(0), expiration);
      b(request, FieldName(24), FieldValueOrEmpty(24));
      b(request, FieldName(3), FieldValueOrEmpty(3));
      b(request, FieldName(21), FieldValueOrEmpty(21));
      b(billing, FieldName(4), FieldValueOrEmpty(4));
      b(billing, FieldName(5), FieldValueOrEmpty(5));
      b(billing, FieldName(13), FieldValueOrEmpty(13));
      b(billing, FieldName(6), FieldValueOrEmpty(6));
      b(billing, FieldName(14), FieldValueOrEmpty(14));
      b(billing, FieldName(12), FieldValueOrEmpty(12));
      b(billing, FieldName(7), FieldValueOrEmpty(7));
      if (billing.a() > 0) {
        request.a("<billing class='com.secpay.seccard.Address'>");
        b(request, FieldName(24), FieldValueOrEmpty(24));
        request.a(billing.b());
        request.a("</billing>");
      }

      for (int index = 0; index < agd.c(); index++) {
        ibp41gz field = (ibp41gz) agd.d(index);
        b(request, field.c(), field.a());
      }

      if (issueNumber.Length > 0)
        b(request, "issue", issueNumber);

      if (startMonth.Length > 0 || startYear.Length > 0)
        b(request, "start_date", startMonth + "/" + startYear);

      request.a("</XMLRequest>");
      d(TextUtil.e(request.b()));
      return 0;
    }

    public override void bn(string text, bool[] flags)
    {
      rawResponse = text;
    }

    public override void bz(int code, string message)
    {
      if (owner != null) {
        owner.a(code, message);
      }
    }

    public override void bo(string name, string value, string domain, string path, string expires, bool secure)
    {
      try {
        g(name, value);
      }
      catch (LibraryException) {
      }

    }

    private void BuildCyberSourceRequest() {
      nsoftware.core.j2cs.ibp41a request = new nsoftware.core.j2cs.ibp41a();
      request.a("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
      request.a("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\n");
      request.a("  <soap:Header>\n");
      request.a("    <wsse:Security mustUnderstand=\"1\" xmlns:wsse=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd\">\n");
      request.a("      <wsse:UsernameToken>\n        ");
      b(request, "wsse:Username", m());
      request.a("        <wsse:Password Type=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-username-token-profile-1.0#PasswordText\">");
      request.a(v());
      request.a("</wsse:Password>\n");
      request.a("      </wsse:UsernameToken>\n");
      request.a("    </wsse:Security>\n");
      request.a("  </soap:Header>\n");
      request.a("  <soap:Body xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\">\n");
      request.a("    <requestMessage xmlns=\"urn:schemas-cybersource-com:transaction-data-1.28\">\n");
      b(request, "merchantID", m());
      b(request, "merchantReferenceCode", q());
      if (agc != null) {
        request.a("\n    <billTo>\n");
        b(request, "firstName", agc.c());
        b(request, "lastName", agc.o());
        b(request, "street1", agc.b());
        b(request, "city", agc.n());
        b(request, "state", agc.h());
        b(request, "postalCode", agc.e());
        b(request, "country", agc.l());
        b(request, "email", agc.k());
        b(request, "customerID", agc.m());
        request.a("\n      </billTo>\n");
      }

      request.a("      <purchaseTotals>\n");
      b(request, "currency", currencyCode.Length > 0 ? currencyCode : "USD");
      b(request, "grandTotalAmount", ad());
      request.a("\n      </purchaseTotals>\n");
      if (card != null) {
        int month = card.a();
        int year = card.b();
        request.a("      <card>\n");
        b(request, "accountNumber", FieldValueOrEmpty(2));
        b(request, "expirationMonth", (month < 10 ? "0" : ibp41d4.hx) + month);
        b(request, "expirationYear", (year < 10 ? "200" : "20") + year);
        if (card.h().Length > 0) {
          b(request, "cvIndicator", FieldValueOrEmpty(23));
          b(request, "cvNumber", card.h());
        }

        b(request, "cardType", FieldValueOrEmpty(21));
        b(request, "issueNumber", issueNumber);
        b(request, "startMonth", startMonth);
        b(request, "startYear", startYear);
        request.a("\n      </card>\n");
      }

      switch (w()) {
        case 1: {
          request.a("      <ccAuthService run=\"true\"/>\n");
          break;
        }
        case 0: {
          request.a("      <ccAuthService run=\"true\"/>\n");
          request.a("      <ccCaptureService run=\"true\"/>\n");
          break;
        }
        case 2: {
          request.a("      <ccCaptureService run=\"true\">\n");
          b(request, "authRequestID", t());
          request.a("\n      </ccCaptureService>\n");
          break;
        }
        case 5: {
          if (authCode.Length == 0)
            throw new LibraryException(511, "A Voice authorization code must be supplied in the AuthCode config setting.");

          request.a("      <ccAuthService run=\"true\">\n");
          b(request, "authType", "verbal");
          b(request, "verbalAuthCode", ah());
          request.a("\n      </ccAuthService>\n");
          request.a("      <ccCaptureService run=\"true\">\n");
          b(request, "authType", "verbal");
          b(request, "verbalAuthCode", ah());
          request.a("\n      </ccCaptureService>\n");
          break;
        }
        case 3: {
          request.a("      <ccCreditService run=\"true\">\n");
          b(request, "captureRequestID", t());
          request.a("\n      </ccCreditService >\n");
          break;
        }
        case 4: {
          request.a("      <voidService run=\"true\">\n");
          b(request, "voidRequestID", t());
          request.a("\n      </voidService >\n");
          break;
        }
        default: {
          throw new LibraryException(511, "Invalid TransactionType.");
        }
      }

      if (agd.c() > 0) {
        request.a("      <businessRules>\n");
        for (int index = 0; index < agd.c(); index++) {
          ibp41gz field = (ibp41gz) agd.b(index);
          b(request, field.c(), field.a());
          request.a("\n");
        }

        request.a("      </businessRules>\n");
      }

      request.a("    </requestMessage>\n");
      request.a("  </soap:Body>\n");
      request.a("</soap:Envelope>");
      d(TextUtil.e(request.b()));
    }

    private void ParseFixedResponse(string response) {
      if (response.Length == 0)
        throw new LibraryException(513, "No response received from server.");

      if (response.Length < 57)
        throw new LibraryException(512, "Server response truncated.");

      base.c.ahy = TextUtil.a(response, 1, 2);
      base.c.ahw = TextUtil.a(response, 2, 8);
      base.c.aif = TextUtil.a(response, 8, 40);
      base.c.ahz = TextUtil.a(response, 42, 43);
      base.c.ahx = TextUtil.a(response, 43, 44);
      base.c.aig = TextUtil.a(response, 46, 56);
      int end = response.IndexOf('\u001C', 57);
      if (end == -1)
        base.c.aid = TextUtil.a(response, 57);
      else
        base.c.aid = TextUtil.a(response, 57, end);

    }

    private static string[] MonthNames = new string[13]{"00","January","February","March","April","May","June","July","August","September",
              "October","November","December"};

  }

}
